Imports System.Xml.Serialization

Namespace RaptorCAA

''' <summary>
''' Root of the cable/antenna measurement file as DataModel reads it: the system settings and the
''' settings of the application's mode.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class Rendalor
    ''' <summary>
    ''' Application holds both its own Settings list and the Modes element that leads to the Mode
    ''' settings, so values can come from either level.
    ''' </summary>
    Public Property Application As RendalorApplication
    Public Property System As RendalorSystem
End Class

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplication
    ''' <summary>
    ''' Each Settings array reads from a Settings wrapper element whose children are named Setting.
    ''' IsNullable False means a Nothing entry is skipped on write rather than written as a nil
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
    Public Property Settings As RendalorApplicationModesModeSetting()
    Public Property Modes As RendalorApplicationModes
End Class

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationModes
    ''' <summary>
    ''' Mode is a single object, not an array, so the model carries one mode's settings.
    ''' </summary>
    Public Property Mode As RendalorApplicationModesMode
End Class

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationModesMode
    <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
    Public Property Settings As RendalorApplicationModesModeSetting()
End Class

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationModesModeSetting
    ''' <summary>
    ''' The id and value are XML attributes kept as raw strings, so callers must convert them to
    ''' numbers or flags themselves.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property id As String
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property value As String
End Class

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorSystem
    ''' <summary>
    ''' System settings have the same Setting shape as the application settings but use their own
    ''' type, which keeps the two lists separate in code.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
    Public Property Settings As RendalorSystemSetting()
End Class

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorSystemSetting
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property id As String
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property value As String
End Class

''' <summary>
''' One Lines element of a LimitLineControl: its Line segments, repeated with no wrapper.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines
    ''' <summary>
    ''' The array holds the Line children in document order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Line")> _
    Public Property Line As RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine()
End Class

End Namespace
