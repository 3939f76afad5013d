Namespace Estuder.DataLayer
    ''' <summary>
    ''' Module variables in table MODULEVARIABLES.
    ''' </summary>
    Public Class CLS_ModuleVariablesDAL

        ''' <summary>
        ''' findBy and both GetSimpleHelpTable overloads add clauses to this select list, so a
        ''' column change here must match the row mapping in findBy.
        ''' </summary>
        Private Const SelectVariables As String = "SELECT Id, OptionType, VariableName, VariableValue FROM MODULEVARIABLES"

        ''' <summary>
        ''' Read at each call, so a change affects every later query.
        ''' </summary>
        Public Property ConnectionString As String

        Public Sub New()
            ' Uses the shared default connection string; this class has no constructor that takes
            ' one.
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>Inserts the variable and returns its new id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_ModuleVariablesInfo) As Integer
            ' The generated id comes back through RETURNING; Info.Id is ignored and left
            ' unchanged.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO MODULEVARIABLES (OptionType, VariableName, VariableValue) VALUES (@p0, @p1, @p2) RETURNING Id",
                Info.OptionType, Info.VariableName, Info.VariableValue))
        End Function

        ''' <summary>Updates the variable of that id; returns the rows changed.</summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_ModuleVariablesInfo) As Integer
            ' All three columns are overwritten with what Info holds; 0 rows changed means no
            ' variable has Info.Id.
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE MODULEVARIABLES SET OptionType = @p0, VariableName = @p1, VariableValue = @p2 WHERE Id = @p3",
                Info.OptionType, Info.VariableName, Info.VariableValue, Info.Id)
        End Function

        ''' <summary>Deletes the variable of that id; returns the rows deleted.</summary>
        Public Function Delete(ByVal Info As EntityObjects.CLS_ModuleVariablesInfo) As Integer
            ' Only Info.Id is used; the other fields of Info play no part.
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString, "DELETE FROM MODULEVARIABLES WHERE Id = @p0", Info.Id)
        End Function

        ''' <summary>The variables matching the values set in the criteria (an Id other than 0, non-empty strings).</summary>
        Public Function findBy(ByVal Criteria As EntityObjects.CLS_ModuleVariablesInfo) As EntityObjects.CLS_ModuleVariablesInfo()
            ' Filled by Where with one value for each condition it appends, passed on in the same
            ' order.
            Dim Values As New List(Of Object)
            Dim Sql As String = SelectVariables & " WHERE 1 = 1" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Id", Criteria.Id}, {"OptionType", Criteria.OptionType}, {"VariableName", Criteria.VariableName},
                {"VariableValue", Criteria.VariableValue}}, Values)
            Dim List As New List(Of EntityObjects.CLS_ModuleVariablesInfo)
            ' Rows come back in id order.
            For Each Row As DataRow In Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, Sql & " ORDER BY Id", Values.ToArray()).Rows
                ' OptionType and VariableName go through CStr, which throws on DBNull, while
                ' VariableValue is read through the Value helper instead.
                List.Add(New EntityObjects.CLS_ModuleVariablesInfo With {
                    .Id = CInt(Row("Id")), .OptionType = CStr(Row("OptionType")), .VariableName = CStr(Row("VariableName")),
                    .VariableValue = Common.DataLayer.CLS_DataAccess.Value(Row, "VariableValue")})
            Next
            ' Returns an array, empty when nothing matches.
            Return List.ToArray()
        End Function

        ''' <summary>
        ''' Sorted by OptionType, then VariableName, so each type's variables are grouped together.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, SelectVariables & " ORDER BY OptionType, VariableName")
        End Function

        Public Function GetSimpleHelpTable(ByVal OptionType As String) As DataTable
            ' Only rows whose OptionType equals the argument exactly, sorted by name.
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, SelectVariables & " WHERE OptionType = @p0 ORDER BY VariableName", OptionType)
        End Function

    End Class
End Namespace
