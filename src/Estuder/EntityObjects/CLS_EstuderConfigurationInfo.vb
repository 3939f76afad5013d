Namespace Estuder.EntityObjects
    ''' <summary>The client configuration (table CONFIG99). "NONE" marks an image as unset.</summary>
    Public Class CLS_EstuderConfigurationInfo
        Public Property Id As Integer
        Public Property Image As Byte()
        ''' <summary>
        ''' Starts as "NONE", the mark for an unset image, even though Image itself starts as
        ''' Nothing.
        ''' </summary>
        Public Property ImageName As String = "NONE"
        Public Property LogoFileData As Byte()
        ''' <summary>
        ''' Same "NONE" default as ImageName, here for the logo file.
        ''' </summary>
        Public Property LogoFileName As String = "NONE"
        Public Property SmtpServer As String
        Public Property SmtpPort As Integer
        Public Property SmtpLogin As String
        Public Property SmtpPass As String
        Public Property SmtpSSL As Boolean
    End Class
End Namespace
