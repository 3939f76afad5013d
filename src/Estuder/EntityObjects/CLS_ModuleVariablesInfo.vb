Namespace Estuder.EntityObjects
    ''' <summary>A variable of a module, kept per option type (table MODULEVARIABLES).</summary>
    Public Class CLS_ModuleVariablesInfo
        Public Property Id As Integer
        Public Property OptionType As String
        Public Property VariableName As String
        Public Property VariableValue As String
    End Class
End Namespace
