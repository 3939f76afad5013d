' Queries a DBF table through the data layer and returns it as a DataTable, or Nothing when either
' argument is null or blank or the query throws.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Namespace eBook.BusinessLayer
Public Class CLS_DBF_INTERFACE
    Public Shared Function getDBFTable(ByVal TableName As String, ByVal Path As String) As System.Data.DataTable
        Try
            If TableName IsNot Nothing AndAlso TableName.Trim <> String.Empty _
                        AndAlso Path IsNot Nothing AndAlso Path.Trim <> String.Empty Then
                ' The arguments pass through untrimmed, since Trim is used only for the blank
                ' check.
                Return CLS_DBFQUERY.QueryDBF(TableName, Path)
            End If
            Return Nothing
        Catch ex As Exception
            Console.WriteLine("getDBFTable => " & ex.TargetSite.Name & " - " & ex.Message)
            ' A failure is only logged to the console, so callers get the same Nothing as for
            ' blank input.
            Return Nothing
        End Try
    End Function
End Class
End Namespace
