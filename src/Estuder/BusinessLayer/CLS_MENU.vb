Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.Classes

Namespace Estuder.BusinessLayer

    ''' <summary>
    ''' Clase de negocios para la administración y consulta del menú del sistema.
    ''' </summary>
    Public Class CLS_MENU

        Private ho_NivMen00 As CLS_NIVMEN00

        ''' <summary>
        ''' Crea una nueva instancia de la clase
        ''' </summary>
        Public Sub New()
            Me.ho_NivMen00 = New CLS_NIVMEN00
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ho_NivMen00 = New CLS_NIVMEN00(ConnectionString)
        End Sub

        Public Property ConnectionString As String
            Get
                Return Me.ho_NivMen00.ConnectionString
            End Get

            Set(value As String)
                ' The constructors always set ho_NivMen00, so the value reaches the data object,
                ' and the getter reads it back from there.
                If Not Me.ho_NivMen00 Is Nothing Then
                    Me.ho_NivMen00.ConnectionString = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Obtiene un objeto del menú a partir del identificador
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_MenuInfo
            Return ho_NivMen00.GetEntityObject(Id)
        End Function

        ''' <summary>
        ''' Obtiene un objeto de menú a partir de los datos de búsqueda en el objeto de parámetro
        ''' </summary>
        Public Function GetEntityObject(ByVal MenuInfo As CLS_MenuInfo) As Integer
            Return Me.ho_NivMen00.GetEntityObject(MenuInfo)
        End Function

        ''' <summary>
        ''' Obtiene la tabla de datos de Menú simple
        ''' </summary>
        Public Function GetMenu() As DataTable
            Return Me.ho_NivMen00.GetSimpleMenuTable()
        End Function

        Public Function Delete(ByVal Id As Integer) As Boolean
            Me.ho_NivMen00.Delete(Id)
            ' Always returns True. A failure reaches the caller only as an exception from the data
            ' layer.
            Return True
        End Function

        Public Function CreateMenuItem(ByVal MenuConfig As CLS_MenuInfo, ByVal OptionConfig As CLS_MenuOptionInfo) As Integer
            Return ho_NivMen00.CreateMenuItem(MenuConfig, OptionConfig)
        End Function

        ''' <summary>
        ''' Crea un elemento del menú de acuerdo a los parámetros suministrados
        ''' </summary>
        ''' <param name="ParentId">Identificador del menú Padre.</param>
        ''' <param name="Caption">Texto del item de menú.</param>
        ''' <param name="Description">Descripción del item del menú.</param>
        Public Function CreateMenuItem(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal ProgramCode As String) As Integer
            Try
                Dim MenuInfo As New CLS_MenuInfo
                ' Items made here start inactive and carry no option record. CreateMenuOption
                ' makes active items.
                MenuInfo.IsActive = False
                MenuInfo.ParentId = ParentId
                MenuInfo.OptionName = Caption
                MenuInfo.Description = Description
                MenuInfo.SystemId = 1
                MenuInfo.ProgramCode = ProgramCode

                Return CreateMenuItem(MenuInfo, Nothing)
            Catch ex As Exception
                Dim msg As String = String.Format("Error creando un menú para el sistema. Detalles: {0}", ex.Message)
                Console.WriteLine(msg)
                ' The new exception carries only the message text. The original exception type and
                ' stack are not kept.
                Throw New Exception(msg)
            End Try
        End Function

        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String, ByVal OptionId As Integer, ByVal Icon As Byte(), ByVal UrlDocumentation As String, ByVal ProgramCode As String) As Integer
            ' Returns 0 instead of throwing when the type is empty or unknown. Callers must treat
            ' 0 as "nothing created".
            If String.IsNullOrEmpty(OptionType) Then
                Return 0
            End If

            Dim typeInfo As New CLS_OptionTypeInfo
            typeInfo.OptionType = OptionType
            Dim optionTypeBl As New CLS_OptionType
            Dim lTypes As List(Of CLS_OptionTypeInfo) = optionTypeBl.FindBy(typeInfo)
            If lTypes Is Nothing Then
                Return 0
            End If

            If lTypes.Count <= 0 Then
                Return 0
            End If

            Dim Info As New CLS_MenuInfo
            Info.IsActive = True
            Info.ParentId = ParentId
            Info.OptionName = Caption
            Info.Description = Description
            Info.SystemId = 1
            Info.ProgramCode = ProgramCode

            Dim optionInfo As New CLS_MenuOptionInfo
            optionInfo.FileFullPath = String.Empty

            ' Only the switch trims and upper-cases the type. FindBy above received it as given.
            ' For example, " forms " with OptionId 25 gives "ID=25", while any other type with 25
            ' gives "id_nivmen01=25".
            Select Case OptionType.Trim().ToUpper()
                Case "FORMS", "VIEWS", "VIEW"
                    optionInfo.Parameters = String.Format("ID={0}", OptionId)
                Case Else
                    optionInfo.Parameters = String.Format("id_nivmen01={0}", OptionId)
            End Select

            ' When several option types match, the first one returned is used.
            optionInfo.ItemType = lTypes(0).Id
            ' The target id is kept as text in LongDescription as well as in Parameters.
            optionInfo.LongDescription = CStr(OptionId)
            optionInfo.ShortDescription = Caption
            optionInfo.ProgramCode = ProgramCode
            optionInfo.Icon = Icon
            optionInfo.UrlDocumentation = UrlDocumentation

            Return CreateMenuItem(Info, optionInfo)
        End Function

        ''' <summary>
        ''' Crea un elemento del menú del tipo Opción de acuerdo a los parámetros suministrados
        ''' </summary>
        ''' <param name="ParentId">Identificador del menú Padre.</param>
        ''' <param name="Caption">Texto del item de menú.</param>
        ''' <param name="Description">Descripción del item del menú.</param>
        ''' <param name="OptionType">Nombre del tipo de opción. Ejemplo: FORMS.</param>
        ''' <param name="AssemblyPath">Ruta del archivo que contiene el componente a cargar. Ejemplo: C:\Archivos\Sistemas\file.xml</param>
        ''' <param name="Parameters">Cadena de parámetros con el formato: ID=0;AÑO=2018;ETAPA=11. Este será usado para configurar el objeto cargado.</param>
        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String, ByVal AssemblyPath As String, ByVal Parameters As String, ByVal Icon As Byte(), ByVal UrlDocumentacion As String, ByVal ProgramCode As String) As Integer
            Try
                ' When OptionType is empty or matches no type, execution leaves the Try without a
                ' Return, so the function returns 0.
                If Not String.IsNullOrEmpty(OptionType) Then
                    Dim typeInfo As New CLS_OptionTypeInfo
                    typeInfo.OptionType = OptionType
                    Dim optionTypeBl As New CLS_OptionType
                    Dim lTypes As List(Of CLS_OptionTypeInfo) = optionTypeBl.FindBy(typeInfo)
                    If Not lTypes Is Nothing Then
                        If lTypes.Count > 0 Then
                            Dim Info As New CLS_MenuInfo
                            Info.IsActive = True
                            Info.ParentId = ParentId
                            Info.OptionName = Caption
                            Info.Description = Description
                            Info.SystemId = 1
                            Info.ProgramCode = ProgramCode

                            Dim optionInfo As New CLS_MenuOptionInfo
                            optionInfo.FileFullPath = AssemblyPath
                            optionInfo.Parameters = Parameters
                            optionInfo.ItemType = lTypes(0).Id
                            optionInfo.ProgramCode = ProgramCode
                            optionInfo.Icon = Icon
                            optionInfo.UrlDocumentation = UrlDocumentacion

                            Return CreateMenuItem(Info, optionInfo)
                        End If
                    End If
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error creando una opción de menú para el sistema. Detalles: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Save(ByVal MenuInfo As CLS_MenuInfo, ByVal OptionInfo As CLS_MenuOptionInfo) As Integer
            ' An Id of 0 means a new item, and the data layer then creates the menu row and its
            ' option together.
            If MenuInfo.Id = 0 Then
                Return ho_NivMen00.CreateMenuItem(MenuInfo, OptionInfo)
            End If

            ho_NivMen00.Update(MenuInfo)
            If Not OptionInfo Is Nothing Then
                ' Here an option with Id 0 is neither created nor updated. Use SaveItem to add an
                ' option to an existing item.
                If OptionInfo.Id > 0 Then
                    Dim OptionBL As New DataLayer.CLS_FILE01
                    OptionBL.Update(OptionInfo)
                End If
            End If

            Return MenuInfo.Id
        End Function

        Public Function SaveItem(ByVal MenuInfo As CLS_MenuInfo, ByVal OptionInfo As CLS_MenuOptionInfo) As Integer
            If MenuInfo.Id = 0 Then
                Return ho_NivMen00.CreateMenuItem(MenuInfo, OptionInfo)
            End If
            Dim OptionBL As New DataLayer.CLS_FILE01
            Me.ho_NivMen00.Update(MenuInfo)
            If Not OptionInfo Is Nothing Then
                ' The option is linked to this menu item before it is written, so a newly created
                ' option belongs to the right item.
                OptionInfo.MenuId = MenuInfo.Id
                If OptionInfo.Id > 0 Then
                    OptionBL.Update(OptionInfo)
                Else
                    OptionBL.CreateMenuOption(OptionInfo)
                End If
            End If
            Return MenuInfo.Id
        End Function

        ''' <summary>
        ''' Usuario must not be Nothing. Its initials, position and group select the permissions.
        ''' </summary>
        Public Function GetMenuForUser(ByVal Usuario As CLS_USUARIO) As DataTable
            Return Me.GetMenuForUser(Usuario.Iniciales, Usuario.PositionCode, Usuario.GroupCode)
        End Function

        Public Function GetMenuForUser(ByVal Initials As String, ByVal PositionCode As String, ByVal GroupCode As String) As DataTable
            Try
                Dim ho_Menu_Permisos As New CLS_MenuPermitions
                ' The permissions are read with this object's connection string, so they come from
                ' the same database as the menu they filter.
                ho_Menu_Permisos.ConnectionString = Me.ConnectionString

                Dim Privilegios As DataTable = ho_Menu_Permisos.GetAllUserPermitions(Initials, PositionCode, GroupCode)
                Dim Menu As DataTable = GetMenu()
                ' Clone copies only the schema, so ImportRow below has matching columns to fill.
                Dim SubMenu As DataTable = Menu.Clone()

                For Each rw As DataRow In Menu.Rows
                    ' ID_NIVMEN06 must be present and non-null in every menu row. CInt on DBNull
                    ' throws, and the message is wrapped below.
                    If ExisteEnPermisos(CInt(rw("ID_NIVMEN06")), Privilegios) Then
                        ' ImportRow copies each allowed row with its values into the clone, so the
                        ' result keeps the menu's columns and row order but holds only the items
                        ' the user may open.
                        SubMenu.ImportRow(rw)
                    End If
                Next

                Return SubMenu

            Catch ex As Exception
                Dim msg As String = String.Format("Error obteniendo el menú del sistema para el usuario. Detalles: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' An item is allowed when a permission row names it as an option (Id_NivMen01), or when a
        ''' row grants it as a whole menu (ID_NIVMEN00 with ID_NIVMEN01 = 0). If a Select fails, a
        ''' message box is shown and False is returned, so that item is left out of the user's menu.
        ''' </summary>
        Private Function ExisteEnPermisos(ByVal MenuId As Integer, ByVal Permissions As DataTable) As Boolean
            Dim Query As String
            Dim QueryRows() As DataRow
            Try
                '//Estructura: Id_NivMen01= MenuId
                Query = String.Format("Id_NivMen01={0}", MenuId)
                QueryRows = Permissions.Select(Query, String.Empty, DataViewRowState.CurrentRows)
                If Not QueryRows Is Nothing Then
                    If QueryRows.Length > 0 Then
                        '//El ID OPCIÓN DE MENÚ SE ENCUENTRA EN PERMISOS POR OPCIÓN
                        Return True
                    End If
                End If
                '//SUBMENU ITEM
                Query = String.Format("(ID_NIVMEN00={0} AND ID_NIVMEN01=0)", MenuId)
                QueryRows = Permissions.Select(Query, String.Empty, DataViewRowState.CurrentRows)
                If Not QueryRows Is Nothing AndAlso QueryRows.Length > 0 Then
                    '//EXISTE EN PERMISOS SOBRE OPCIONES DE MENÚ
                    Return True
                End If
                '//NO EXISTE EN PERMISOS POR OPCIÓN, VERIFICAR PARA SUBMENUS
                '//SUBSUBMENU ITEM
                Query = String.Format("(ID_NIVMEN00={0} AND ID_SUBMENU={0} AND ID_NIVMEN01=0)", MenuId)
                QueryRows = Permissions.Select(Query, String.Empty, DataViewRowState.CurrentRows)
                If Not QueryRows Is Nothing AndAlso QueryRows.Length > 0 Then
                    '//EXISTE EN PERMISOS SOBRE OPCIONES DE LA SUBOPCIÓN DE MENÚ
                    ExisteEnPermisos = True
                End If
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(String.Format("Error obteniendo información en la función ExisteEnPermisos. Detalles: {0}", ex.Message))
            End Try
        End Function

        Public Function GetTreeMenuTable() As DataTable
            Return Me.ho_NivMen00.GetTreeMenuTable()
        End Function

        Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Boolean
            Return Me.ho_NivMen00.DeleteSatelliteMenu(ProgramCode)
        End Function

        ''' <summary>
        ''' Encuentra los datos del menú que coincidan con la información suministrada en el objeto de búsqueda
        ''' </summary>
        Public Function FindBy(ByVal Menu As CLS_MenuInfo) As List(Of CLS_MenuInfo)
            Return Me.ho_NivMen00.FindBy(Menu)
        End Function

        Public Function GetParameterOptions() As System.Collections.Hashtable
            ' Keys are the stored parameter names and values are their display captions. Hashtable
            ' does not keep this order when enumerated.
            Return New System.Collections.Hashtable From {
                {"Nombre", "Nombre"},
                {"ArchivoRuta", "Ruta de Archivo"},
                {"ParametroNombre", "Parámetro de Nombre"}
            }
        End Function

        Public Function GetIdNIVMEN00(ByVal OptionTypeId As Object) As Integer
            ' OptionTypeId must convert to an integer. CInt turns Nothing into 0 and throws on
            ' non-numeric text.
            Return Me.ho_NivMen00.GetIdNIVMEN00(CInt(OptionTypeId))
        End Function

        Public Function FindProgramCodeItem(ByVal ItemId As Integer) As String
            Try
                Return Me.ho_NivMen00.FindProgramCodeItem(ItemId)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_MENU=>FindProgramCodeItem. Detalles: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Verifica si el valor de ProgramCode suministrado existe o no en la tabla NIVMEN00
        ''' </summary>
        ''' <returns>Retorna el identificador del item de menú si éste existe, o cero si no existe</returns>
        Public Function ExistProgramCode(ByVal ProgramCode As String) As Integer
            Try
                Return Me.ho_NivMen00.ExistProgramCode(ProgramCode)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_MENU=>ExistProgramCode. Detalles: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Elimina del NIVMEN00 y FILE01 los items que no se encuentran en la lista de identificadores
        ''' </summary>
        ''' <param name="ListMenu">Lista de identificadores válidos del menú</param>
        Public Sub RemoveMissingItem(ByVal ListMenu As List(Of Integer))
            Try
                Me.ho_NivMen00.RemoveMissingItem(ListMenu)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_MENU=>RemoveMissingItem. Detalles: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Elimina del NIVMEN00 y FILE01 los items que no se encuentran en la lista de identificadores
        ''' </summary>
        Public Sub RemoveMissingItem(ByVal ProgramCode As String, ByVal ListMenu As List(Of Integer))
            Try
                Me.ho_NivMen00.RemoveMissingItem(ProgramCode, ListMenu)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_MENU=>RemoveMissingItem. Detalles: {0}", ex.Message))
            End Try
        End Sub


    End Class

End Namespace
