''' <summary>
''' System and Application parts of the Port-layout file (MS2710xA): Application > Port >
''' Measurements > Measurement. Settings are id/value/unit attributes inside a Settings wrapper.
''' </summary>
<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorSystem
    ''' <summary>
    ''' No element name is given for the list itself, so the wrapper element takes the property
    ''' name. The file therefore holds a &lt;Settings&gt; element with one &lt;Setting&gt; child per
    ''' entry. With IsNullable False, a Nothing entry in the array is left out on write rather than
    ''' written as a nil element.
    ''' </summary>
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorSystemSetting()
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorSystemSetting
    <XmlAttribute()> Public Property id As String
    <XmlAttribute()> Public Property value As String
    ''' <summary>
    ''' When a string attribute is Nothing, the serializer writes no attribute at all. A setting
    ''' without a unit is therefore saved with no empty unit attribute, and reads back as Nothing.
    ''' </summary>
    <XmlAttribute()> Public Property unit As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplication
    ''' <summary>
    ''' This list has the same &lt;Settings&gt;/&lt;Setting&gt; shape as RendalorSystem but its own
    ''' item type. Arrays of one class cannot be assigned to properties of the other.
    ''' </summary>
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorApplicationSetting()
    ''' <summary>
    ''' Port has no XML attribute, so it maps to a child element named Port. The AnonymousType
    ''' setting on its class means the element name comes from this property, not from the class
    ''' name.
    ''' </summary>
    Public Property Port As RendalorApplicationPort
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationSetting
    <XmlAttribute()> Public Property id As String
    <XmlAttribute()> Public Property value As String
    <XmlAttribute()> Public Property unit As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPort
    ''' <summary>
    ''' This is a single object rather than an array, so the model holds one Measurements element
    ''' per Port.
    ''' </summary>
    Public Property Measurements As RendalorApplicationPortMeasurements
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurements
    ''' <summary>
    ''' This is also a single object, so only one Measurement is modelled under Measurements.
    ''' </summary>
    Public Property Measurement As RendalorApplicationPortMeasurementsMeasurement
End Class

''' <summary>
''' One measurement setting; ChannelPower, ACPR and OBW hold their settings in this form too.
''' </summary>
<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementSetting
    <XmlAttribute()> Public Property id As String
    <XmlAttribute()> Public Property value As String
    <XmlAttribute()> Public Property unit As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementTraces
    ''' <summary>
    ''' The trace's own settings use the shared measurement setting class, so code that looks
    ''' settings up by id can treat trace settings and measurement settings alike.
    ''' </summary>
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorApplicationPortMeasurementsMeasurementSetting()
    ''' <summary>
    ''' Each sample is one &lt;Point&gt; child inside a &lt;TraceData&gt; wrapper. As with Settings,
    ''' a Nothing entry is dropped on write.
    ''' </summary>
    <XmlArrayItem("Point", IsNullable:=False)>
    Public Property TraceData As RendalorApplicationPortMeasurementsMeasurementTracesTracePoint()
    ''' <summary>
    ''' The trace name is written as an attribute on the trace element, not as a child element.
    ''' </summary>
    <XmlAttribute()> Public Property name As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementChannelPower
    ''' <summary>
    ''' ChannelPower, ACPR and OBW each pair a Settings list of the shared setting type with a
    ''' MeasurementData child of their own type.
    ''' </summary>
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorApplicationPortMeasurementsMeasurementSetting()
    Public Property MeasurementData As RendalorApplicationPortMeasurementsMeasurementChannelPowerMeasurementData
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementACPR
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorApplicationPortMeasurementsMeasurementSetting()
    Public Property MeasurementData As RendalorApplicationPortMeasurementsMeasurementACPRMeasurementData
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementOBW
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorApplicationPortMeasurementsMeasurementSetting()
    Public Property MeasurementData As RendalorApplicationPortMeasurementsMeasurementOBWMeasurementData
End Class

''' <summary>
''' The single Limit element of the measurement; its Upper and Lower carry both lines.
''' </summary>
<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementLimits
    ''' <summary>
    ''' This is a single object, so one Limit child is read; its Upper and Lower hold the two lines.
    ''' </summary>
    Public Property Limit As RendalorApplicationPortMeasurementsMeasurementLimitsLimit
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementMarker
    ''' <summary>
    ''' Marker settings use a class of their own that has no unit property.
    ''' </summary>
    <XmlArrayItem("Setting", IsNullable:=False)>
    Public Property Settings As RendalorApplicationPortMeasurementsMeasurementMarkerSetting()
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorApplicationPortMeasurementsMeasurementMarkerSetting
    ''' <summary>
    ''' A unit attribute on a marker Setting has no property here and is not read into this class.
    ''' </summary>
    <XmlAttribute()> Public Property id As String
    <XmlAttribute()> Public Property value As String
End Class
