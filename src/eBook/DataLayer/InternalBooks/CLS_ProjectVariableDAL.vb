Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.DataLayer.InternalBooks
    ''' <summary>
    ''' Variables de proyecto en la tabla VariablesProyecto.
    ''' </summary>
    Public Class CLS_ProjectVariableDAL

        ''' <summary>
        ''' Every read uses this column list, so it must include each column that GetInfo reads.
        ''' </summary>
        Private Const SelectColumns As String = "SELECT Prva_Id, Pro_Programa, Sec_Seccion, Pva_Variable, Pva_Tipo, Pva_ValNum FROM VariablesProyecto"

        Public Property ConnectionString As String

        Public Sub New()
            Me.ConnectionString = CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>
        ''' CDec throws on a DBNull Pva_ValNum, and CInt throws on a DBNull Prva_Id. The text
        ''' columns become an empty string on DBNull.
        ''' </summary>
        Private Shared Function GetInfo(ByVal Row As DataRow) As CLS_ProjectVariableInfo
            Return New CLS_ProjectVariableInfo With {
                .Id = CInt(Row("Prva_Id")),
                .ProgramName = Row("Pro_Programa").ToString(),
                .SectionName = Row("Sec_Seccion").ToString(),
                .VariableName = Row("Pva_Variable").ToString(),
                .VariableType = Row("Pva_Tipo").ToString(),
                .NumeroValue = CDec(Row("Pva_ValNum"))}
        End Function

        ''' <summary>
        ''' An empty table gives Nothing. Only the first row is mapped.
        ''' </summary>
        Private Shared Function GetFirst(ByVal Table As DataTable) As CLS_ProjectVariableInfo
            If Table.Rows.Count = 0 Then Return Nothing
            Return GetInfo(Table.Rows(0))
        End Function

        ''' <summary>
        ''' The Id parameter is a Short, so only ids up to 32767 can be looked up here, even though
        ''' CLS_ProjectVariableInfo.Id is an Integer.
        ''' </summary>
        Public Function GetProjectVariable(ByVal Id As Short) As CLS_ProjectVariableInfo
            Return GetFirst(CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " WHERE Prva_Id = @p0", Id))
        End Function

        Public Function GetProjectVariable(ByVal ProgramName As String, ByVal SectionName As String, ByVal VariableName As String) As CLS_ProjectVariableInfo
            ' All three parts must match exactly. If more than one row matches, the first one the
            ' database returns is used.
            Return GetFirst(CLS_DataAccess.GetDataTable(Me.ConnectionString,
                SelectColumns & " WHERE Pro_Programa = @p0 AND Sec_Seccion = @p1 AND Pva_Variable = @p2", ProgramName, SectionName, VariableName))
        End Function

        Public Function GetAllProjectVariables() As List(Of CLS_ProjectVariableInfo)
            Dim Result As New List(Of CLS_ProjectVariableInfo)
            ' The rows are ordered by Prva_Id. An empty table gives an empty list.
            For Each Row As DataRow In CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " ORDER BY Prva_Id").Rows
                Result.Add(GetInfo(Row))
            Next
            Return Result
        End Function

        ''' <summary>Inserta la variable y regresa su nuevo Id.</summary>
        Public Function Insert(ByVal ProjectVariableInfo As CLS_ProjectVariableInfo) As Integer
            With ProjectVariableInfo
                ' The generated Prva_Id is returned and is not written back into
                ' ProjectVariableInfo.
                Return CInt(CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                    "INSERT INTO VariablesProyecto (Pro_Programa, Sec_Seccion, Pva_Variable, Pva_Tipo, Pva_ValNum) VALUES (@p0, @p1, @p2, @p3, @p4) RETURNING Prva_Id",
                    .ProgramName, .SectionName, .VariableName, .VariableType, .NumeroValue))
            End With
        End Function

        ''' <summary>Regresa el número de filas actualizadas.</summary>
        Public Function Update(ByVal ProjectVariableInfo As CLS_ProjectVariableInfo) As Integer
            With ProjectVariableInfo
                ' Id is the last argument, bound to @p5. All five value columns are overwritten.
                Return CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                    "UPDATE VariablesProyecto SET Pro_Programa = @p0, Sec_Seccion = @p1, Pva_Variable = @p2, Pva_Tipo = @p3, Pva_ValNum = @p4 WHERE Prva_Id = @p5",
                    .ProgramName, .SectionName, .VariableName, .VariableType, .NumeroValue, .Id)
            End With
        End Function

        ''' <summary>Regresa el número de filas borradas.</summary>
        Public Function DeleteProjectVariable(ByVal Id As Short) As Integer
            ' Like GetProjectVariable(Id), this takes a Short, which limits it to ids up to 32767.
            Return CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString, "DELETE FROM VariablesProyecto WHERE Prva_Id = @p0", Id)
        End Function

    End Class
End Namespace
