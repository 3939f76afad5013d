Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Every member is read-only, so only implementers fix name, description, version and header
    ''' flag; callers cannot set them through this contract.
    ''' </summary>
    Public Interface IInternalBook

        ReadOnly Property BookName As String
        ReadOnly Property BookDescription As String
        ReadOnly Property Version As String
        ReadOnly Property FixedHeaderTable As Boolean

        ''' <summary>
        ''' GetTemplateFieldStruct
        ''' </summary>
        ''' <remarks>
        ''' Obtiene las varibles del libro del sistema importantes
        ''' </remarks>
        Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

    End Interface

End Namespace
