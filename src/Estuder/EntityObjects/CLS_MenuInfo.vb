Namespace Estuder.EntityObjects
    ''' <summary>An item of the system menu (table NIVMEN00): a submenu, or an option when it has a FILE01 record.</summary>
    Public Class CLS_MenuInfo
        Public Property Id As Integer
        Public Property IsActive As Boolean
        Public Property ParentId As Integer
        Public Property OptionName As String
        Public Property Description As String
        Public Property SystemId As Integer
        Public Property ProgramCode As String
    End Class
End Namespace
