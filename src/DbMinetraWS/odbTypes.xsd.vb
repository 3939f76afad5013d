' Plain data shapes for XML web-service messages, plus one completion-result type for an
' asynchronous call. XmlSerializer reads and writes each class through its public read/write
' properties: each property's name becomes the element name, and each property stores its value in
' a private field without checking or changing it. The three enums are used by CLS_LicenseInfo and
' CLS_RelGroupUserInfo, and CLS_SuperUserInfo nests an array of CLS_RelGroupUserInfo. Nothing here
' calls a service or holds shared state, so the objects can be built and filled in any order.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DbMinetraWS
    
    ''' <summary>
    ''' Carries one license record. XmlSerializer needs a public parameterless constructor, which
    ''' this class gets implicitly because it declares none, so adding a constructor with parameters
    ''' also needs an explicit empty one. The Serializable attribute lets formatter-based
    ''' serializers copy the private fields by their field names, separately from the XML path,
    ''' which uses property names. DebuggerStepThrough makes the debugger step over these accessors
    ''' instead of into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_LicenseInfo
        Inherits Object
        
        ''' <summary>
        ''' The value-type fields (Integer, Date, Boolean and the enums) have no companion Specified
        ''' flags, so XmlSerializer always writes them. A record where Id was never set goes out as
        ''' 0, not as a missing element.
        ''' </summary>
        Private idField As Integer
        
        ''' <summary>
        ''' A String field left as Nothing is omitted from the XML, and an absent element leaves the
        ''' field Nothing after reading. An empty string "" is written as an empty element and comes
        ''' back as "", so a reader can tell these two cases apart.
        ''' </summary>
        Private serialKeyField As String
        
        Private clientIdField As Integer
        
        ''' <summary>
        ''' Date fields start at Date.MinValue. An object whose CreationDate was never assigned
        ''' therefore sends 0001-01-01T00:00:00, and receivers see that value rather than an absent
        ''' date.
        ''' </summary>
        Private creationDateField As Date
        
        Private expirationDateField As Date
        
        Private maximumProjectsField As Integer
        
        Private maximumUsersField As Integer
        
        ''' <summary>
        ''' The default value is eStatus.None (0), and that is the only member the enum declares.
        ''' Any other number stored here fails when the object is serialized to XML.
        ''' </summary>
        Private statusField As eStatus
        
        Private verificationDateField As Date
        
        Private licenseTypeField As eType
        
        Private licenseKeyField As String
        
        Private initialField As Boolean
        
        Private securityCodeField As String
        
        Private emailField As String
        
        Private secretQuestionField As String
        
        Private secretAnswerField As String
        
        Private isLibraryField As Boolean
        
        Private libraryNameField As String
        
        Private commentField As String
        
        Private isMasterField As Boolean
        
        ''' <summary>
        ''' Consecutivo is serialized under that exact element name. Like every other property here,
        ''' its element name is matched by case-sensitive name, so a rename breaks the wire
        ''' contract.
        ''' </summary>
        Private consecutivoField As Integer
        
        '''<remarks/>
        Public Property Id() As Integer
            Get
                ' Every getter in these classes returns the stored field as it is, with no
                ' defaulting or computation. What was last set, or the type's default, is what
                ' callers and the serializer see.
                Return Me.idField
            End Get
            Set
                ' Setters store any value without range or format checks. For example,
                ' MaximumUsers = -1 or an ExpirationDate earlier than CreationDate is accepted and
                ' would be serialized unchanged.
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SerialKey() As String
            Get
                Return Me.serialKeyField
            End Get
            Set
                Me.serialKeyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ClientId() As Integer
            Get
                Return Me.clientIdField
            End Get
            Set
                Me.clientIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CreationDate() As Date
            Get
                Return Me.creationDateField
            End Get
            Set
                Me.creationDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExpirationDate() As Date
            Get
                Return Me.expirationDateField
            End Get
            Set
                Me.expirationDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MaximumProjects() As Integer
            Get
                Return Me.maximumProjectsField
            End Get
            Set
                Me.maximumProjectsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MaximumUsers() As Integer
            Get
                Return Me.maximumUsersField
            End Get
            Set
                Me.maximumUsersField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Status() As eStatus
            Get
                ' A value converted from an arbitrary integer, such as CType(3, eStatus), is
                ' returned here unchanged. The serializer rejects it because only None is a named
                ' member.
                Return Me.statusField
            End Get
            Set
                ' The setter accepts any eStatus value, including numbers that are not declared
                ' members. No check happens here, so an invalid status only surfaces later, when
                ' the object is serialized.
                Me.statusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property VerificationDate() As Date
            Get
                Return Me.verificationDateField
            End Get
            Set
                Me.verificationDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LicenseType() As eType
            Get
                ' LicenseType holds an eType, whose only declared member is None. The same rule as
                ' Status applies: only 0 serializes.
                Return Me.licenseTypeField
            End Get
            Set
                Me.licenseTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LicenseKey() As String
            Get
                Return Me.licenseKeyField
            End Get
            Set
                Me.licenseKeyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Initial() As Boolean
            Get
                Return Me.initialField
            End Get
            Set
                Me.initialField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SecurityCode() As String
            Get
                Return Me.securityCodeField
            End Get
            Set
                Me.securityCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SecretQuestion() As String
            Get
                Return Me.secretQuestionField
            End Get
            Set
                Me.secretQuestionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SecretAnswer() As String
            Get
                Return Me.secretAnswerField
            End Get
            Set
                Me.secretAnswerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IsLibrary() As Boolean
            Get
                Return Me.isLibraryField
            End Get
            Set
                Me.isLibraryField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LibraryName() As String
            Get
                Return Me.libraryNameField
            End Get
            Set
                Me.libraryNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IsMaster() As Boolean
            Get
                Return Me.isMasterField
            End Get
            Set
                Me.isMasterField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Consecutivo() As Integer
            Get
                Return Me.consecutivoField
            End Get
            Set
                Me.consecutivoField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_ProductoSatelliteInfo
        Inherits Object
        
        ''' <summary>
        ''' Describes one satellite product entry. It uses the same attributes and
        ''' implicit-constructor requirement as CLS_LicenseInfo, and every field defaults to 0,
        ''' Nothing or Date.MinValue until it is set.
        ''' </summary>
        Private idField As Integer
        
        Private nameField As String
        
        Private versionField As String
        
        Private descriptionField As String
        
        Private uRLField As String
        
        Private exeFileField As String
        
        Private iconField As String
        
        ''' <summary>
        ''' ExpirationDate and InstallationDate are independent fields. Nothing relates or orders
        ''' them, so any pair of dates is stored and sent as given.
        ''' </summary>
        Private expirationDateField As Date
        
        Private licenseField As String
        
        Private installationDateField As Date
        
        '''<remarks/>
        Public Property Id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property URL() As String
            Get
                ' The element name follows the property name URL exactly. Changing its casing, for
                ' example to Url, would make the XML reader ignore an incoming URL element, and
                ' the field would stay Nothing with no error.
                Return Me.uRLField
            End Get
            Set
                Me.uRLField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExeFile() As String
            Get
                Return Me.exeFileField
            End Get
            Set
                Me.exeFileField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Icon() As String
            Get
                Return Me.iconField
            End Get
            Set
                Me.iconField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExpirationDate() As Date
            Get
                Return Me.expirationDateField
            End Get
            Set
                Me.expirationDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property License() As String
            Get
                Return Me.licenseField
            End Get
            Set
                Me.licenseField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InstallationDate() As Date
            Get
                Return Me.installationDateField
            End Get
            Set
                Me.installationDateField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_ProjectInfo
        Inherits Object
        
        ''' <summary>
        ''' Holds a project record that carries three sets of server, user, password and database
        ''' strings (Ebook, Estuder and Password prefixes). They are flat properties rather than
        ''' CLS_SQLConnectionInfo instances, and nothing here converts between the two shapes.
        ''' </summary>
        Private idField As Integer
        
        Private creationDateField As Date
        
        Private projectNameField As String
        
        Private projectKeyField As String
        
        Private ebookServerField As String
        
        Private ebookUserField As String
        
        Private ebookPasswordField As String
        
        Private ebookDataBaseField As String
        
        Private estuderServerField As String
        
        Private estuderUserField As String
        
        Private estuderPasswordField As String
        
        Private estuderDataBaseField As String
        
        Private passwordServerField As String
        
        Private passwordUserField As String
        
        Private passwordPasswordField As String
        
        Private passwordDataBaseField As String
        
        ''' <summary>
        ''' LicenseObjectId and LicenseSerial are plain strings. This class keeps no object
        ''' reference to a CLS_LicenseInfo and does not check that they match one.
        ''' </summary>
        Private licenseObjectIdField As String
        
        Private licenseSerialField As String
        
        ''' <summary>
        ''' The underscore in Exe_Version is part of the serialized element name. The field name has
        ''' no effect on the XML, but formatter serialization uses it.
        ''' </summary>
        Private exe_VersionField As String
        
        ''' <summary>
        ''' Consecutivo here is an independent Integer. No code in this file links it to
        ''' CLS_LicenseInfo.Consecutivo.
        ''' </summary>
        Private consecutivoField As Integer
        
        '''<remarks/>
        Public Property Id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CreationDate() As Date
            Get
                Return Me.creationDateField
            End Get
            Set
                Me.creationDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ProjectName() As String
            Get
                Return Me.projectNameField
            End Get
            Set
                Me.projectNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ProjectKey() As String
            Get
                Return Me.projectKeyField
            End Get
            Set
                Me.projectKeyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EbookServer() As String
            Get
                Return Me.ebookServerField
            End Get
            Set
                Me.ebookServerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EbookUser() As String
            Get
                Return Me.ebookUserField
            End Get
            Set
                Me.ebookUserField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EbookPassword() As String
            Get
                Return Me.ebookPasswordField
            End Get
            Set
                Me.ebookPasswordField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EbookDataBase() As String
            Get
                Return Me.ebookDataBaseField
            End Get
            Set
                Me.ebookDataBaseField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EstuderServer() As String
            Get
                Return Me.estuderServerField
            End Get
            Set
                Me.estuderServerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EstuderUser() As String
            Get
                Return Me.estuderUserField
            End Get
            Set
                Me.estuderUserField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EstuderPassword() As String
            Get
                Return Me.estuderPasswordField
            End Get
            Set
                Me.estuderPasswordField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EstuderDataBase() As String
            Get
                Return Me.estuderDataBaseField
            End Get
            Set
                Me.estuderDataBaseField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PasswordServer() As String
            Get
                Return Me.passwordServerField
            End Get
            Set
                Me.passwordServerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PasswordUser() As String
            Get
                Return Me.passwordUserField
            End Get
            Set
                Me.passwordUserField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PasswordPassword() As String
            Get
                Return Me.passwordPasswordField
            End Get
            Set
                Me.passwordPasswordField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PasswordDataBase() As String
            Get
                Return Me.passwordDataBaseField
            End Get
            Set
                Me.passwordDataBaseField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LicenseObjectId() As String
            Get
                Return Me.licenseObjectIdField
            End Get
            Set
                Me.licenseObjectIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LicenseSerial() As String
            Get
                Return Me.licenseSerialField
            End Get
            Set
                Me.licenseSerialField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Exe_Version() As String
            Get
                Return Me.exe_VersionField
            End Get
            Set
                Me.exe_VersionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Consecutivo() As Integer
            Get
                Return Me.consecutivoField
            End Get
            Set
                Me.consecutivoField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_RelGroupUserInfo
        Inherits Object
        
        ''' <summary>
        ''' Links one user to one group. Id is Long (xs:long on the wire), while GroupId, UserId and
        ''' CreateUser are Integer (xs:int), so a numeric value above 2147483647 fits Id but would
        ''' fail to deserialize into the other three.
        ''' </summary>
        Private idField As Long
        
        Private groupIdField As Integer
        
        Private userIdField As Integer
        
        ''' <summary>
        ''' Estado defaults to Estados.Ninguno (0). As with the other enums, only that declared
        ''' member serializes.
        ''' </summary>
        Private estadoField As Estados
        
        Private createDateField As Date
        
        Private createUserField As Integer
        
        '''<remarks/>
        Public Property Id() As Long
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property GroupId() As Integer
            Get
                Return Me.groupIdField
            End Get
            Set
                Me.groupIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UserId() As Integer
            Get
                Return Me.userIdField
            End Get
            Set
                Me.userIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Estado() As Estados
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CreateDate() As Date
            Get
                Return Me.createDateField
            End Get
            Set
                Me.createDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CreateUser() As Integer
            Get
                Return Me.createUserField
            End Get
            Set
                Me.createUserField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_SQLConnectionInfo
        Inherits Object
        
        ''' <summary>
        ''' Groups the four strings needed to describe a SQL connection. The class does not build or
        ''' validate a connection string, and any of the four left as Nothing is simply omitted from
        ''' the XML.
        ''' </summary>
        Private serverField As String
        
        Private userNameField As String
        
        Private passwordField As String
        
        Private databaseField As String
        
        '''<remarks/>
        Public Property Server() As String
            Get
                Return Me.serverField
            End Get
            Set
                Me.serverField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                Me.userNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Database() As String
            Get
                Return Me.databaseField
            End Get
            Set
                Me.databaseField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_SuperUserInfo
        Inherits Object
        
        ''' <summary>
        ''' Describes a user, with schedule fields and group memberships. Every field is
        ''' independent: no code here checks the day range, the hour range, the Days text or ChiefId
        ''' against anything.
        ''' </summary>
        Private idField As Integer
        
        Private initialsField As String
        
        Private nameField As String
        
        Private loginField As String
        
        Private passwordField As String
        
        Private positionIdField As Integer
        
        Private levelField As Integer
        
        ''' <summary>
        ''' InitialDay and FinalDay are Short (xs:short), so they accept -32768 to 32767. No check
        ''' ties them to any day numbering or requires InitialDay to be no greater than FinalDay.
        ''' </summary>
        Private initialDayField As Short
        
        Private finalDayField As Short
        
        ''' <summary>
        ''' InitialHour and FinalHour are full Date values, so the whole timestamp, including the
        ''' date part, is serialized. A time set as 08:30 on Date.MinValue's day goes out as
        ''' 0001-01-01T08:30:00.
        ''' </summary>
        Private initialHourField As Date
        
        Private finalHourField As Date
        
        Private daysField As String
        
        Private emailField As String
        
        Private codeField As String
        
        Private chiefIdField As Integer
        
        Private useMailField As Boolean
        
        ''' <summary>
        ''' XmlSerializer writes this array as a MemberOf element that wraps one
        ''' CLS_RelGroupUserInfo child per item. When the field is Nothing the element is omitted,
        ''' and reading a message without it leaves the field Nothing.
        ''' </summary>
        Private memberOfField() As CLS_RelGroupUserInfo
        
        Private telefonoField As String
        
        '''<remarks/>
        Public Property Id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Initials() As String
            Get
                Return Me.initialsField
            End Get
            Set
                Me.initialsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Login() As String
            Get
                Return Me.loginField
            End Get
            Set
                Me.loginField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PositionId() As Integer
            Get
                Return Me.positionIdField
            End Get
            Set
                Me.positionIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Level() As Integer
            Get
                Return Me.levelField
            End Get
            Set
                Me.levelField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InitialDay() As Short
            Get
                Return Me.initialDayField
            End Get
            Set
                Me.initialDayField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FinalDay() As Short
            Get
                Return Me.finalDayField
            End Get
            Set
                Me.finalDayField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InitialHour() As Date
            Get
                Return Me.initialHourField
            End Get
            Set
                Me.initialHourField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FinalHour() As Date
            Get
                Return Me.finalHourField
            End Get
            Set
                Me.finalHourField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Days() As String
            Get
                Return Me.daysField
            End Get
            Set
                Me.daysField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Code() As String
            Get
                Return Me.codeField
            End Get
            Set
                Me.codeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ChiefId() As Integer
            Get
                Return Me.chiefIdField
            End Get
            Set
                Me.chiefIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UseMail() As Boolean
            Get
                Return Me.useMailField
            End Get
            Set
                Me.useMailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MemberOf() As CLS_RelGroupUserInfo()
            Get
                ' The getter hands back the same array instance the field holds. Code that changes
                ' its elements, or the objects in it, changes this user's memberships directly.
                Return Me.memberOfField
            End Get
            Set
                Me.memberOfField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Telefono() As String
            Get
                Return Me.telefonoField
            End Get
            Set
                Me.telefonoField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class DeleteProductCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The field is hidden from debugger variable windows, so its contents are reached through
        ''' Result instead.
        ''' </summary>
        <System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>  _
        Private results() As Object
        
        ''' <summary>
        ''' Being Friend, this constructor can only be called from inside this assembly. The caller
        ''' supplies the raw results array, the error if any, the cancellation flag and the caller's
        ''' state token.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class stores exception, cancelled and userState. It exposes them as Error,
            ' Cancelled and UserState, and RaiseExceptionIfNecessary later reads them.
            MyBase.New(exception, cancelled, userState)
            ' The array is kept by reference and is only read later, at index 0, when Result is
            ' accessed.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' If Error is set, this throws a TargetInvocationException wrapping it; otherwise,
                ' if Cancelled is True, it throws InvalidOperationException. Result therefore
                ' yields a value only for a completed, uncancelled call.
                Me.RaiseExceptionIfNecessary
                ' Only the first element is used. A boxed Integer 7 returns 7, and Nothing
                ' converts to 0 under VB rules. A Nothing or empty array throws
                ' NullReferenceException or IndexOutOfRangeException instead.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The service writes these enums by member name. Only the unset value 0 is declared here: no
    ''' member is named by this library's code.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum eStatus
        ''' <summary>
        ''' Serializing a CLS_LicenseInfo whose Status holds any value other than 0 throws
        ''' InvalidOperationException. Reading an element text other than None fails as well.
        ''' </summary>
        None = 0
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum eType
        ''' <summary>
        ''' eType follows the same rule: only None (0) is a named member. Any other LicenseType
        ''' value fails XML serialization, and any other incoming name fails deserialization.
        ''' </summary>
        None = 0
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum Estados
        ''' <summary>
        ''' Estados declares only Ninguno (0), so CLS_RelGroupUserInfo.Estado can round-trip through
        ''' XML only while it holds that value.
        ''' </summary>
        Ninguno = 0
    End Enum
    
End Namespace
