Namespace Estuder.DataLayer
    ''' <summary>
    ''' Options of the menu items in table FILE01 (one for each item that opens something).
    ''' </summary>
    Public Class CLS_FILE01

        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ''' <summary>The columns of FILE01 as the entity names them; Icon only when the file is wanted.</summary>
        Private Shared Function Columns(ByVal IncludeFile As Boolean) As String
            Return "ID_FILE01, ID_NIVMEN00, FileFullPath, Parameters, ItemType, LongDescription, ShortDescription, ProgramCode, UrlDocumentation" &
                If(IncludeFile, ", Icon", String.Empty)
        End Function

        Private Shared Function ToList(ByVal Table As DataTable) As List(Of EntityObjects.CLS_MenuOptionInfo)
            Dim List As New List(Of EntityObjects.CLS_MenuOptionInfo)
            For Each Row As DataRow In Table.Rows
                Dim Info As New EntityObjects.CLS_MenuOptionInfo
                Info.Id = CInt(Row("ID_FILE01"))
                Info.MenuId = CInt(Row("ID_NIVMEN00"))
                Info.FileFullPath = Common.DataLayer.CLS_DataAccess.Value(Row, "FileFullPath")
                Info.Parameters = Common.DataLayer.CLS_DataAccess.Value(Row, "Parameters")
                Info.ItemType = CInt(Row("ItemType"))
                Info.LongDescription = Common.DataLayer.CLS_DataAccess.Value(Row, "LongDescription")
                Info.ShortDescription = Common.DataLayer.CLS_DataAccess.Value(Row, "ShortDescription")
                Info.ProgramCode = Common.DataLayer.CLS_DataAccess.Value(Row, "ProgramCode")
                Info.UrlDocumentation = Common.DataLayer.CLS_DataAccess.Value(Row, "UrlDocumentation")
                If Table.Columns.Contains("Icon") Then Info.Icon = Common.DataLayer.CLS_DataAccess.Value(Row, "Icon")
                List.Add(Info)
            Next
            Return List
        End Function

        Public Function GetEntityObject(ByVal Id As Integer, ByVal IncludeFile As Boolean) As EntityObjects.CLS_MenuOptionInfo
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT " & Columns(IncludeFile) & " FROM FILE01 WHERE ID_FILE01 = @p0", Id)).FirstOrDefault()
        End Function

        ''' <summary>Inserts the option of menu item Info.MenuId and returns its new id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_MenuOptionInfo) As Integer
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO FILE01 (ID_NIVMEN00, FileFullPath, Parameters, ItemType, LongDescription, ShortDescription, ProgramCode, Icon, UrlDocumentation) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8) RETURNING ID_FILE01",
                Info.MenuId, Info.FileFullPath, Info.Parameters, Info.ItemType, Info.LongDescription, Info.ShortDescription, Info.ProgramCode, Info.Icon, Info.UrlDocumentation))
        End Function

        ''' <summary>Updates the option of that id and returns the id; an Icon of Nothing (read without the file) keeps the stored one.</summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_MenuOptionInfo) As Integer
            Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE FILE01 SET ID_NIVMEN00 = @p0, FileFullPath = @p1, Parameters = @p2, ItemType = @p3, LongDescription = @p4, ShortDescription = @p5, " &
                "ProgramCode = @p6, Icon = COALESCE(@p7, Icon), UrlDocumentation = @p8 WHERE ID_FILE01 = @p9",
                Info.MenuId, Info.FileFullPath, Info.Parameters, Info.ItemType, Info.LongDescription, Info.ShortDescription, Info.ProgramCode, Info.Icon, Info.UrlDocumentation, Info.Id)
            Return Info.Id
        End Function

        ''' <summary>Creates the option record of an existing menu item (Info.MenuId); returns its id.</summary>
        Public Function CreateMenuOption(ByVal Info As EntityObjects.CLS_MenuOptionInfo) As Integer
            Return Insert(Info)
        End Function

        ''' <summary>
        ''' The options matching the values set in the criteria (ids and ItemType other than 0, strings not empty).
        ''' </summary>
        Public Function FindBy(ByVal Criteria As EntityObjects.CLS_MenuOptionInfo, ByVal IncludeFile As Boolean) As List(Of EntityObjects.CLS_MenuOptionInfo)
            Dim Values As New List(Of Object)
            Dim Sql As String = "SELECT " & Columns(IncludeFile) & " FROM FILE01 WHERE 1 = 1" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"ID_FILE01", Criteria.Id}, {"ID_NIVMEN00", Criteria.MenuId}, {"ItemType", Criteria.ItemType},
                {"FileFullPath", Criteria.FileFullPath}, {"Parameters", Criteria.Parameters}, {"LongDescription", Criteria.LongDescription},
                {"ShortDescription", Criteria.ShortDescription}, {"ProgramCode", Criteria.ProgramCode}, {"UrlDocumentation", Criteria.UrlDocumentation}}, Values)
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, Sql & " ORDER BY ID_FILE01", Values.ToArray()))
        End Function

        Public Function GetOptionTable() As DataTable
            Return GetOptionTable(False)
        End Function

        ''' <summary>All the options, with the icon data only when IncludeFileData is set.</summary>
        Public Function GetOptionTable(ByVal IncludeFileData As Boolean) As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT " & Columns(IncludeFileData) & " FROM FILE01 ORDER BY ID_FILE01")
        End Function

    End Class
End Namespace
