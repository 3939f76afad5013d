' Holds one e-mail settings record (server, port, SSL flag, address, credentials, id, code, name,
' description) that moves between this program and a WCF service. DataContractSerializer reads and
' writes it through the DataMember properties, so deserializing runs the same setters callers use.
' Each setter stores the new value before raising PropertyChanged with the property's name, so
' handlers read the new value. Members the service sends that this class does not declare are kept
' in ExtensionData and written back on the next send.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace MinetraConfig
''' <summary>
''' DataContractSerializer matches the service's XML by this contract name and namespace, not by the
''' VB class name, so renaming the class is harmless but changing these values breaks the match.
''' </summary>
<Serializable(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 DataContractAttribute(Name:="CLS_Email_Info", [Namespace]:="http://schemas.datacontract.org/2004/07/MinetraConfigCore.EntityObjects")>  _
Public Class CLS_Email_Info
    Inherits Object
    Implements IExtensibleDataObject, INotifyPropertyChanged
    
    ''' <summary>
    ''' Left out of Serializable-formatter output; it only carries unknown data-contract members
    ''' from one read to a later write.
    ''' </summary>
    <NonSerialized(),  _
     System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)>  _
    Private extensionDataField As ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets a formatter read succeed when a stream lacks this field, which is then
    ''' left at its default, here Nothing.
    ''' </summary>
    <OptionalFieldAttribute()>  _
    Private CodeField As String
    
    <OptionalFieldAttribute()>  _
    Private DescriptionField As String
    
    <OptionalFieldAttribute()>  _
    Private EmailField As String
    
    <OptionalFieldAttribute()>  _
    Private IdField As Integer
    
    <OptionalFieldAttribute()>  _
    Private NameField As String
    
    <OptionalFieldAttribute()>  _
    Private PasswordField As String
    
    <OptionalFieldAttribute()>  _
    Private PortField As Double
    
    <OptionalFieldAttribute()>  _
    Private SSLField As Boolean
    
    <OptionalFieldAttribute()>  _
    Private ServerField As String
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Code() As String
        Get
            Return Me.CodeField
        End Get
        Set
            ' Strings are compared by reference, not by content: a different String instance with
            ' the same text is still stored and raises Code, while the very same instance, or
            ' Nothing over Nothing, raises nothing.
            If (ReferenceEquals(Me.CodeField, value) <> true) Then
                Me.CodeField = value
                ' Listeners use this literal to tell which property changed, so it must match the
                ' property name exactly; renaming the property without it leaves bindings stale.
                Me.RaisePropertyChanged("Code")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Description() As String
        Get
            Return Me.DescriptionField
        End Get
        Set
            If (ReferenceEquals(Me.DescriptionField, value) <> true) Then
                Me.DescriptionField = value
                Me.RaisePropertyChanged("Description")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Email() As String
        Get
            Return Me.EmailField
        End Get
        Set
            If (ReferenceEquals(Me.EmailField, value) <> true) Then
                Me.EmailField = value
                Me.RaisePropertyChanged("Email")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Id() As Integer
        Get
            Return Me.IdField
        End Get
        Set
            ' Value types are compared by content with Equals, so setting Id to 5 when it is
            ' already 5 is ignored.
            If (Me.IdField.Equals(value) <> true) Then
                Me.IdField = value
                Me.RaisePropertyChanged("Id")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me.NameField
        End Get
        Set
            If (ReferenceEquals(Me.NameField, value) <> true) Then
                Me.NameField = value
                Me.RaisePropertyChanged("Name")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Password() As String
        Get
            Return Me.PasswordField
        End Get
        Set
            If (ReferenceEquals(Me.PasswordField, value) <> true) Then
                Me.PasswordField = value
                Me.RaisePropertyChanged("Password")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Port() As Double
        Get
            Return Me.PortField
        End Get
        Set
            ' Double.Equals treats NaN as equal to NaN, so a repeated NaN raises once; 25 to 587
            ' raises Port, and 587 again does not.
            If (Me.PortField.Equals(value) <> true) Then
                Me.PortField = value
                Me.RaisePropertyChanged("Port")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property SSL() As Boolean
        Get
            Return Me.SSLField
        End Get
        Set
            If (Me.SSLField.Equals(value) <> true) Then
                Me.SSLField = value
                Me.RaisePropertyChanged("SSL")
            End If
        End Set
    End Property
    
    <DataMemberAttribute()>  _
    Public Property Server() As String
        Get
            Return Me.ServerField
        End Get
        Set
            If (ReferenceEquals(Me.ServerField, value) <> true) Then
                Me.ServerField = value
                Me.RaisePropertyChanged("Server")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so the setters also work on fresh or
    ''' deserialized objects; being Protected, it lets a subclass announce changes it makes directly
    ''' to the backing fields.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
