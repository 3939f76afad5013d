' Stand-in for LORVAVEX.PROCNASA.Classes.CLS_USUARIO of the outside assembly LORVAVEX.PROCNASA: the user
' signed in, with the initials, position and group that choose the menu permissions.
Namespace LORVAVEX.PROCNASA.Classes

    Public Class CLS_USUARIO
        Public Property Iniciales As String
        Public Property PositionCode As String
        Public Property GroupCode As String
    End Class

End Namespace
