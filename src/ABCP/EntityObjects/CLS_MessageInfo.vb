Namespace ABCP.EntityObjects
    ''' <summary>
    ''' A message (plain text or e-mail) or a flag (banderilla, a dated notice) from one user to another.
    ''' </summary>
    Public Class CLS_MessageInfo

        Public Enum eMessageType
            Text = 0
            Email = 1
            Flag = 2
        End Enum

        Public Property Id As Integer
        Public Property MessageType As eMessageType
        Public Property DestinationId As Integer
        Public Property SenderId As Integer
        Public Property SenderName As String
        Public Property Message As String
        Public Property HTMLField As String
        Public Property Asunto As String
        Public Property NeedReadConfirmation As Boolean
        Public Property IdConfirmationMessage As Integer
        Public Property InitialDate As Date
        Public Property FinalDate As Date
        Public Property ScheduleCode As String
        Public Property Ubicacion As String
        ''' <summary>Whether the destination user has read it; new messages start unread.</summary>
        Public Property Readed As Boolean

    End Class
End Namespace
