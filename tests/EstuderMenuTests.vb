Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>
''' Exercises CLS_MENU, CLS_MENU_FILE and CLS_MenuPermitions: menu items, the option rows holding
''' their file and type, and permissions by user initials, position and group. Tables are compared
''' as ordered Id arrays.
''' </summary>
Public Class EstuderMenuTests

    Private ReadOnly Menu As CLS_MENU
    Private ReadOnly FormsType, ReportsType As Integer

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test starts after Configure with two option
    ''' types, FORMS and REPORTS. The tests compare ItemType against their Ids, and CreateMenuOption
    ''' finds a type by this name.
    ''' </summary>
    Public Sub New()
        Configure("NIVMEN00", "FILE01", "MENUPERMITIONS", "EXEC02")
        Menu = New CLS_MENU()
        Dim Types As New CLS_OptionType()
        FormsType = Types.Save(New CLS_OptionTypeInfo With {.OptionType = "FORMS"})
        ReportsType = Types.Save(New CLS_OptionTypeInfo With {.OptionType = "REPORTS"})
    End Sub

    ''' <summary>
    ''' Reads one column of every row as Integer, keeping row order, since the tests assert order as
    ''' well as content.
    ''' </summary>
    Private Function Ids(ByVal Table As DataTable, ByVal Column As String) As Integer()
        Return Table.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(Column))).ToArray()
    End Function

    <Fact>
    Public Sub MenuItemsAndOptionsAreCreatedAndRead()
        ' Parent 0 puts an item at the top level, as the tree's Level 0 below shows.
        Dim Sales As Integer = Menu.CreateMenuItem(0, "Ventas", "Menú de ventas", "VEN")
        ' With an Integer in place of a path, a FORMS option is stored with Parameters "ID=25" and
        ' long description "25", while the REPORTS one below gets "id_nivmen01=7".
        Dim Invoice As Integer = Menu.CreateMenuOption(Sales, "Facturas", "Facturación", "FORMS", 25, New Byte() {1, 2}, "http://doc/fac", "VEN")
        Dim Report As Integer = Menu.CreateMenuOption(Sales, "Resumen", "Reporte", "REPORTS", 7, Nothing, Nothing, "VEN")
        ' This overload takes the file path and the parameter string and stores both as given.
        Dim Tool As Integer = Menu.CreateMenuOption(0, "Cargar", "Carga", "FORMS", "C:\Sistemas\carga.xml", "ID=3;AÑO=2018", Nothing, Nothing, "HER")

        Dim Item As CLS_MenuInfo = Menu.GetEntityObject(Sales)
        Assert.Equal({"Ventas", "Menú de ventas", "VEN"}, {Item.OptionName, Item.Description, Item.ProgramCode})
        ' An item made by CreateMenuItem starts inactive, while an option starts active.
        Assert.False(Item.IsActive)
        Assert.True(Menu.GetEntityObject(Invoice).IsActive)
        ' Given a criteria object, GetEntityObject returns the matching Id rather than the object,
        ' and 0 when nothing matches.
        Assert.Equal(Report, Menu.GetEntityObject(New CLS_MenuInfo With {.ParentId = Sales, .OptionName = "Resumen"}))
        Assert.Equal(0, Menu.GetEntityObject(New CLS_MenuInfo With {.OptionName = "Compras"}))
        ' Tool has program code HER, so the VEN search gives only the three others, in creation
        ' order.
        Assert.Equal({Sales, Invoice, Report}, Menu.FindBy(New CLS_MenuInfo With {.ProgramCode = "VEN"}).Select(Function(m) m.Id))

        Dim Options As New CLS_MENU_FILE()
        Dim InvoiceOption As CLS_MenuOptionInfo = Options.GetMenuOption(Invoice)
        Assert.Equal({"ID=25", "25", "Facturas"}, {InvoiceOption.Parameters, InvoiceOption.LongDescription, InvoiceOption.ShortDescription})
        Assert.Equal(FormsType, InvoiceOption.ItemType)
        Assert.Equal("id_nivmen01=7", Options.GetMenuOption(Report).Parameters)
        Assert.Equal(ReportsType, Options.GetMenuOption(Report).ItemType)
        Dim ToolOption As CLS_MenuOptionInfo = Options.GetMenuOption(Tool)
        Assert.Equal({"C:\Sistemas\carga.xml", "ID=3;AÑO=2018"}, {ToolOption.FileFullPath, ToolOption.Parameters})
        ' An item with no option row makes GetMenuOption throw.
        Assert.Contains("Detalles: No fué posible", Assert.Throws(Of Exception)(Sub() Options.GetMenuOption(Sales)).Message)

        ' An empty or unknown option type creates nothing, in both forms.
        Assert.Equal(0, Menu.CreateMenuOption(Sales, "X", "X", "", 1, Nothing, Nothing, "VEN"))
        Assert.Equal(0, Menu.CreateMenuOption(Sales, "X", "X", "VISTAS", 1, Nothing, Nothing, "VEN"))
        Assert.Equal(0, Menu.CreateMenuOption(Sales, "X", "X", "VISTAS", "a.xml", "", Nothing, Nothing, "VEN"))
        Assert.Equal(0, Menu.CreateMenuOption(Sales, "X", "X", Nothing, "a.xml", "", Nothing, Nothing, "VEN"))

        Dim Table As DataTable = Menu.GetMenu()
        ' GetMenu lists both top-level entries, Sales and Tool, before the options under Sales,
        ' and carries each option's Parameters.
        Assert.Equal({Sales, Tool, Invoice, Report}, Ids(Table, "ID_NIVMEN06"))
        Assert.Equal("ID=25", Table.Select("ID_NIVMEN06 = " & Invoice)(0)("Parameters"))
        Dim Tree As DataTable = Menu.GetTreeMenuTable()
        ' The tree is depth-first: Sales, then its two options at Level 1, then Tool at Level 0.
        Assert.Equal({Sales, Invoice, Report, Tool}, Ids(Tree, "ID_NIVMEN00"))
        Assert.Equal({0, 1, 1, 0}, Ids(Tree, "Level"))
        ' Three options exist, Invoice, Report and Tool; the four refused calls added none.
        Assert.Equal(3, Menu.GetParameterOptions().Count)
    End Sub

    <Fact>
    Public Sub MenuItemsAndOptionsAreSaved()
        ' Save with Nothing for the option stores an item without an option row.
        Dim Sales As Integer = Menu.Save(New CLS_MenuInfo With {.OptionName = "Ventas", .SystemId = 1}, Nothing)
        Dim Invoice As Integer = Menu.Save(New CLS_MenuInfo With {.ParentId = Sales, .OptionName = "Facturas", .IsActive = True},
                                           New CLS_MenuOptionInfo With {.FileFullPath = "fac.xml", .ItemType = FormsType, .Icon = New Byte() {9, 8, 7}})
        Dim Options As New CLS_MENU_FILE()
        Dim InvoiceOption As CLS_MenuOptionInfo = Options.GetMenuOption(Invoice)
        ' GetMenuOption leaves Icon out; GetEntityObject loads the stored bytes with True and
        ' leaves Icon Nothing with False.
        Assert.Null(InvoiceOption.Icon)
        Assert.Equal(New Byte() {9, 8, 7}, Options.GetEntityObject(InvoiceOption.Id, True).Icon)
        Assert.Null(Options.GetEntityObject(InvoiceOption.Id, False).Icon)

        ' Save updates the item and an existing option; SaveItem gives an item without one its option.
        InvoiceOption.FileFullPath = "facturas.xml"
        ' With an Id in both objects, Save updates the item and its option row and returns the
        ' item's Id.
        Assert.Equal(Invoice, Menu.Save(New CLS_MenuInfo With {.Id = Invoice, .ParentId = Sales, .OptionName = "Facturación", .IsActive = True}, InvoiceOption))
        Assert.Equal("Facturación", Menu.GetEntityObject(Invoice).OptionName)
        Assert.Equal("facturas.xml", Options.GetEntityObject(InvoiceOption.Id, False).FileFullPath)
        ' Sales was stored with no option; SaveItem gives it a new option row, read back through
        ' GetMenuOption.
        Assert.Equal(Sales, Menu.SaveItem(New CLS_MenuInfo With {.Id = Sales, .OptionName = "Ventas", .IsActive = True},
                                          New CLS_MenuOptionInfo With {.FileFullPath = "ven.xml", .ItemType = ReportsType}))
        Assert.Equal("ven.xml", Options.GetMenuOption(Sales).FileFullPath)

        ' CLS_MENU_FILE: Save inserts and updates, FindBy searches, the option table leaves the icon out unless asked.
        Dim Extra As New CLS_MenuOptionInfo With {.MenuId = Sales, .FileFullPath = "extra.xml", .ItemType = ReportsType}
        ' CLS_MENU_FILE.Save returns the new Id on insert and the same Id on update.
        Extra.Id = Options.Save(Extra)
        Extra.Parameters = "ID=4"
        Assert.Equal(Extra.Id, Options.Save(Extra))
        ' Two option rows have type REPORTS, ven.xml then extra.xml in creation order; Invoice's
        ' FORMS row is left out.
        Assert.Equal({"ven.xml", "extra.xml"}, Options.FindBy(New CLS_MenuOptionInfo With {.ItemType = ReportsType}, False).Select(Function(o) o.FileFullPath))
        Assert.Equal("ID=4", Options.FindBy(New CLS_MenuOptionInfo With {.MenuId = Sales, .FileFullPath = "extra.xml"}, False).Single().Parameters)
        ' The option table leaves the Icon column out unless asked. With True it has all three
        ' option rows: Invoice, Sales and Extra.
        Assert.False(Options.GetOptionTable().Columns.Contains("Icon"))
        Dim Full As DataTable = Options.GetOptionTable(True)
        Assert.Equal(3, Full.Rows.Count)
        Assert.Equal(New Byte() {9, 8, 7}, Full.Select("ID_FILE01 = " & InvoiceOption.Id)(0)("Icon"))
    End Sub

    <Fact>
    Public Sub ProgramItemsAreFoundAndRemoved()
        Dim Sales As Integer = Menu.CreateMenuItem(0, "Ventas", "", "VEN")
        Dim Invoice As Integer = Menu.CreateMenuOption(Sales, "Facturas", "", "FORMS", 1, Nothing, Nothing, "VEN")
        Dim Report As Integer = Menu.CreateMenuOption(Sales, "Resumen", "", "REPORTS", 2, Nothing, Nothing, "VEN")
        Dim Stock As Integer = Menu.CreateMenuItem(0, "Inventario", "", "INV")
        Dim Count As Integer = Menu.CreateMenuOption(Stock, "Conteo", "", "REPORTS", 3, Nothing, Nothing, "INV")
        Dim Tools As Integer = Menu.CreateMenuItem(0, "Herramientas", "", "HER")

        ' FindProgramCodeItem gives the program code of the entry whose Id it receives, here the
        ' INV option.
        Assert.Equal("INV", Menu.FindProgramCodeItem(Count))
        ' ExistProgramCode gives Stock, the INV item, rather than its option Count.
        Assert.Equal(Stock, Menu.ExistProgramCode("INV"))
        Assert.Equal(0, Menu.ExistProgramCode("XXX"))
        ' GetIdNIVMEN00 gives Report, the REPORTS option created before Count; type 0 gives 0.
        Assert.Equal(Report, Menu.GetIdNIVMEN00(ReportsType))
        Assert.Equal(0, Menu.GetIdNIVMEN00(0))

        ' Only the program's items that are not in the list go, with their options.
        Menu.RemoveMissingItem("VEN", New List(Of Integer) From {Sales, Invoice})
        Assert.Equal({Sales, Invoice, Stock, Count, Tools}, Menu.FindBy(New CLS_MenuInfo).Select(Function(m) m.Id))
        Assert.Equal({Invoice, Count}, Ids(New CLS_MENU_FILE().GetOptionTable(), "ID_NIVMEN00"))
        ' Without a program code every item not in the list goes, so Stock and Count leave too,
        ' and only Invoice's option row remains.
        Menu.RemoveMissingItem(New List(Of Integer) From {Sales, Invoice, Tools})
        Assert.Equal({Sales, Invoice, Tools}, Menu.FindBy(New CLS_MenuInfo).Select(Function(m) m.Id))
        Assert.Equal({Invoice}, Ids(New CLS_MENU_FILE().GetOptionTable(), "ID_NIVMEN00"))

        ' Delete returns True and removes the item's option row with it, leaving the option table
        ' empty.
        Assert.True(Menu.Delete(Invoice))
        Assert.Null(Menu.GetEntityObject(Invoice))
        Assert.Equal(0, New CLS_MENU_FILE().GetOptionTable().Rows.Count)
        ' DeleteSatelliteMenu removes what is left under VEN, only Sales here, and returns False
        ' when nothing more is there to remove.
        Assert.True(Menu.DeleteSatelliteMenu("VEN"))
        Assert.False(Menu.DeleteSatelliteMenu("VEN"))
        Assert.Equal({Tools}, Menu.FindBy(New CLS_MenuInfo).Select(Function(m) m.Id))
    End Sub

    <Fact>
    Public Sub PermissionsAreSavedAndReadPerUserPositionAndGroup()
        Dim Sales As Integer = Menu.CreateMenuItem(0, "Ventas", "", "VEN")
        Dim Invoice As Integer = Menu.CreateMenuOption(Sales, "Facturas", "", "FORMS", 1, Nothing, Nothing, "VEN")
        ' CLS_MenuPermitions takes its connection string as a property.
        Dim Rights As New CLS_MenuPermitions With {.ConnectionString = ConnectionString}

        ' A second save for the same initials and item replaces the first: one row remains, with
        ' Permition False.
        Assert.True(Rights.SaveMenuPermition("JPL", Invoice, True))
        Assert.True(Rights.SaveMenuPermition("JPL", Invoice, False))
        Assert.True(Rights.SavePositionMenuPermition("CONT", Sales, True))
        Assert.True(Rights.SaveGroupMenuPermition("ADM", Invoice, True))
        Dim User As DataRow = Assert.Single(Rights.GetMenuPermitionsByUser("JPL").Rows)
        Assert.Equal({CObj(Invoice), "Facturas", False}, {User("ItemId"), User("OptionName"), User("Permition")})
        Assert.Equal({Sales}, Ids(Rights.GetMenuPermitionByPositionCode("CONT"), "ItemId"))
        Assert.Equal({Invoice}, Ids(Rights.GetMenuPermitionByGroupCode("ADM"), "ItemId"))
        ' Codes are kept per kind: CONT holds a position permission, so asked as a group code it
        ' gives no rows.
        Assert.Equal(0, Rights.GetMenuPermitionByGroupCode("CONT").Rows.Count)

        ' A submenu is granted whole (Id_NivMen01 0), an option by itself; a refused permission grants nothing.
        Dim All As DataTable = Rights.GetAllUserPermitions("JPL", "CONT", Nothing)
        Dim Row As DataRow = Assert.Single(All.Rows)
        ' CONT brings the Sales submenu with Id_NivMen01 0, and JPL's refused Invoice adds no row.
        Assert.Equal({0, Sales, Sales}, {CInt(Row("Id_NivMen01")), CInt(Row("ID_NIVMEN00")), CInt(Row("ID_SUBMENU"))})
        Row = Assert.Single(Rights.GetAllUserPermitions("JPL", Nothing, "ADM").Rows)
        ' ADM brings Invoice as an option: Id_NivMen01 is Invoice, and both ID_NIVMEN00 and
        ' ID_SUBMENU are Sales.
        Assert.Equal({Invoice, Sales, Sales}, {CInt(Row("Id_NivMen01")), CInt(Row("ID_NIVMEN00")), CInt(Row("ID_SUBMENU"))})

        ' After ActivateMenuForUser, JPL holds rows for both items there are, and both count as
        ' granted: GetAllUserPermitions returns two rows with no position or group.
        Assert.True(Rights.ActivateMenuForUser("JPL"))
        Assert.Equal({Sales, Invoice}, Ids(Rights.GetMenuPermitionsByUser("JPL"), "ItemId"))
        Assert.Equal(2, Rights.GetAllUserPermitions("JPL", Nothing, Nothing).Rows.Count)
    End Sub

    <Fact>
    Public Sub MenuForUserHoldsOnlyTheGrantedItems()
        Dim Sales As Integer = Menu.CreateMenuItem(0, "Ventas", "", "VEN")
        Dim Invoice As Integer = Menu.CreateMenuOption(Sales, "Facturas", "", "FORMS", 1, Nothing, Nothing, "VEN")
        Dim Credit As Integer = Menu.CreateMenuOption(Sales, "Notas", "", "FORMS", 2, Nothing, Nothing, "VEN")
        Dim Reports As Integer = Menu.CreateMenuItem(Sales, "Reportes", "", "VEN")
        Dim Summary As Integer = Menu.CreateMenuOption(Reports, "Resumen", "", "REPORTS", 3, Nothing, Nothing, "VEN")
        Dim Tools As Integer = Menu.CreateMenuOption(0, "Cargar", "", "FORMS", 4, Nothing, Nothing, "HER")
        Dim Rights As New CLS_MenuPermitions With {.ConnectionString = ConnectionString}
        Rights.SaveMenuPermition("JPL", Invoice, True)
        Rights.SaveMenuPermition("JPL", Credit, False)
        Rights.SavePositionMenuPermition("CONT", Sales, True)
        Rights.SaveGroupMenuPermition("ADM", Reports, True)
        Rights.SaveGroupMenuPermition("ADM", Summary, True)
        Rights.SaveMenuPermition("XYZ", Tools, True)

        ' Sales comes from the position, Invoice from the user, and Reports and Summary from the
        ' group. Credit, refused to JPL, and Tools, granted only to XYZ, stay out.
        Assert.Equal({Sales, Invoice, Reports, Summary}, Ids(Menu.GetMenuForUser("JPL", "CONT", "ADM"), "ID_NIVMEN06"))
        ' An option granted does not bring its submenu; a submenu granted does not bring its options.
        Assert.Equal({Invoice}, Ids(Menu.GetMenuForUser(New CLS_USUARIO With {.Iniciales = "JPL", .PositionCode = "VEN", .GroupCode = "VEN"}), "ID_NIVMEN06"))
        ' This overload reads initials, position and group from the user object.
        Assert.Equal({Sales}, Ids(Menu.GetMenuForUser(New CLS_USUARIO With {.Iniciales = "ABC", .PositionCode = "CONT"}), "ID_NIVMEN06"))
        Dim Group As DataTable = Menu.GetMenuForUser("ABC", Nothing, "ADM")
        ' The group grants Reports and Summary, which come in that order with their names.
        Assert.Equal({Reports, Summary}, Ids(Group, "ID_NIVMEN06"))
        Assert.Equal("Resumen", Group.Rows(1)("OptionName"))
        ' With no permission the result is an empty table, not Nothing.
        Assert.Equal(0, Menu.GetMenuForUser("NADIE", Nothing, Nothing).Rows.Count)
    End Sub

End Class
