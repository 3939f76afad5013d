Namespace Estuder.DataLayer
    ''' <summary>
    ''' Items of the system menu in table NIVMEN00 (ParentId 0 at the top); an item's option is in FILE01.
    ''' </summary>
    Public Class CLS_NIVMEN00

        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        Private Const Columns As String = "ID_NIVMEN00, IsActive, ParentId, OptionName, Description, SystemId, ProgramCode"

        Private Shared Function ToList(ByVal Table As DataTable) As List(Of EntityObjects.CLS_MenuInfo)
            Dim List As New List(Of EntityObjects.CLS_MenuInfo)
            For Each Row As DataRow In Table.Rows
                Dim Info As New EntityObjects.CLS_MenuInfo
                Info.Id = CInt(Row("ID_NIVMEN00"))
                Info.IsActive = CBool(Row("IsActive"))
                Info.ParentId = CInt(Row("ParentId"))
                Info.OptionName = Common.DataLayer.CLS_DataAccess.Value(Row, "OptionName")
                Info.Description = Common.DataLayer.CLS_DataAccess.Value(Row, "Description")
                Info.SystemId = CInt(Row("SystemId"))
                Info.ProgramCode = Common.DataLayer.CLS_DataAccess.Value(Row, "ProgramCode")
                List.Add(Info)
            Next
            Return List
        End Function

        ''' <summary>Deletes the items chosen by the condition on NIVMEN00, and their options; returns the rows deleted.</summary>
        Private Function DeleteItems(ByVal Condition As String, ByVal ParamArray Values() As Object) As Integer
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "DELETE FROM FILE01 WHERE ID_NIVMEN00 IN (SELECT ID_NIVMEN00 FROM NIVMEN00 WHERE " & Condition & "); " &
                "DELETE FROM NIVMEN00 WHERE " & Condition, Values)
        End Function

        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_MenuInfo
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT " & Columns & " FROM NIVMEN00 WHERE ID_NIVMEN00 = @p0", Id)).FirstOrDefault()
        End Function

        ''' <summary>The id of the first item matching the values set in MenuInfo, or 0 when none does.</summary>
        Public Function GetEntityObject(ByVal MenuInfo As EntityObjects.CLS_MenuInfo) As Integer
            Dim Found As List(Of EntityObjects.CLS_MenuInfo) = FindBy(MenuInfo)
            If Found.Count = 0 Then Return 0
            Return Found(0).Id
        End Function

        ''' <summary>
        ''' The items matching the values set in the criteria (Id, ParentId and SystemId other than 0, strings not
        ''' empty; IsActive is not compared).
        ''' </summary>
        Public Function FindBy(ByVal Menu As EntityObjects.CLS_MenuInfo) As List(Of EntityObjects.CLS_MenuInfo)
            Dim Values As New List(Of Object)
            Dim Sql As String = "SELECT " & Columns & " FROM NIVMEN00 WHERE 1 = 1" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"ID_NIVMEN00", Menu.Id}, {"ParentId", Menu.ParentId}, {"OptionName", Menu.OptionName},
                {"Description", Menu.Description}, {"SystemId", Menu.SystemId}, {"ProgramCode", Menu.ProgramCode}}, Values)
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, Sql & " ORDER BY ID_NIVMEN00", Values.ToArray()))
        End Function

        ''' <summary>
        ''' Every item with its option, if any: the item id in column ID_NIVMEN06, then ParentId, OptionName,
        ''' Description, IsActive, SystemId, ProgramCode, ID_FILE01, FileFullPath, Parameters, ItemType, UrlDocumentation.
        ''' </summary>
        Public Function GetSimpleMenuTable() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT n.ID_NIVMEN00 AS ID_NIVMEN06, n.ParentId, n.OptionName, n.Description, n.IsActive, n.SystemId, n.ProgramCode, " &
                "f.ID_FILE01, f.FileFullPath, f.Parameters, f.ItemType, f.UrlDocumentation " &
                "FROM NIVMEN00 n LEFT JOIN FILE01 f ON f.ID_NIVMEN00 = n.ID_NIVMEN00 ORDER BY n.ParentId, n.ID_NIVMEN00")
        End Function

        ''' <summary>
        ''' The items under the top (ParentId 0), each after its parent, with its depth in column Level (0 at the top).
        ''' </summary>
        Public Function GetTreeMenuTable() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "WITH RECURSIVE Tree AS (" &
                "SELECT " & Columns & ", 0 AS Level, ARRAY[ID_NIVMEN00] AS Path FROM NIVMEN00 WHERE ParentId = 0 " &
                "UNION ALL SELECT n.ID_NIVMEN00, n.IsActive, n.ParentId, n.OptionName, n.Description, n.SystemId, n.ProgramCode, " &
                "t.Level + 1, t.Path || n.ID_NIVMEN00 FROM NIVMEN00 n JOIN Tree t ON n.ParentId = t.ID_NIVMEN00) " &
                "SELECT " & Columns & ", Level FROM Tree ORDER BY Path")
        End Function

        ''' <summary>Inserts the item and, when OptionInfo is given, its option; returns the new item id.</summary>
        Public Function CreateMenuItem(ByVal MenuInfo As EntityObjects.CLS_MenuInfo, ByVal OptionInfo As EntityObjects.CLS_MenuOptionInfo) As Integer
            Dim Id As Integer = CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO NIVMEN00 (IsActive, ParentId, OptionName, Description, SystemId, ProgramCode) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5) RETURNING ID_NIVMEN00",
                MenuInfo.IsActive, MenuInfo.ParentId, MenuInfo.OptionName, MenuInfo.Description, MenuInfo.SystemId, MenuInfo.ProgramCode))
            If Not OptionInfo Is Nothing Then
                OptionInfo.MenuId = Id
                Dim Options As New CLS_FILE01(ConnectionString)
                Options.Insert(OptionInfo)
            End If
            Return Id
        End Function

        ''' <summary>Updates the item of that id and returns the id.</summary>
        Public Function Update(ByVal MenuInfo As EntityObjects.CLS_MenuInfo) As Integer
            Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE NIVMEN00 SET IsActive = @p0, ParentId = @p1, OptionName = @p2, Description = @p3, SystemId = @p4, ProgramCode = @p5 " &
                "WHERE ID_NIVMEN00 = @p6",
                MenuInfo.IsActive, MenuInfo.ParentId, MenuInfo.OptionName, MenuInfo.Description, MenuInfo.SystemId, MenuInfo.ProgramCode, MenuInfo.Id)
            Return MenuInfo.Id
        End Function

        ''' <summary>Deletes the item and its option.</summary>
        Public Sub Delete(ByVal Id As Integer)
            DeleteItems("ID_NIVMEN00 = @p0", Id)
        End Sub

        ''' <summary>Deletes the items of that program (a satellite system) and their options; True when any was deleted.</summary>
        Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Boolean
            Return DeleteItems("ProgramCode = @p0", ProgramCode) > 0
        End Function

        ''' <summary>The id of the first item whose option is of that option type (EXEC02), or 0 when there is none.</summary>
        Public Function GetIdNIVMEN00(ByVal OptionTypeId As Integer) As Integer
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT ID_NIVMEN00 FROM FILE01 WHERE ItemType = @p0 ORDER BY ID_NIVMEN00 LIMIT 1", OptionTypeId)
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

        ''' <summary>The program code of the item, or an empty string when the item has none.</summary>
        Public Function FindProgramCodeItem(ByVal ItemId As Integer) As String
            Dim Code As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT ProgramCode FROM NIVMEN00 WHERE ID_NIVMEN00 = @p0", ItemId)
            If Code Is Nothing Then Return String.Empty
            Return CStr(Code)
        End Function

        ''' <summary>The id of the first item with that program code, or 0 when there is none.</summary>
        Public Function ExistProgramCode(ByVal ProgramCode As String) As Integer
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT ID_NIVMEN00 FROM NIVMEN00 WHERE ProgramCode = @p0 ORDER BY ID_NIVMEN00 LIMIT 1", ProgramCode)
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

        ''' <summary>Deletes the items, and their options, whose ids are not in the list.</summary>
        Public Sub RemoveMissingItem(ByVal ListMenu As List(Of Integer))
            DeleteItems("NOT (ID_NIVMEN00 = ANY(@p0))", ListMenu.ToArray())
        End Sub

        ''' <summary>Deletes the items of that program, and their options, whose ids are not in the list.</summary>
        Public Sub RemoveMissingItem(ByVal ProgramCode As String, ByVal ListMenu As List(Of Integer))
            DeleteItems("NOT (ID_NIVMEN00 = ANY(@p0)) AND ProgramCode = @p1", ListMenu.ToArray(), ProgramCode)
        End Sub

    End Class
End Namespace
