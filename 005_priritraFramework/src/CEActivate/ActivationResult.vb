' Data contract for the activation service's reply, with a flag, a message and a crypto string.
' Setters raise PropertyChanged only when the stored value actually changes. ExtensionData keeps
' elements the contract does not know, so that they survive a round trip through data contract
' serialization.
Namespace CEActivate
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")> _
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.activation.example/activate", Name:="ActivationResult")> _
<System.SerializableAttribute()> _
Partial Public Class ActivationResult
    Inherits Object
    Implements System.ComponentModel.INotifyPropertyChanged, System.Runtime.Serialization.IExtensibleDataObject

    ''' <summary>
    ''' Unknown elements held here are kept for data contract round trips, but NonSerialized
    ''' excludes them from binary serialization.
    ''' </summary>
    <NonSerialized()> _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    Private ActivatedField As Boolean
    ''' <summary>
    ''' OptionalField lets binary deserialization accept older streams that lack this field and
    ''' leaves it Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private MessageField As String
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private CryptoField As String

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)> _
    Public Property Activated() As Boolean
        Get
            Return Me.ActivatedField
        End Get
        Set(ByVal value As Boolean)
            ' Comparing before assigning keeps repeated sets of the same Boolean from raising
            ' PropertyChanged.
            If (Me.ActivatedField.Equals(value) <> true) Then
                Me.ActivatedField = value
                Me.RaisePropertyChanged("Activated")
            End If
        End Set
    End Property

    ''' <summary>
    ''' With EmitDefaultValue False, a Nothing message is left out of the serialized reply.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
    Public Property Message() As String
        Get
            Return Me.MessageField
        End Get
        Set(ByVal value As String)
            ' ReferenceEquals compares instances, not text, so setting a different string object
            ' with the same characters still counts as a change and raises the event.
            If (Object.ReferenceEquals(Me.MessageField, value) <> true) Then
                Me.MessageField = value
                Me.RaisePropertyChanged("Message")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Members with no Order come first in alphabetical order, so Crypto is serialized after
    ''' Activated and Message.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)> _
    Public Property Crypto() As String
        Get
            Return Me.CryptoField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.CryptoField, value) <> true) Then
                Me.CryptoField = value
                Me.RaisePropertyChanged("Crypto")
            End If
        End Set
    End Property

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' RaiseEvent does nothing when no handler is attached, so setters can call this
        ' unconditionally.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
