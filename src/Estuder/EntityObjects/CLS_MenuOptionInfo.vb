Namespace Estuder.EntityObjects
    ''' <summary>The option of a menu item (table FILE01): what the item opens and how.</summary>
    Public Class CLS_MenuOptionInfo
        Public Property Id As Integer
        Public Property MenuId As Integer
        Public Property FileFullPath As String
        Public Property Parameters As String
        Public Property ItemType As Integer
        Public Property LongDescription As String
        Public Property ShortDescription As String
        Public Property ProgramCode As String
        Public Property Icon As Byte()
        Public Property UrlDocumentation As String
    End Class
End Namespace
