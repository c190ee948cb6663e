Namespace Model6xA
    ''' <summary>
    ''' Root of the MS276xA file: the Modes > Mode layout without a Checksum element. The header,
    ''' its time stamp and GPS are this namespace's (RendalorElements.vb); their value elements and
    ''' System are the root namespace's.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True), XmlRoot([Namespace]:="", IsNullable:=False)>
    Public Class Rendalor
        ''' <summary>
        ''' XmlSerializer maps each untagged property to a child element of the same name. A
        ''' property left Nothing is not written, and an element absent from the file leaves it
        ''' Nothing, so readers must check all four for Nothing.
        ''' </summary>
        Public Property Header As RendalorHeader
        ''' <summary>
        ''' Inside this class the name System binds to this property before the System namespace, so
        ''' a namespace reference added to the class body needs Global.System.
        ''' </summary>
        Public Property System As RendalorSystem
        Public Property Application As RendalorApplication
        Public Property Appendix As RendalorAppendix
    End Class

    ''' <summary>
    ''' With AnonymousType True, no named schema type describes this class; it is reached only as a
    ''' nested element.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplication
        ''' <summary>
        ''' Settings is read as a Settings wrapper of Setting elements. An empty wrapper gives a
        ''' zero-length array and a missing one leaves Nothing; with IsNullable False, Nothing
        ''' entries are skipped on write.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationSetting()
        Public Property Modes As RendalorApplicationModes
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationSetting
        ''' <summary>
        ''' Each attribute is written only when its string is not Nothing, and an attribute missing
        ''' on read leaves that property Nothing. The values stay text with no parsing.
        ''' </summary>
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModes
        ''' <summary>
        ''' Modes holds a single Mode element, not an array.
        ''' </summary>
        Public Property Mode As RendalorApplicationModesMode
    End Class

    ''' <summary>
    ''' One setting (id, value, unit); ChannelPower, ACPR and OBW hold their settings in this form too.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeSetting
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTrace
        ''' <summary>
        ''' Trace settings use their own type, though it has the same id, value and unit attributes
        ''' as the mode setting type.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeTraceSetting()
        ''' <summary>
        ''' Points sit in a TraceData wrapper, one Point element each.
        ''' </summary>
        <XmlArrayItem("Point", IsNullable:=False)>
        Public Property TraceData As RendalorApplicationModesModeTracePoint()
        <XmlAttribute()> Public Property name As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTraceSetting
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeChannelPower
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        ''' <summary>
        ''' Each of the three measurements carries its own MeasurementData type under the same
        ''' element name.
        ''' </summary>
        Public Property MeasurementData As RendalorApplicationModesModeChannelPowerMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeACPR
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeACPRMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeOBW
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeOBWMeasurementData
    End Class

    ''' <summary>
    ''' As the root LimitControl (RendalorElements.vb).
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeLimitControl
        ''' <summary>
        ''' As a Byte, offset must be a whole number from 0 to 255 in the file; a value such as 256
        ''' or -1 makes Deserialize throw InvalidOperationException.
        ''' </summary>
        <XmlAttribute()> Public Property offset As Byte
        <XmlAttribute()> Public Property spacing As String
        <XmlAttribute()> Public Property domain As String
        <XmlAttribute()> Public Property mode As String
        ''' <summary>
        ''' Unlike the other arrays, IsNullable True writes a Nothing entry as an empty Point with
        ''' xsi:nil and reads it back as Nothing, so Data can hold Nothing elements.
        ''' </summary>
        <XmlArrayItem("Point", IsNullable:=True)>
        Public Property Data As String()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeMarker
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeMarkerSetting()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeMarkerSetting
        ''' <summary>
        ''' Marker settings carry only id and value; by default a unit attribute in the file is
        ''' ignored on read.
        ''' </summary>
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
    End Class

    ' Appendix items, shaped as the root namespace's (AppendixClasses.vb).
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorOperator
        ''' <summary>
        ''' Operator and Tower keep their text in a name attribute rather than as element content.
        ''' </summary>
        <XmlAttribute()> Public Property name As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorTower
        <XmlAttribute()> Public Property name As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorTitle
        ''' <summary>
        ''' Title and SubTitle keep their text in a value attribute, not as element content.
        ''' </summary>
        <XmlAttribute()> Public Property value As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorSubTitle
        <XmlAttribute()> Public Property value As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorOverlay
        <XmlAttribute()> Public Property id As String
        ''' <summary>
        ''' state is kept as raw text, so no value is checked when the file is read.
        ''' </summary>
        <XmlAttribute()> Public Property state As String
        <XmlAttribute()> Public Property value As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorNote
        ''' <summary>
        ''' Notes also use a value attribute, so an empty note element reads back with value
        ''' Nothing.
        ''' </summary>
        <XmlAttribute()> Public Property value As String
    End Class
End Namespace
