Namespace ABCP.DataLayer
    ''' <summary>
    ''' Permissions of each system in table PERMISSIONS, one a (SystemId, Index).
    ''' </summary>
    Public Class CLS_Permission

        ''' <summary>
        ''' Defaults to the global connection in New and can be pointed elsewhere afterwards; each
        ''' query reads it when it runs.
        ''' </summary>
        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>
        ''' Maps only the first row, as callers query by Id or by (SystemId, Index); an empty table
        ''' gives Nothing. Id, SystemId, Index and UserDefault must not be NULL, while Description
        ''' goes through Value.
        ''' </summary>
        Private Function ToInfo(ByVal Table As DataTable) As EntityObjects.CLS_PermissionInfo
            If Table.Rows.Count = 0 Then Return Nothing
            Dim Row As DataRow = Table.Rows(0)
            Return New EntityObjects.CLS_PermissionInfo With {.Id = CInt(Row("Id")), .SystemId = CInt(Row("SystemId")),
                .Index = CInt(Row("Index")), .Description = Common.DataLayer.CLS_DataAccess.Value(Row, "Description"),
                .UserDefault = CBool(Row("UserDefault"))}
        End Function

        ''' <summary>The permission with that id, or Nothing.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_PermissionInfo
            Return ToInfo(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT * FROM PERMISSIONS WHERE Id = @p0", Id))
        End Function

        ''' <summary>The permission of that system at that index, or Nothing.</summary>
        Public Function GetEntityObject(ByVal SystemId As Integer, ByVal Index As Integer) As EntityObjects.CLS_PermissionInfo
            ' Lookup by system and index, which CreateSystemPermission uses to find an existing
            ' entry.
            Return ToInfo(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT * FROM PERMISSIONS WHERE SystemId = @p0 AND Index = @p1", SystemId, Index))
        End Function

        ''' <summary>Returns the new id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_PermissionInfo) As Integer
            ' Info.Id is ignored and not set; the new id is only the return value.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO PERMISSIONS (SystemId, Index, Description, UserDefault) VALUES (@p0, @p1, @p2, @p3) RETURNING Id",
                Info.SystemId, Info.Index, Info.Description, Info.UserDefault))
        End Function

        ''' <summary>Returns the number of rows changed.</summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_PermissionInfo) As Integer
            ' Matches on Info.Id, so moving a permission to another system or index keeps its id;
            ' 0 rows means no permission had that id.
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE PERMISSIONS SET SystemId = @p0, Index = @p1, Description = @p2, UserDefault = @p3 WHERE Id = @p4",
                Info.SystemId, Info.Index, Info.Description, Info.UserDefault, Info.Id)
        End Function

        ''' <summary>The id of the system's permission at that index, inserted when it is not there yet.</summary>
        Public Function CreateSystemPermission(ByVal SystemId As Integer, ByVal Index As Integer,
                                               ByVal Description As String, ByVal UserDefault As Boolean) As Integer
            ' Looked up by the pair first: when it exists its id is returned and the Description
            ' and UserDefault given are ignored, so asking for (3, 7) when Id 12 already holds it
            ' returns 12 with its old description.
            Dim Existing As EntityObjects.CLS_PermissionInfo = GetEntityObject(SystemId, Index)
            If Existing IsNot Nothing Then Return Existing.Id
            ' Only reached when the pair is missing; the result is the id that RETURNING gave
            ' Insert.
            Return Insert(New EntityObjects.CLS_PermissionInfo With {.SystemId = SystemId, .Index = Index,
                                                                     .Description = Description, .UserDefault = UserDefault})
        End Function

    End Class
End Namespace
