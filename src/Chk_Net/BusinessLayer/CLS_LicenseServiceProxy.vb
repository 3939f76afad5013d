Namespace Chk_Net.BusinessLayer
    ''' <summary>
    ''' Client of the licence web service (SOAP 1.1 over WCF's BasicHttpBinding, as SoapHttpClientProtocol
    ''' would send it; under Mono SoapHttpClientProtocol replaces the process's .config reader). Its address
    ''' is the setting MinetraLicenseService in the appSettings of the caller's .config. Every call carries
    ''' the AuthSoapHd header; a refusal of the service reaches the caller as a FaultException.
    ''' </summary>
    Public Class CLS_LicenseServiceProxy

        ''' <summary>The credentials sent with each call; the caller fills UserName and Password.</summary>
        Public AuthSoapHdValue As New MinetraLicenseService.AuthSoapHd

        Private ReadOnly Address As New System.ServiceModel.EndpointAddress(System.Configuration.ConfigurationManager.AppSettings("MinetraLicenseService"))

        Public Function LicenseServiceActive() As Boolean
            Return Send(Function(Service) Service.LicenseServiceActive())
        End Function

        Public Function UpdateProjectVersion(ByVal ProjectCode As Integer, ByVal Version As String) As Boolean
            Return Send(Function(Service) Service.UpdateProjectVersion(ProjectCode, Version))
        End Function

        Private Function Send(ByVal Operation As Func(Of ILicenseServiceSoap, Boolean)) As Boolean
            Dim Factory As New System.ServiceModel.ChannelFactory(Of ILicenseServiceSoap)(New System.ServiceModel.BasicHttpBinding, Address)
            Try
                Dim Service As ILicenseServiceSoap = Factory.CreateChannel()
                Using Scope As New System.ServiceModel.OperationContextScope(CType(Service, System.ServiceModel.IContextChannel))
                    System.ServiceModel.OperationContext.Current.OutgoingMessageHeaders.Add(New AuthSoapHdHeader(AuthSoapHdValue))
                    Return Operation(Service)
                End Using
            Finally
                Factory.Abort()
            End Try
        End Function

        <System.ServiceModel.ServiceContract(Name:="LicenseServiceSoap", [Namespace]:="http://tempuri.org/"), System.ServiceModel.XmlSerializerFormat()>
        Public Interface ILicenseServiceSoap
            <System.ServiceModel.OperationContract(Action:="http://tempuri.org/LicenseServiceActive")>
            Function LicenseServiceActive() As Boolean

            <System.ServiceModel.OperationContract(Action:="http://tempuri.org/UpdateProjectVersion")>
            Function UpdateProjectVersion(ByVal ProjectCode As Integer, ByVal Version As String) As Boolean
        End Interface

        ''' <summary>The AuthSoapHd header element, its content written by XmlSerializer.</summary>
        Private Class AuthSoapHdHeader
            Inherits System.ServiceModel.Channels.MessageHeader

            Private ReadOnly Value As MinetraLicenseService.AuthSoapHd

            Public Sub New(ByVal Value As MinetraLicenseService.AuthSoapHd)
                Me.Value = Value
            End Sub

            Public Overrides ReadOnly Property Name As String = "AuthSoapHd"
            Public Overrides ReadOnly Property [Namespace] As String = "http://tempuri.org/"

            Protected Overrides Sub OnWriteHeaderContents(ByVal Writer As System.Xml.XmlDictionaryWriter, ByVal Version As System.ServiceModel.Channels.MessageVersion)
                Dim Document As New System.Xml.XmlDocument
                Using DocumentWriter As System.Xml.XmlWriter = Document.CreateNavigator().AppendChild()
                    Dim Serializer As New System.Xml.Serialization.XmlSerializer(GetType(MinetraLicenseService.AuthSoapHd))
                    Serializer.Serialize(DocumentWriter, Value)
                End Using
                For Each Child As System.Xml.XmlNode In Document.DocumentElement.ChildNodes
                    Child.WriteTo(Writer)
                Next
            End Sub
        End Class

    End Class
End Namespace
