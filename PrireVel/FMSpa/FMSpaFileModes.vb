Namespace FMSpa
    ''' <summary>
    ''' Application part of the FMSpa file: its own settings and the Modes > Mode tree (FMSpaFileApplication.vb).
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplication
        ''' <summary>
        ''' The Application's own settings sit in a &lt;Settings&gt; wrapper with &lt;Setting&gt;
        ''' children. Null entries are skipped on write.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationSetting()
        ''' <summary>
        ''' Modes holds one Mode (see RendalorApplicationModes), so a file is modelled with a single
        ''' mode section.
        ''' </summary>
        Public Property Modes As RendalorApplicationModes
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationSetting
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModes
        ''' <summary>
        ''' This is a single object, not an array, so one Mode element is read under Modes.
        ''' </summary>
        Public Property Mode As RendalorApplicationModesMode
    End Class

    ''' <summary>
    ''' One setting (id, value, unit). The mode sections (ChannelPower, OBW, SEM, ...) hold their
    ''' settings in this form too.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeSetting
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTraceHistory
        ''' <summary>
        ''' TraceHistory reuses the mode setting class, so its settings can be searched by id in the
        ''' same way as the mode settings.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTraceSetting
        ''' <summary>
        ''' This class has the same id/value/unit shape as RendalorApplicationModesModeSetting but
        ''' is a distinct type. An array of one cannot be assigned to a property typed as the other.
        ''' </summary>
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTimeDomainTraceSetting
        ''' <summary>
        ''' This is another separate class with the same three attributes, kept apart from the trace
        ''' setting class in the same way.
        ''' </summary>
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property value As String
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeChannelPower
        ''' <summary>
        ''' Each measurement section from here to THD pairs a shared-type Settings list with a
        ''' MeasurementData child typed for that measurement.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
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

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeSEM
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeSEMMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeInterFind
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeInterFindMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeEmf
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeEmfMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeAmfm
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeAmfmMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeCINT
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeCINTMeasurementData
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTHD
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
        Public Property MeasurementData As RendalorApplicationModesModeTHDMeasurementData
    End Class

    ''' <summary>
    ''' IqCapture has a Settings list only. Any other child element inside it has no property here
    ''' and is not read into this class.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeIqCapture
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeRecordPlayback
        ''' <summary>
        ''' RecordPlayback, like IqCapture, models only its settings.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeBPOWER
        ''' <summary>
        ''' BPOWER also models only its settings, with no MeasurementData property.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeSetting()
    End Class

    ''' <summary>
    ''' Results of this measurement are kept as the file gives them, so they are written back unchanged.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeAmfmMeasurementData
        ''' <summary>
        ''' The class maps no other attributes, so this array collects every attribute of the
        ''' MeasurementData element. The serializer writes them back from the array.
        ''' </summary>
        <XmlAnyAttribute()> Public Property Attributes As Global.System.Xml.XmlAttribute()
        ''' <summary>
        ''' Every child element is captured here with its whole subtree as an XmlElement node, which
        ''' lets the results be written back without this code knowing their structure.
        ''' </summary>
        <XmlAnyElement()> Public Property Elements As Global.System.Xml.XmlElement()
    End Class

    ''' <summary>
    ''' Results of this measurement are kept as the file gives them, so they are written back unchanged.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeCINTMeasurementData
        ''' <summary>
        ''' CINT results use the same catch-all pair as AMFM, so every attribute lands in this
        ''' array.
        ''' </summary>
        <XmlAnyAttribute()> Public Property Attributes As Global.System.Xml.XmlAttribute()
        ''' <summary>
        ''' Every child element of the CINT results is held as a raw XmlElement and written back as
        ''' it was read.
        ''' </summary>
        <XmlAnyElement()> Public Property Elements As Global.System.Xml.XmlElement()
    End Class

    ''' <summary>
    ''' THD results: the Fundamental, Harmonics (Harmonic elements) and THD values (THD elements),
    ''' as THDMeasurement.THDData holds them.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeTHDMeasurementData
        Inherits THDMeasurement.THDData
    End Class

    ''' <summary>
    ''' One mask segment of the SEM results with its Result entries.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeSEMMeasurementDataSegment
        ''' <summary>
        ''' XmlElement on an array writes the Result entries as repeated &lt;Result&gt; children
        ''' directly under the segment, with no wrapper element. This differs from the Setting lists
        ''' above.
        ''' </summary>
        <XmlElement("Result")> Public Property Result As RendalorApplicationModesModeSEMMeasurementDataSegmentResult()
        ''' <summary>
        ''' The segment name is an attribute of the segment element.
        ''' </summary>
        <XmlAttribute()> Public Property name As String
    End Class

    ''' <summary>
    ''' Limit classes as in Model6xA (IXREMEXApplication.vb); the control as the root LimitControl.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeLimit
        ''' <summary>
        ''' Control, Upper and Lower are child elements named after these properties.
        ''' </summary>
        Public Property Control As RendalorApplicationModesModeLimitControl
        Public Property Upper As RendalorApplicationModesModeLimitUpper
        Public Property Lower As RendalorApplicationModesModeLimitLower
        <XmlAttribute()> Public Property name As String
        <XmlAttribute()> Public Property state As String
        ''' <summary>
        ''' check is read as a Byte. A value that is not a whole number from 0 to 255 makes
        ''' deserialization throw. Because Byte is a value type, the attribute is always written, as
        ''' 0 when never set.
        ''' </summary>
        <XmlAttribute()> Public Property check As Byte
        <XmlAttribute()> Public Property comment As String
        ''' <summary>
        ''' number follows the same Byte rule as check: it must be 0 to 255 when read, and it is
        ''' always written.
        ''' </summary>
        <XmlAttribute()> Public Property number As Byte
        <XmlAttribute()> Public Property unit As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeLimitControl
        ''' <summary>
        ''' offset is a Byte, so only whole numbers from 0 to 255 read successfully.
        ''' </summary>
        <XmlAttribute()> Public Property offset As Byte
        <XmlAttribute()> Public Property spacing As String
        <XmlAttribute()> Public Property domain As String
        <XmlAttribute()> Public Property mode As String
        ''' <summary>
        ''' Unlike Upper and Lower, Control's points use IsNullable True, so a Nothing point is
        ''' written as a nil Point element and keeps its position.
        ''' </summary>
        <XmlArrayItem("Point", IsNullable:=True)>
        Public Property Data As String()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeLimitUpper
        ''' <summary>
        ''' Each Point's text is kept as an unparsed string. Splitting it into frequency and
        ''' amplitude is left to the code that reads the points.
        ''' </summary>
        <XmlArrayItem("Point", IsNullable:=False)>
        Public Property Data As String()
        ''' <summary>
        ''' threshold is a string, so it is omitted from the file when Nothing and is never
        ''' converted here.
        ''' </summary>
        <XmlAttribute()> Public Property threshold As String
        <XmlAttribute()> Public Property state As String
        ''' <summary>
        ''' offset and margin are Bytes. Negative or fractional values in the file make the read
        ''' fail, and both are always written back.
        ''' </summary>
        <XmlAttribute()> Public Property offset As Byte
        <XmlAttribute()> Public Property mode As String
        <XmlAttribute()> Public Property spacing As String
        <XmlAttribute()> Public Property margin As Byte
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeLimitLower
        ''' <summary>
        ''' Lower mirrors Upper attribute for attribute, including the two Byte fields and their 0
        ''' to 255 range.
        ''' </summary>
        <XmlArrayItem("Point", IsNullable:=False)>
        Public Property Data As String()
        <XmlAttribute()> Public Property threshold As String
        <XmlAttribute()> Public Property state As String
        <XmlAttribute()> Public Property offset As Byte
        <XmlAttribute()> Public Property mode As String
        <XmlAttribute()> Public Property spacing As String
        <XmlAttribute()> Public Property margin As Byte
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeMarker
        ''' <summary>
        ''' Marker settings have their own item class, whose only attributes are id and value.
        ''' </summary>
        <XmlArrayItem("Setting", IsNullable:=False)>
        Public Property Settings As RendalorApplicationModesModeMarkerSetting()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorApplicationModesModeMarkerSetting
        <XmlAttribute()> Public Property id As String
        ''' <summary>
        ''' There is no unit property, so a unit attribute on a marker Setting is not read into this
        ''' class.
        ''' </summary>
        <XmlAttribute()> Public Property value As String
    End Class

    ''' <summary>
    ''' The Checksum element, &lt;Checksum value="NNNNNNNNNN"/&gt;.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorChecksum
        ''' <summary>
        ''' The checksum digits are kept as a string. Any leading zeros in the value therefore
        ''' survive a read and write unchanged.
        ''' </summary>
        <XmlAttribute()> Public Property value As String
    End Class
End Namespace
