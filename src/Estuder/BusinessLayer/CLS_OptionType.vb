Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer

Namespace Estuder.BusinessLayer
    Public Class CLS_OptionType
        ''' <summary>
        ''' Data-layer object that both constructors create; every query and save below is passed
        ''' straight to it.
        ''' </summary>
        Dim _DAL As CLS_EXEC02
        Private _ConnectionString As String
        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                ' The setter stores the string here and also pushes it into the data layer, so
                ' later queries and saves use the new connection.
                _ConnectionString = value
                If _DAL IsNot Nothing Then
                    _DAL.ConnectionString = _ConnectionString
                End If
            End Set
        End Property

        Public Sub New()
            _DAL = New CLS_EXEC02
        End Sub

        ''' <summary>
        ''' Here the string goes only to the data-layer object; the ConnectionString property reads
        ''' Nothing until it is set.
        ''' </summary>
        Public Sub New(ByVal ConnectionString As String)
            _DAL = New CLS_EXEC02(ConnectionString)
        End Sub

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_OptionTypeInfo
            Return _DAL.GetEntityObject(Id)
        End Function

        Public Function GetEntityObject(ByVal OptionType As String) As CLS_OptionTypeInfo
            Return _DAL.GetEntityObject(OptionType)
        End Function

        ''' <summary>
        ''' Resolves an option-type name to its numeric Id through the data layer.
        ''' </summary>
        Public Function GetId(ByVal OptionType As String) As Integer
            Return _DAL.GetId(OptionType)
        End Function

        Public Function GetOptionTypeTable() As DataTable
            Return _DAL.GetOptionTypeTable
        End Function

        ''' <summary>
        ''' An Id of 0 marks a new record and inserts; any other Id updates. Nothing throws.
        ''' </summary>
        Public Function Save(ByVal ExeConfig As CLS_OptionTypeInfo) As Integer
            Try
                If ExeConfig IsNot Nothing Then
                    ' For example, an object with Id 0 goes to Insert and one with Id 7 goes to
                    ' Update; in both cases the data layer's integer result is returned unchanged.
                    If ExeConfig.Id = 0 Then
                        Return _DAL.Insert(ExeConfig)
                    Else
                        Return _DAL.Update(ExeConfig)
                    End If
                Else
                    ' A Nothing argument raises here and is then caught and wrapped by the handler
                    ' below like any other failure.
                    Throw New Exception("El argumento es invalido.")
                End If
            Catch ex As Exception
                Dim msg As String
                ' Each caught exception, including the one above, is logged to the console and
                ' rethrown as a new Exception whose message is "Administrador Minetra: " plus the
                ' original message, without the original as inner exception.
                msg = String.Format("Administrador Minetra: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function FindBy(ByVal ExeConfig As CLS_OptionTypeInfo) As System.Collections.Generic.List(Of CLS_OptionTypeInfo)
            ' The info object is handed over whole as search criteria; how matches are chosen is
            ' decided by the data layer.
            Return _DAL.FindBy(ExeConfig)
        End Function
    End Class
End Namespace
