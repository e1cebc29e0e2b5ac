' Defines two message bodies sent to a remote service: one asks it to verify a software version,
' the other asks for the latest version given the one already installed. Each class is a data
' contract whose public fields are written in the sequence set by their Order values. A caller
' fills a body field by field or through the full constructor. Neither class checks its inputs.
Imports System.Xml.Serialization

Imports System.ServiceModel


Namespace Repo2

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
<System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")> _
Public Class VerifyVersionRequestBody

    ''' <summary>
    ''' With EmitDefaultValue off, a Nothing string is left out of the message instead of being sent
    ''' empty.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)> _
    Public strSoftware As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)> _
    Public strProduct As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)> _
    Public strVersion As String

    ''' <summary>
    ''' EmitDefaultValue is not turned off here, so the flag is written even when False.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)> _
    Public bolChecksum As Boolean

    ''' <summary>
    ''' Leaves every string Nothing and the flag False, so only bolChecksum appears until the string
    ''' fields are set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies each argument into the field of the same name; no value is checked or trimmed.
    ''' </summary>
    Public Sub New(ByVal strSoftware As String, ByVal strProduct As String, ByVal strVersion As String, ByVal bolChecksum As Boolean)
        MyBase.New()
        Me.strSoftware = strSoftware
        Me.strProduct = strProduct
        Me.strVersion = strVersion
        Me.bolChecksum = bolChecksum
    End Sub

End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
<System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")> _
Public Class LastVersionBRequestBody

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)> _
    Public strSoftware As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)> _
    Public strProduct As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)> _
    Public strExistingVersion As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)> _
    Public strLicenceName As String

    ''' <summary>
    ''' Like intNetVersion below, this value-type member is always serialized, including False.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)> _
    Public bolSupport As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)> _
    Public strLanguage As String

    ''' <summary>
    ''' A value of 0 is still sent, since only the string members omit defaults.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)> _
    Public intNetVersion As Integer

    ''' <summary>
    ''' Order 7 makes this the last element of the request body.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)> _
    Public strMachineID As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal strSoftware As String, ByVal strProduct As String, ByVal strExistingVersion As String, ByVal strLicenceName As String, ByVal bolSupport As Boolean, ByVal strLanguage As String, ByVal intNetVersion As Integer, ByVal strMachineID As String)
        MyBase.New()
        Me.strSoftware = strSoftware
        Me.strProduct = strProduct
        Me.strExistingVersion = strExistingVersion
        Me.strLicenceName = strLicenceName
        Me.bolSupport = bolSupport
        Me.strLanguage = strLanguage
        Me.intNetVersion = intNetVersion
        Me.strMachineID = strMachineID
    End Sub

End Class

End Namespace
