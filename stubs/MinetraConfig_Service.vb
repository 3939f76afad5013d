' Stand-in for the MINETRA configuration service (WCF server, the service that
' LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.ServiceClient calls): a BasicHttpBinding service on
' 127.0.0.1 at the address given (the caller's setting) that answers GetEmail with the mail settings it
' holds for the code asked, and Nothing for a code it does not hold.
Namespace MinetraConfigCore

    <System.ServiceModel.ServiceContract(Name:="IService", [Namespace]:="http://tempuri.org/")>
    Public Interface IService
        <System.ServiceModel.OperationContract()>
        Function GetEmail(ByVal code As String, ByVal license As String) As EntityObjects.CLS_Email_Info
    End Interface

    <System.ServiceModel.ServiceBehavior(InstanceContextMode:=System.ServiceModel.InstanceContextMode.Single)>
    Public Class CLS_ConfigService
        Implements IService, IDisposable

        ''' <summary>The mail settings the service holds, by code.</summary>
        Public ReadOnly Property Emails As New Dictionary(Of String, EntityObjects.CLS_Email_Info)

        Private ReadOnly Host As System.ServiceModel.ServiceHost

        ''' <summary>Opens the service at Address, which must be on 127.0.0.1.</summary>
        Public Sub New(ByVal Address As String)
            If New Uri(Address).Host <> "127.0.0.1" Then Throw New ArgumentException("La direccion debe estar en 127.0.0.1: " & Address)
            Host = New System.ServiceModel.ServiceHost(Me)
            Host.AddServiceEndpoint(GetType(IService), New System.ServiceModel.BasicHttpBinding, Address)
            Host.Open()
        End Sub

        Public Function GetEmail(ByVal code As String, ByVal license As String) As EntityObjects.CLS_Email_Info Implements IService.GetEmail
            Dim Email As EntityObjects.CLS_Email_Info = Nothing
            Emails.TryGetValue(code, Email)
            Return Email
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Host.Close()
        End Sub
    End Class

End Namespace

Namespace MinetraConfigCore.EntityObjects

    ''' <summary>The mail settings of one code, as the service sends them.</summary>
    <System.Runtime.Serialization.DataContract()>
    Public Class CLS_Email_Info
        <System.Runtime.Serialization.DataMember()> Public Property Id As Integer
        <System.Runtime.Serialization.DataMember()> Public Property Code As String
        <System.Runtime.Serialization.DataMember()> Public Property Name As String
        <System.Runtime.Serialization.DataMember()> Public Property Description As String
        <System.Runtime.Serialization.DataMember()> Public Property Email As String
        <System.Runtime.Serialization.DataMember()> Public Property Server As String
        <System.Runtime.Serialization.DataMember()> Public Property Port As Double
        <System.Runtime.Serialization.DataMember()> Public Property SSL As Boolean
        <System.Runtime.Serialization.DataMember()> Public Property Password As String
    End Class

End Namespace
