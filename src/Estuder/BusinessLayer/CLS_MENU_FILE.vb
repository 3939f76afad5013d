Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer

Namespace Estuder.BusinessLayer
    Public Class CLS_MENU_FILE
        Dim ho As CLS_FILE01
        Dim lsConnectionString As String

        ''' <summary>
        ''' Crea una nueva instancia de la clase
        ''' </summary>
        Public Sub New()
            Me.ho = New CLS_FILE01
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ho = New CLS_FILE01(ConnectionString)
        End Sub

        ''' <summary>
        ''' The getter returns only a value assigned through this property, not the string passed to
        ''' the constructor.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return lsConnectionString
            End Get
            Set(value As String)
                lsConnectionString = value
                If Not ho Is Nothing Then
                    ho.ConnectionString = value
                End If
            End Set
        End Property

        Public Function GetEntityObject(ByVal Id As Integer, ByVal IncludeFile As Boolean) As EntityObjects.CLS_MenuOptionInfo
            Return ho.GetEntityObject(Id, IncludeFile)
        End Function

        Public Function Save(ByVal ItemConfig As EntityObjects.CLS_MenuOptionInfo) As Integer
            ' An Id of 0 means a new option record to insert. Any other Id updates the existing
            ' record.
            If ItemConfig.Id = 0 Then
                Return ho.Insert(ItemConfig)
            End If
            Return ho.Update(ItemConfig)
        End Function

        Public Function FindBy(ByVal ItemConfig As EntityObjects.CLS_MenuOptionInfo, ByVal IncludeFile As Boolean) As List(Of EntityObjects.CLS_MenuOptionInfo)
            Return ho.FindBy(ItemConfig, IncludeFile)
        End Function

        ''' <summary>
        ''' Obtiene un objeto de los datos de Opcion de menú de la tabla File1 que coincida con el valor de MenuId
        ''' </summary>
        ''' <param name="MenuId">Identificador del menú para buscar su opción</param>
        Public Function GetMenuOption(ByVal MenuId As Integer) As EntityObjects.CLS_MenuOptionInfo
            Try
                Dim FiltroOpciones As New EntityObjects.CLS_MenuOptionInfo
                FiltroOpciones.MenuId = MenuId

                'Obtiene el item de opciones generales para el item de menú.
                Dim ItemsOpcion As List(Of EntityObjects.CLS_MenuOptionInfo) = Me.FindBy(FiltroOpciones, False)

                If Not ItemsOpcion Is Nothing Then
                    If ItemsOpcion.Count > 0 Then
                        Return ItemsOpcion(0)
                    End If
                End If
                ' A menu item with no option is reported as an error, not as Nothing. The catch
                ' below wraps this message with its own prefix.
                Throw New Exception("No fué posible obtener el Item de menú, no existe.")

            Catch ex As Exception
                Dim msg As String = String.Format("Error obteniendo la opción del menú. Detalles: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Obtiene la tabla de Datos de la tabla FILE01.
        ''' </summary>
        Public Function GetOptionTable() As DataTable
            Return ho.GetOptionTable()
        End Function

        Public Function GetOptionTable(ByVal IncludeFileData As Boolean) As DataTable
            Return Me.ho.GetOptionTable(IncludeFileData)
        End Function
    End Class
End Namespace
