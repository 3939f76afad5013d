' Declares the XML shapes exchanged with a SOAP web service: a header carrying a user name and
' password, client, folio-movement and license records, and the enums they use. XmlSerializer maps
' each public read/write property to an element named after the property, in the namespace set on
' its type. No class validates or converts anything: each property reads or writes its private
' field, so whatever a caller sets or the service sends is stored as is. CLS_ClientInfo and
' CLS_LicenseInfo share eClientType, and the license record holds a ClientId integer.
Option Strict On
Option Explicit On


Namespace MinetraLicenseService
''' <summary>
''' IsNullable False means a Nothing header is written without an xsi:nil marker.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://tempuri.org/", IsNullable:=false)>  _
Public Class AuthSoapHd
    Inherits System.Web.Services.Protocols.SoapHeader
    
    ''' <summary>
    ''' Written as the UserName and Password child elements of the header; XmlSerializer omits a
    ''' string member that is Nothing.
    ''' </summary>
    Private userNameField As String
    
    Private passwordField As String
    
    ''' <summary>
    ''' XmlAnyAttribute gathers each attribute on the incoming header element that no member matches
    ''' and writes those attributes back when serializing, so unknown attributes survive a round
    ''' trip; Nothing means none.
    ''' </summary>
    Private anyAttrField() As System.Xml.XmlAttribute
    
    Public Property UserName() As String
        Get
            Return Me.userNameField
        End Get
        Set
            Me.userNameField = value
        End Set
    End Property
    
    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set
            Me.passwordField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set
            Me.anyAttrField = value
        End Set
    End Property
End Class

''' <summary>
''' With no XmlRoot, the element name comes from whatever member or parameter holds the record, and
''' only the type namespace is fixed here.
''' </summary>
<System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Class CLS_ClientInfo
    
    ''' <summary>
    ''' Unlike CLS_Email_Info, these setters raise no change notification, so views bound to this
    ''' record do not refresh when it is edited.
    ''' </summary>
    Private idField As Integer
    
    Private codeField As String
    
    Private nameField As String
    
    Private addressField As String
    
    Private emailField As String
    
    Private passwordField As String
    
    Private commentsField As String
    
    ''' <summary>
    ''' An unset Date holds Date.MinValue, which XmlSerializer writes like any other date.
    ''' </summary>
    Private creationDateField As Date
    
    ''' <summary>
    ''' A plain Integer: 0 is the default, so the record alone cannot tell an unset parent from a
    ''' real id 0.
    ''' </summary>
    Private parentIdField As Integer
    
    ''' <summary>
    ''' Holds eClientType.None (0) until it is set.
    ''' </summary>
    Private clientTypeField As eClientType
    
    ''' <summary>
    ''' Free text; no format is checked for the phone number, email or address.
    ''' </summary>
    Private phoneNumberField As String
    
    Public Property Id() As Integer
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    Public Property Code() As String
        Get
            Return Me.codeField
        End Get
        Set
            Me.codeField = value
        End Set
    End Property
    
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    Public Property Address() As String
        Get
            Return Me.addressField
        End Get
        Set
            Me.addressField = value
        End Set
    End Property
    
    Public Property Email() As String
        Get
            Return Me.emailField
        End Get
        Set
            Me.emailField = value
        End Set
    End Property
    
    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set
            Me.passwordField = value
        End Set
    End Property
    
    Public Property Comments() As String
        Get
            Return Me.commentsField
        End Get
        Set
            Me.commentsField = value
        End Set
    End Property
    
    Public Property CreationDate() As Date
        Get
            Return Me.creationDateField
        End Get
        Set
            Me.creationDateField = value
        End Set
    End Property
    
    Public Property ParentId() As Integer
        Get
            Return Me.parentIdField
        End Get
        Set
            Me.parentIdField = value
        End Set
    End Property
    
    Public Property ClientType() As eClientType
        Get
            Return Me.clientTypeField
        End Get
        Set
            Me.clientTypeField = value
        End Set
    End Property
    
    Public Property PhoneNumber() As String
        Get
            Return Me.phoneNumberField
        End Get
        Set
            Me.phoneNumberField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Class CLS_FoliosControlInfo
    
    Private idField As Integer
    
    ''' <summary>
    ''' These ids, together with the charge, credit and order fields, are Single: whole numbers are
    ''' exact only up to 16,777,216 (16,777,217 is stored as 16,777,216), and amounts such as 0.1
    ''' are binary approximations.
    ''' </summary>
    Private idLicenciaField As Single
    
    Private idProductoField As Single
    
    Private cargoField As Single
    
    Private creditoField As Single
    
    ''' <summary>
    ''' Reference, origin and user strings are stored as given; empty and Nothing both pass through.
    ''' </summary>
    Private referenciaField As String
    
    Private origenField As String
    
    Private usrMovimientoField As String
    
    Private orderIdField As Single
    
    Private descLicenciaField As String
    
    Private descProductoField As String
    
    ''' <summary>
    ''' The lowercase name becomes the XML element name, and element names are case-sensitive, so it
    ''' must stay id to match the service.
    ''' </summary>
    Public Property id() As Integer
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    Public Property IdLicencia() As Single
        Get
            Return Me.idLicenciaField
        End Get
        Set
            Me.idLicenciaField = value
        End Set
    End Property
    
    Public Property IdProducto() As Single
        Get
            Return Me.idProductoField
        End Get
        Set
            Me.idProductoField = value
        End Set
    End Property
    
    Public Property Cargo() As Single
        Get
            Return Me.cargoField
        End Get
        Set
            Me.cargoField = value
        End Set
    End Property
    
    Public Property Credito() As Single
        Get
            Return Me.creditoField
        End Get
        Set
            Me.creditoField = value
        End Set
    End Property
    
    Public Property Referencia() As String
        Get
            Return Me.referenciaField
        End Get
        Set
            Me.referenciaField = value
        End Set
    End Property
    
    Public Property Origen() As String
        Get
            Return Me.origenField
        End Get
        Set
            Me.origenField = value
        End Set
    End Property
    
    Public Property UsrMovimiento() As String
        Get
            Return Me.usrMovimientoField
        End Get
        Set
            Me.usrMovimientoField = value
        End Set
    End Property
    
    Public Property OrderId() As Single
        Get
            Return Me.orderIdField
        End Get
        Set
            Me.orderIdField = value
        End Set
    End Property
    
    Public Property DescLicencia() As String
        Get
            Return Me.descLicenciaField
        End Get
        Set
            Me.descLicenciaField = value
        End Set
    End Property
    
    Public Property DescProducto() As String
        Get
            Return Me.descProductoField
        End Get
        Set
            Me.descProductoField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Class CLS_LicenseInfo
    
    ''' <summary>
    ''' Id, ClientId and the key strings are independent fields: nothing here checks that they agree
    ''' or are unique.
    ''' </summary>
    Private idField As Integer
    
    Private serialKeyField As String
    
    Private clientIdField As Integer
    
    Private creationDateField As Date
    
    Private expirationDateField As Date
    
    Private maximumProjectsField As Integer
    
    Private maximumUsersField As Integer
    
    ''' <summary>
    ''' Holds eStatus.None (0) on a new record.
    ''' </summary>
    Private statusField As eStatus
    
    Private verificationDateField As Date
    
    ''' <summary>
    ''' Holds eType.None (0) until it is set.
    ''' </summary>
    Private licenseTypeField As eType
    
    Private licenseKeyField As String
    
    ''' <summary>
    ''' A new record starts with False here, so a record built locally reads as already used until
    ''' this is set.
    ''' </summary>
    Private hasNeverBeenUsedField As Boolean
    
    Private securityCodeField As String
    
    Private emailField As String
    
    ''' <summary>
    ''' The question and answer are kept as given; nothing here compares an answer against them.
    ''' </summary>
    Private secretQuestionField As String
    
    Private secretAnswerField As String
    
    ''' <summary>
    ''' The flag and LibraryName are independent, so a name may be present while IsLibrary is False.
    ''' </summary>
    Private isLibraryField As Boolean
    
    Private libraryNameField As String
    
    Private commentField As String
    
    Private isMasterField As Boolean
    
    Private clientTypeField As eClientType
    
    Public Property Id() As Integer
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    Public Property SerialKey() As String
        Get
            Return Me.serialKeyField
        End Get
        Set
            Me.serialKeyField = value
        End Set
    End Property
    
    Public Property ClientId() As Integer
        Get
            Return Me.clientIdField
        End Get
        Set
            Me.clientIdField = value
        End Set
    End Property
    
    Public Property CreationDate() As Date
        Get
            Return Me.creationDateField
        End Get
        Set
            Me.creationDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nothing here compares ExpirationDate with the current time or with CreationDate, so an
    ''' expiry earlier than creation is stored as is.
    ''' </summary>
    Public Property ExpirationDate() As Date
        Get
            Return Me.expirationDateField
        End Get
        Set
            Me.expirationDateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Neither limit is range-checked; zero or negative values are kept as given.
    ''' </summary>
    Public Property MaximumProjects() As Integer
        Get
            Return Me.maximumProjectsField
        End Get
        Set
            Me.maximumProjectsField = value
        End Set
    End Property
    
    Public Property MaximumUsers() As Integer
        Get
            Return Me.maximumUsersField
        End Get
        Set
            Me.maximumUsersField = value
        End Set
    End Property
    
    Public Property Status() As eStatus
        Get
            Return Me.statusField
        End Get
        Set
            Me.statusField = value
        End Set
    End Property
    
    Public Property VerificationDate() As Date
        Get
            Return Me.verificationDateField
        End Get
        Set
            Me.verificationDateField = value
        End Set
    End Property
    
    Public Property LicenseType() As eType
        Get
            Return Me.licenseTypeField
        End Get
        Set
            Me.licenseTypeField = value
        End Set
    End Property
    
    Public Property LicenseKey() As String
        Get
            Return Me.licenseKeyField
        End Get
        Set
            Me.licenseKeyField = value
        End Set
    End Property
    
    Public Property HasNeverBeenUsed() As Boolean
        Get
            Return Me.hasNeverBeenUsedField
        End Get
        Set
            Me.hasNeverBeenUsedField = value
        End Set
    End Property
    
    Public Property SecurityCode() As String
        Get
            Return Me.securityCodeField
        End Get
        Set
            Me.securityCodeField = value
        End Set
    End Property
    
    Public Property Email() As String
        Get
            Return Me.emailField
        End Get
        Set
            Me.emailField = value
        End Set
    End Property
    
    Public Property SecretQuestion() As String
        Get
            Return Me.secretQuestionField
        End Get
        Set
            Me.secretQuestionField = value
        End Set
    End Property
    
    Public Property SecretAnswer() As String
        Get
            Return Me.secretAnswerField
        End Get
        Set
            Me.secretAnswerField = value
        End Set
    End Property
    
    Public Property IsLibrary() As Boolean
        Get
            Return Me.isLibraryField
        End Get
        Set
            Me.isLibraryField = value
        End Set
    End Property
    
    Public Property LibraryName() As String
        Get
            Return Me.libraryNameField
        End Get
        Set
            Me.libraryNameField = value
        End Set
    End Property
    
    Public Property Comment() As String
        Get
            Return Me.commentField
        End Get
        Set
            Me.commentField = value
        End Set
    End Property
    
    Public Property IsMaster() As Boolean
        Get
            Return Me.isMasterField
        End Get
        Set
            Me.isMasterField = value
        End Set
    End Property
    
    Public Property ClientType() As eClientType
        Get
            Return Me.clientTypeField
        End Get
        Set
            Me.clientTypeField = value
        End Set
    End Property
End Class

''' <summary>
''' The service writes these enums by member name. Only the unset value 0 is declared here: no
''' member is named by this library's code.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Enum eClientType
    ''' <summary>
    ''' The default for ClientType in both CLS_ClientInfo and CLS_LicenseInfo.
    ''' </summary>
    None = 0
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Enum eStatus
    ''' <summary>
    ''' The value CLS_LicenseInfo.Status holds on a new record.
    ''' </summary>
    None = 0
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Enum eType
    ''' <summary>
    ''' The value CLS_LicenseInfo.LicenseType holds on a new record.
    ''' </summary>
    None = 0
End Enum

End Namespace
