Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.DataLayer.InternalBooks
    ''' <summary>
    ''' Tipos de actividad de la agenda en la tabla TiposAct_Sistema.
    ''' </summary>
    Public Class CLS_ScheduleActivityTypeDAL

        ''' <summary>
        ''' Every read uses this column list, so it must include both columns that GetInfo reads.
        ''' </summary>
        Private Const SelectColumns As String = "SELECT Tac_Id, Tac_Nombre FROM TiposAct_Sistema"

        Public Property ConnectionString As String

        Public Sub New()
            Me.ConnectionString = CLS_DataAccess.DefaultConnectionString()
        End Sub

        Private Shared Function GetInfo(ByVal Row As DataRow) As CLS_ScheduleActivityTypeInfo
            ' CInt throws on a DBNull Tac_Id. A DBNull name becomes an empty string.
            Return New CLS_ScheduleActivityTypeInfo With {.Id = CInt(Row("Tac_Id")), .Name = Row("Tac_Nombre").ToString()}
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            ' Returns the raw rows ordered by Tac_Id, without mapping them to
            ' CLS_ScheduleActivityTypeInfo.
            Return CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " ORDER BY Tac_Id")
        End Function

        ''' <summary>Busca por Id y nombre cuando vienen poblados; sin ninguno regresa todos.</summary>
        Public Function FindBy(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As List(Of CLS_ScheduleActivityTypeInfo)
            Dim Values As New List(Of Object)
            ' WHERE TRUE keeps the statement valid whatever Where appends for Id and Name. Where
            ' fills Values with the matching parameters.
            Dim Sql As String = SelectColumns & " WHERE TRUE" & CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Tac_Id", ActivityTypeInfo.Id}, {"Tac_Nombre", ActivityTypeInfo.Name}}, Values)
            Dim Result As New List(Of CLS_ScheduleActivityTypeInfo)
            ' The matches are ordered by Tac_Id. When nothing matches, the list is empty.
            For Each Row As DataRow In CLS_DataAccess.GetDataTable(Me.ConnectionString, Sql & " ORDER BY Tac_Id", Values.ToArray()).Rows
                Result.Add(GetInfo(Row))
            Next
            Return Result
        End Function

        ''' <summary>Inserta el tipo de actividad y regresa su nuevo Id.</summary>
        Public Function Insert(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Integer
            ' Only the name is inserted. The generated Tac_Id is returned and is not written back
            ' into ActivityTypeInfo.
            Return CInt(CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                "INSERT INTO TiposAct_Sistema (Tac_Nombre) VALUES (@p0) RETURNING Tac_Id", ActivityTypeInfo.Name))
        End Function

        ''' <summary>Regresa el número de filas actualizadas.</summary>
        Public Function Update(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Integer
            ' Only the name can change. The Id, bound to @p1, selects the row.
            Return CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                "UPDATE TiposAct_Sistema SET Tac_Nombre = @p0 WHERE Tac_Id = @p1", ActivityTypeInfo.Name, ActivityTypeInfo.Id)
        End Function

        Public Function GetActivityType(ByVal Id As Integer) As CLS_ScheduleActivityTypeInfo
            Dim Table As DataTable = CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " WHERE Tac_Id = @p0", Id)
            ' An unknown Id gives Nothing rather than an empty object.
            If Table.Rows.Count = 0 Then Return Nothing
            Return GetInfo(Table.Rows(0))
        End Function

    End Class
End Namespace
