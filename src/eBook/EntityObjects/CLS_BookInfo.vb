Namespace eBook.EntityObjects
    ''' <summary>
    ''' A book definition (table CONF_BLOQ).
    ''' </summary>
    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property ModuleName As String
        Public Property MandatoryProcess As String
        Public Property MandatoryParameters As String
        Public Property TemplateId As Integer
        ''' <summary>
        ''' When HeaderTableName or DetailTableName is empty, CLS_MAESTRA.GetBookIdbyTableName
        ''' matches the book by the default name instead. For Id 7, the defaults are tbBASE_7_E for
        ''' the header and tbBASE_7_D for the detail.
        ''' </summary>
        Public Property HeaderTableName As String
        Public Property DetailTableName As String
        Public Property IsExcelBook As Boolean
        Public Property IsInternalBook As Boolean
        Public Property IsWorkSpace As Boolean
        Public Property IsVirtualBook As Boolean
        Public Property isMonthlyBook As Boolean
        Public Property IsForModule As Boolean
    End Class
End Namespace
