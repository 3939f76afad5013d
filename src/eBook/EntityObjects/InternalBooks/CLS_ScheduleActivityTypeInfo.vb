Namespace eBook.EntityObjects.InternalBooks
    ''' <summary>
    ''' Tipo de actividad de la agenda.
    ''' </summary>
    Public Class CLS_ScheduleActivityTypeInfo
        Public Property Id As Integer
        Public Property Name As String
    End Class
End Namespace
