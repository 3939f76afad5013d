Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace Estuder.DataLayer
    ''' <summary>
    ''' The Estuder product record, table PRODUCTINFO (the record saved last).
    ''' </summary>
    Public Class CLS_ProductInfo

        Public Property ConnectionString As String = CLS_DataAccess.DefaultConnectionString()

        ''' <summary>The product record saved last (the highest Id), or Nothing when none is stored.</summary>
        Public Function GetEntityObject() As EntityObjects.CLS_ProductInfo
            Dim Table As DataTable = CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT Id, EstuderVersion FROM PRODUCTINFO ORDER BY Id DESC LIMIT 1")
            If Table.Rows.Count = 0 Then Return Nothing
            Return New EntityObjects.CLS_ProductInfo With {
                .Id = CInt(Table.Rows(0)("Id")),
                .EstuderVersion = CLS_DataAccess.Value(Table.Rows(0), "EstuderVersion")}
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
            ProductInfo.Id = CInt(CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO PRODUCTINFO (EstuderVersion) VALUES (@p0) RETURNING Id", ProductInfo.EstuderVersion))
            Return ProductInfo.Id
        End Function

        ''' <summary>Returns the Id, or 0 when no record has it.</summary>
        Public Function Update(ByVal ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
            If CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE PRODUCTINFO SET EstuderVersion = @p0 WHERE Id = @p1", ProductInfo.EstuderVersion, ProductInfo.Id) = 0 Then Return 0
            Return ProductInfo.Id
        End Function

    End Class
End Namespace
