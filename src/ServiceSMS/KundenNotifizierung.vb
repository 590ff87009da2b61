Option Explicit On
Imports Newtonsoft.Json.Linq
Imports IntraSell_DLL

Namespace ServiceSMS
''' <summary>
''' This is the WCF data contract for a customer SMS and e-mail notification. Name and Namespace
''' must match the service side, or fields will not deserialize.
''' </summary>
<Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
 Global.System.Runtime.Serialization.DataContractAttribute(Name:="KundenNotifizierung", [Namespace]:="http://schemas.datacontract.org/2004/07/IntraSell_Net_WebExt"), _
 Global.System.SerializableAttribute()> _
Public Class KundenNotifizierung
    Inherits Global.System.Object
    Implements Global.System.Runtime.Serialization.IExtensibleDataObject, Global.System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' With IExtensibleDataObject, members this type does not know are kept here and written back,
    ''' so newer service fields survive a round trip. The field is left out of binary serialization.
    ''' </summary>
    <Global.System.NonSerializedAttribute()> _
    Private extensionDataField As Global.System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' OptionalField lets binary deserialization accept payloads that lack this field. It then
    ''' keeps its default, Nothing or False.
    ''' </summary>
    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private DebugTextField As String

    ''' <summary>
    ''' Binary serialization under SerializableAttribute writes these private fields directly by
    ''' field name and skips the setters. Renaming a field therefore breaks older binary payloads,
    ''' even where the DataMember property name stays the same.
    ''' </summary>
    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private EmailAdresseAbsenderField As String

    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private EmailAdresseEmpfaengerField As String

    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private EmailBetreffField As String

    ''' <summary>
    ''' The SMS number fields are plain strings with no format check here. Any value, including
    ''' Nothing or an empty string, is stored as given.
    ''' </summary>
    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private MobileNummerAbsenderField As String

    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private MobileNummerEmpfaengerField As String

    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private NachrichtField As String

    ''' <summary>
    ''' The request flags (SendEmail, SendSMS) and the result flags (SendEmailOK, SendSMSOK) are
    ''' independent fields. Nothing in this class links them, so SendEmailOK can be True while
    ''' SendEmail is False.
    ''' </summary>
    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private SendEmailField As Boolean

    ''' <summary>
    ''' Defaults to False on a new instance and when binary payloads omit it. False here can mean
    ''' either not sent or not reported.
    ''' </summary>
    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private SendEmailOKField As Boolean

    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private SendSMSField As Boolean

    <Global.System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private SendSMSOKField As Boolean

    ''' <summary>
    ''' BrowsableAttribute(False) hides this property from property grids and designers.
    ''' Serialization is not affected.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(False)> _
    Public Property ExtensionData() As Global.System.Runtime.Serialization.ExtensionDataObject Implements Global.System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            ' Returns Nothing until a deserializer or caller stores unknown members here.
            Return Me.extensionDataField
        End Get
        Set(ByVal value As Global.System.Runtime.Serialization.ExtensionDataObject)
            ' Unlike the DataMember properties, this setter raises no PropertyChanged, so bindings
            ' are not told when extension data is replaced.
            Me.extensionDataField = value
        End Set
    End Property

    ''' <summary>
    ''' DataMember uses the property name as the wire name, so renaming a property changes the
    ''' contract.
    ''' </summary>
    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property DebugText() As String
        Get
            ' Returns Nothing when the value was never set or arrived missing.
            Return Me.DebugTextField
        End Get
        Set(ByVal value As String)
            ' Strings are compared by reference. Assigning an equal but separate string instance
            ' still raises PropertyChanged.
            If (Object.ReferenceEquals(Me.DebugTextField, value) <> True) Then
                ' The field is assigned before the event is raised, so handlers that read
                ' DebugText back already see the new value.
                Me.DebugTextField = value
                Me.RaisePropertyChanged("DebugText")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property EmailAdresseAbsender() As String
        Get
            Return Me.EmailAdresseAbsenderField
        End Get
        Set(ByVal value As String)
            ' Example: the field holds Nothing and "" is assigned. The references differ, so the
            ' value is stored and the event fires, even though both may look empty to a caller.
            If (Object.ReferenceEquals(Me.EmailAdresseAbsenderField, value) <> True) Then
                Me.EmailAdresseAbsenderField = value
                Me.RaisePropertyChanged("EmailAdresseAbsender")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property EmailAdresseEmpfaenger() As String
        Get
            Return Me.EmailAdresseEmpfaengerField
        End Get
        Set(ByVal value As String)
            ' Example: assigning the same string literal twice raises one event, because equal
            ' literals share one interned instance. A runtime-built string with equal content
            ' raises a second event.
            If (Object.ReferenceEquals(Me.EmailAdresseEmpfaengerField, value) <> True) Then
                Me.EmailAdresseEmpfaengerField = value
                Me.RaisePropertyChanged("EmailAdresseEmpfaenger")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property EmailBetreff() As String
        Get
            Return Me.EmailBetreffField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.EmailBetreffField, value) <> True) Then
                ' If a handler throws, the exception reaches the caller of the setter, but the
                ' field has already changed.
                Me.EmailBetreffField = value
                Me.RaisePropertyChanged("EmailBetreff")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property MobileNummerAbsender() As String
        Get
            Return Me.MobileNummerAbsenderField
        End Get
        Set(ByVal value As String)
            ' The same reference check applies to every string property in this class. The rules
            ' above hold for the sender number too.
            If (Object.ReferenceEquals(Me.MobileNummerAbsenderField, value) <> True) Then
                Me.MobileNummerAbsenderField = value
                Me.RaisePropertyChanged("MobileNummerAbsender")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property MobileNummerEmpfaenger() As String
        Get
            Return Me.MobileNummerEmpfaengerField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.MobileNummerEmpfaengerField, value) <> True) Then
                Me.MobileNummerEmpfaengerField = value
                Me.RaisePropertyChanged("MobileNummerEmpfaenger")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property Nachricht() As String
        Get
            Return Me.NachrichtField
        End Get
        Set(ByVal value As String)
            ' Nachricht carries the message body. Its length is not limited here.
            If (Object.ReferenceEquals(Me.NachrichtField, value) <> True) Then
                Me.NachrichtField = value
                Me.RaisePropertyChanged("Nachricht")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property SendEmail() As Boolean
        Get
            Return Me.SendEmailField
        End Get
        Set(ByVal value As Boolean)
            ' Booleans are compared by value, so setting the same value raises no event.
            If (Me.SendEmailField.Equals(value) <> True) Then
                Me.SendEmailField = value
                Me.RaisePropertyChanged("SendEmail")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property SendEmailOK() As Boolean
        Get
            Return Me.SendEmailOKField
        End Get
        Set(ByVal value As Boolean)
            ' Equals on Boolean compares values, so repeated writes of a result flag cause no
            ' redundant notifications.
            If (Me.SendEmailOKField.Equals(value) <> True) Then
                Me.SendEmailOKField = value
                Me.RaisePropertyChanged("SendEmailOK")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property SendSMS() As Boolean
        Get
            Return Me.SendSMSField
        End Get
        Set(ByVal value As Boolean)
            ' SendSMS follows the same value-based rule as SendEmail.
            If (Me.SendSMSField.Equals(value) <> True) Then
                Me.SendSMSField = value
                Me.RaisePropertyChanged("SendSMS")
            End If
        End Set
    End Property

    <Global.System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property SendSMSOK() As Boolean
        Get
            Return Me.SendSMSOKField
        End Get
        Set(ByVal value As Boolean)
            ' SendSMSOK likewise raises an event only on an actual change.
            If (Me.SendSMSOKField.Equals(value) <> True) Then
                Me.SendSMSOKField = value
                Me.RaisePropertyChanged("SendSMSOK")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised only from the setters, and only when the value changed as described above. Fields
    ''' filled by deserialization raise nothing.
    ''' </summary>
    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Each call creates new event args carrying the given name. The name must match the
        ' property name exactly, or listeners watching that property will not refresh. Handlers
        ' run synchronously on the thread that called the setter.
        RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
