' Business-layer catalog of schedule activity types that hands all storage to one
' CLS_ScheduleActivityTypeDAL created in the constructor, so ConnectionString must be set before
' data calls. CreateInitialCatalog seeds five default names only when the DAL's help table comes
' back empty. Save validates through ConfigurationIsValid before choosing insert or update by Id.
' The IInternalBook members report the constant name and description, version 1.0, and a one-field
' template layout for Tac_Nombre.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis

Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Catálogo de Tipo de actividades de la agenda
    ''' </summary>
    Public Class CLS_ScheduleActivityTypes
        Inherits CLS_InternalBook
        Implements IInternalBook
        ''' <summary>
        ''' Returned by BookName; the next constant backs BookDescription and m_FixedTableName backs
        ''' FixedHeaderTable.
        ''' </summary>
        Public Const m_BookName As String = "TiposAct_Sistema"
        Public Const m_BookDescription As String = "Tipos de Actividades de la Agenda"
        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' Created once in the constructor; it owns the connection string, and every data call
        ''' below goes through it.
        ''' </summary>
        Private m_DA As DataLayer.InternalBooks.CLS_ScheduleActivityTypeDAL


        Public Sub New()
            m_DA = New DataLayer.InternalBooks.CLS_ScheduleActivityTypeDAL

        End Sub

#Region " Implementación de Interface IInternalBook "

        Public ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return m_BookName
            End Get
        End Property
        Public ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return m_BookDescription
            End Get
        End Property
        ''' <summary>
        ''' Obtiene o establece la cadena de conexión a la base de datos
        ''' </summary>

        Public Property ConnectionString() As String
            Get
                Return m_DA.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_DA.ConnectionString = Value
            End Set
        End Property

        ''' <summary>
        ''' Crea el catálogo inicial
        ''' </summary>
        ''' <remarks>Puede no existir catálogo inicial</remarks>
        Public Function CreateInitialCatalog() As Integer
            Try
                Dim entity As CLS_ScheduleActivityTypeInfo
                Dim lst As List(Of CLS_ScheduleActivityTypeInfo)
                Dim dt As DataTable

                ' The help table is the emptiness test: seeding runs only when it is Nothing or
                ' has no rows, so a catalog that already has rows is left untouched.
                dt = Me.m_DA.GetSimpleHelpTable
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then

                    entity = New CLS_ScheduleActivityTypeInfo
                    entity.Name = "Reunión"
                    ' Each default name is looked up with FindBy before it is inserted, a second
                    ' guard inside the empty-table branch so that a row already stored under that
                    ' name is not duplicated.
                    lst = Me.m_DA.FindBy(entity)
                    If lst Is Nothing OrElse lst.Count = 0 Then
                        Me.m_DA.Insert(entity)
                    End If

                    ' The same check-then-insert step repeats for Tarea, Objetivo, Llamada and
                    ' Otro, in that order, after Reunión.
                    entity = New CLS_ScheduleActivityTypeInfo
                    entity.Name = "Tarea"
                    lst = Me.m_DA.FindBy(entity)
                    If lst Is Nothing OrElse lst.Count = 0 Then
                        Me.m_DA.Insert(entity)
                    End If

                    entity = New CLS_ScheduleActivityTypeInfo
                    entity.Name = "Objetivo"
                    lst = Me.m_DA.FindBy(entity)
                    If lst Is Nothing OrElse lst.Count = 0 Then
                        Me.m_DA.Insert(entity)
                    End If

                    entity = New CLS_ScheduleActivityTypeInfo
                    entity.Name = "Llamada"
                    lst = Me.m_DA.FindBy(entity)
                    If lst Is Nothing OrElse lst.Count = 0 Then
                        Me.m_DA.Insert(entity)
                    End If

                    entity = New CLS_ScheduleActivityTypeInfo
                    entity.Name = "Otro"
                    lst = Me.m_DA.FindBy(entity)
                    If lst Is Nothing OrElse lst.Count = 0 Then
                        Me.m_DA.Insert(entity)
                    End If


                End If


            Catch ex As Exception
                ' Logs the message to the console and rethrows, so seeding failures still reach
                ' the caller.
                Console.WriteLine("Error al generar el catálogo inicial. " + ex.Message)
                Throw ex
            End Try

        End Function
        ''' <summary>
        ''' Obtiene la tabla para ayuda simple
        ''' </summary>

        Public Function GetSimpleHelpTable() As System.Data.DataTable
            ' Same DAL table that CreateInitialCatalog reads to decide whether to seed.
            Return Me.m_DA.GetSimpleHelpTable
        End Function

        Public Function GetActivityType(ByVal Id As Integer) As CLS_ScheduleActivityTypeInfo
            Return Me.m_DA.GetActivityType(Id)
        End Function

        ''' <summary>
        ''' Busca tipos de actividades
        ''' </summary>
        ''' <param name="ActivityTypeInfo">Entidad con el poblamiento con el cual se hará la búsqueda</param>
        ''' <remarks>Si la entidad no viene poblada se regresa todos los registros</remarks>
        Public Function FindBy(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As System.Collections.Generic.List(Of CLS_ScheduleActivityTypeInfo)
            ' Passed through to the DAL unchanged; per the remarks above, an unpopulated entity
            ' returns every record.
            Return Me.m_DA.FindBy(ActivityTypeInfo)

        End Function

        ''' <summary>
        ''' Guarda información de un tipo de actividad
        ''' </summary>
        Public Function Save(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Integer
            ' ConfigurationIsValid throws rather than returning False, so invalid input leaves
            ' this method as an exception.
            If Me.ConfigurationIsValid(ActivityTypeInfo) Then
                ' An Id equal to Nothing, its type's default, means a new record, and Insert's
                ' return value is handed back as the new key.
                If ActivityTypeInfo.Id = Nothing Then
                    Return Me.m_DA.Insert(ActivityTypeInfo)
                Else
                    ' Update's result is ignored, so the caller gets the same Id back whether or
                    ' not a row matched.
                    Me.m_DA.Update(ActivityTypeInfo)
                    Return ActivityTypeInfo.Id
                End If
            End If
            'Else no es necesario, pues hay salidas en los métodos anteriores
        End Function

        ''' <summary>
        ''' Valida que la información del tipo de actividad esté completa
        ''' </summary>
        ''' <param name="ActivityTypeInfo">Lanza una excepción si la configuración no es válida</param>
        Public Function ConfigurationIsValid(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Boolean
            If ActivityTypeInfo Is Nothing Then
                Throw New Exception("La información no fue ingresada.")
            End If
            ' String.IsNullOrEmpty rejects both Nothing and an empty Name; a name of only spaces
            ' still passes.
            If String.IsNullOrEmpty(ActivityTypeInfo.Name) Then
                Throw New Exception("El Nombre del tipo de actividad no fue ingresado.")
            End If

            'Si no hubo salida hasta aquí, es que la configuración es válida
            Return True
        End Function

        Public ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                Return "1.0"
            End Get
        End Property

        Public ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                ' Constant True, so this book always reports a fixed header table.
                Return m_FixedTableName
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh collection on each call holding a single descriptor, the one for
        ''' Tac_Nombre.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim clCatalog As CLS_Template_Field_Collection = Nothing
            Dim clTemplateFields As CLS_Template_Fields
            '  0         1         2         3         4         5         6         7         8         9         10        11        12        13        14
            '123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 
            Try

                clCatalog = New CLS_Template_Field_Collection
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields

                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "Nombre del Tipo de Actividad de Agenda"
                    .FieldName = "Tac_Nombre"
                    .FieldType = "Memo"
                    ' Marked both mandatory and Read_Only, as a memo of length 1000 with no Width
                    ' set.
                    .isMandatory = True
                    .Length = 1000
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 0
                End With
                clCatalog.Add(clTemplateFields)

                Return clCatalog
            Catch ex As Exception

                ' Logs the message to the console and rethrows, so the caller still receives the
                ' exception.
                Console.WriteLine("Error al recuperar la estructura del catálogo de paises. " + ex.Message)
                Throw ex
            End Try

        End Function

#End Region

    End Class

End Namespace
