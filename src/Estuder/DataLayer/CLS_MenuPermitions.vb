Namespace Estuder.DataLayer
    ''' <summary>
    ''' Permissions on the menu items (NIVMEN00) in table MENUPERMITIONS, one row for each item of a user
    ''' (Initials), a position (PositionCode) or a group (GroupCode).
    ''' </summary>
    Public Class CLS_MenuPermitions

        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>Sets the permission on the item for the holder in that column (Initials, PositionCode or GroupCode).</summary>
        Private Function SavePermition(ByVal Column As String, ByVal Code As String, ByVal ItemId As Integer, ByVal Permition As Boolean) As Boolean
            If Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE MENUPERMITIONS SET Permition = @p2 WHERE " & Column & " = @p0 AND ItemId = @p1", Code, ItemId, Permition) > 0 Then
                Return True
            End If
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "INSERT INTO MENUPERMITIONS (" & Column & ", ItemId, Permition) VALUES (@p0, @p1, @p2)", Code, ItemId, Permition) > 0
        End Function

        ''' <summary>The items and permissions of the holder in that column: ItemId, OptionName, Permition.</summary>
        Private Function GetPermitions(ByVal Column As String, ByVal Code As String) As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT p.ItemId, n.OptionName, p.Permition FROM MENUPERMITIONS p LEFT JOIN NIVMEN00 n ON n.ID_NIVMEN00 = p.ItemId " &
                "WHERE p." & Column & " = @p0 ORDER BY p.ItemId", Code)
        End Function

        Public Function SaveMenuPermition(ByVal Initials As String, ByVal ItemId As Integer, ByVal Permition As Boolean) As Boolean
            Return SavePermition("Initials", Initials, ItemId, Permition)
        End Function

        Public Function SavePositionMenuPermition(ByVal PositionCode As String, ByVal ItemId As Integer, ByVal Permition As Boolean) As Boolean
            Return SavePermition("PositionCode", PositionCode, ItemId, Permition)
        End Function

        Public Function SaveGroupMenuPermition(ByVal GroupCode As String, ByVal ItemId As Integer, ByVal Permition As Boolean) As Boolean
            Return SavePermition("GroupCode", GroupCode, ItemId, Permition)
        End Function

        Public Function GetMenuPermitionsByUser(ByVal Initials As String) As DataTable
            Return GetPermitions("Initials", Initials)
        End Function

        Public Function GetMenuPermitionByPositionCode(ByVal PositionCode As String) As DataTable
            Return GetPermitions("PositionCode", PositionCode)
        End Function

        Public Function GetMenuPermitionByGroupCode(ByVal GroupCode As String) As DataTable
            Return GetPermitions("GroupCode", GroupCode)
        End Function

        ''' <summary>
        ''' The items granted to the user, the position or the group. An item with an option is granted by option:
        ''' Id_NivMen01 = the item, ID_NIVMEN00 and ID_SUBMENU = its parent. An item without one is granted as a
        ''' whole submenu: Id_NivMen01 = 0, ID_NIVMEN00 and ID_SUBMENU = the item.
        ''' </summary>
        Public Function GetAllUserPermitions(ByVal Initials As String, ByVal PositionCode As String, ByVal GroupCode As String) As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT DISTINCT CASE WHEN o.HasOption THEN n.ID_NIVMEN00 ELSE 0 END AS Id_NivMen01, " &
                "CASE WHEN o.HasOption THEN n.ParentId ELSE n.ID_NIVMEN00 END AS ID_NIVMEN00, " &
                "CASE WHEN o.HasOption THEN n.ParentId ELSE n.ID_NIVMEN00 END AS ID_SUBMENU " &
                "FROM MENUPERMITIONS p JOIN NIVMEN00 n ON n.ID_NIVMEN00 = p.ItemId " &
                "CROSS JOIN LATERAL (SELECT EXISTS (SELECT 1 FROM FILE01 f WHERE f.ID_NIVMEN00 = n.ID_NIVMEN00) AS HasOption) o " &
                "WHERE p.Permition AND (p.Initials = @p0 OR p.PositionCode = @p1 OR p.GroupCode = @p2)",
                Initials, PositionCode, GroupCode)
        End Function

        ''' <summary>Grants the user every item of the menu.</summary>
        Public Function ActivateMenuForUser(ByVal Initials As String) As Boolean
            Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE MENUPERMITIONS SET Permition = TRUE WHERE Initials = @p0; " &
                "INSERT INTO MENUPERMITIONS (Initials, ItemId, Permition) SELECT @p0, n.ID_NIVMEN00, TRUE FROM NIVMEN00 n " &
                "WHERE NOT EXISTS (SELECT 1 FROM MENUPERMITIONS p WHERE p.Initials = @p0 AND p.ItemId = n.ID_NIVMEN00)", Initials)
            Return True
        End Function

    End Class
End Namespace
