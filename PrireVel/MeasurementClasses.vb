' Holds the measurement part of the XML document as XmlSerializer data classes. The top class is
' one measurement record with its name, its lists of settings, traces and markers, and its channel
' power, ACPR, OBW and limit blocks. The other classes hold single trace points and the result
' rows for channel power and ACPR. The classes have no logic: a serializer fills them from XML by
' matching names, and other code reads the properties. Most results are kept as strings, so
' nothing is validated on load and parsing falls to the reader; trace point values are the
' exception and are parsed as decimals.
Imports System.Xml.Serialization

<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationPortMeasurementsMeasurement
    Inherits Object

    Private nameField As String

    ''' <summary>
    ''' Each array here is written as a wrapper element named after its property, with one item
    ''' element per entry. An array stays Nothing when its wrapper is missing from the input, so
    ''' callers cannot count on getting an empty array.
    ''' </summary>
    Private settingsField() As RendalorApplicationPortMeasurementsMeasurementSetting

    Private tracesField() As RendalorApplicationPortMeasurementsMeasurementTraces

    Private channelPowerField As RendalorApplicationPortMeasurementsMeasurementChannelPower

    Private aCPRField As RendalorApplicationPortMeasurementsMeasurementACPR

    Private oBWField As RendalorApplicationPortMeasurementsMeasurementOBW

    Private limitsField As RendalorApplicationPortMeasurementsMeasurementLimits

    Private markersField() As RendalorApplicationPortMeasurementsMeasurementMarker

    ''' <summary>
    ''' name is the only attribute on the measurement element; every other property becomes a child
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' Items inside the Settings wrapper are named Setting, not after their class. IsNullable False
    ''' means an entry that is Nothing is skipped rather than written as a nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
    Public Property Settings() As RendalorApplicationPortMeasurementsMeasurementSetting()
        Get
            ' The getter returns the stored array itself, so changing its entries changes this
            ' measurement's data.
            Return Me.settingsField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementSetting())
            ' The caller's array is kept by reference and is not copied, so later changes to it
            ' show through this property.
            Me.settingsField = value
        End Set
    End Property

    ''' <summary>
    ''' Each array entry is a RendalorApplicationPortMeasurementsMeasurementTraces and is written as
    ''' a Trace element inside a Traces wrapper, so the element names do not follow the item type's
    ''' name.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Trace", IsNullable:=False)> _
    Public Property Traces() As RendalorApplicationPortMeasurementsMeasurementTraces()
        Get
            Return Me.tracesField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementTraces())
            Me.tracesField = value
        End Set
    End Property

    ''' <summary>
    ''' ChannelPower, ACPR, OBW and Limits are single child elements named after their properties.
    ''' Each one stays Nothing when its element is absent, and one that is Nothing is left out when
    ''' writing.
    ''' </summary>
    Public Property ChannelPower() As RendalorApplicationPortMeasurementsMeasurementChannelPower
        Get
            Return Me.channelPowerField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementChannelPower)
            Me.channelPowerField = value
        End Set
    End Property

    Public Property ACPR() As RendalorApplicationPortMeasurementsMeasurementACPR
        Get
            Return Me.aCPRField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementACPR)
            Me.aCPRField = value
        End Set
    End Property

    Public Property OBW() As RendalorApplicationPortMeasurementsMeasurementOBW
        Get
            Return Me.oBWField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementOBW)
            Me.oBWField = value
        End Set
    End Property

    Public Property Limits() As RendalorApplicationPortMeasurementsMeasurementLimits
        Get
            Return Me.limitsField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementLimits)
            Me.limitsField = value
        End Set
    End Property

    ''' <summary>
    ''' Markers uses Marker as its item element name and follows the same wrapper and null-entry
    ''' rules as Settings.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Marker", IsNullable:=False)> _
    Public Property Markers() As RendalorApplicationPortMeasurementsMeasurementMarker()
        Get
            Return Me.markersField
        End Get
        Set(value As RendalorApplicationPortMeasurementsMeasurementMarker())
            Me.markersField = value
        End Set
    End Property
End Class

''' <summary>
''' One sample of a trace; all of its values are carried as attributes on a single element.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationPortMeasurementsMeasurementTracesTracePoint
    Inherits Object

    ''' <summary>
    ''' id is unsigned 16-bit, so an id outside 0 to 65535, or an id that is not numeric, makes the
    ''' whole load fail, not just this point.
    ''' </summary>
    Private idField As System.UInt16

    ''' <summary>
    ''' status and stale are bytes that accept 0 to 255, and the code attaches no meaning to
    ''' particular values.
    ''' </summary>
    Private statusField As System.Byte

    Private staleField As System.Byte

    ''' <summary>
    ''' Decimal keeps the written digits exactly, so -47.25 stays -47.25 with no binary rounding.
    ''' The XML text must be in plain decimal notation, so an exponent form such as 1E-3 does not
    ''' parse.
    ''' </summary>
    Private valueField As Decimal

    Private unitField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property id() As System.UInt16
        Get
            Return Me.idField
        End Get
        Set(value As System.UInt16)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property status() As System.Byte
        Get
            Return Me.statusField
        End Get
        Set(value As System.Byte)
            Me.statusField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property stale() As System.Byte
        Get
            Return Me.staleField
        End Get
        Set(value As System.Byte)
            Me.staleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set(value As Decimal)
            Me.valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set(value As String)
            Me.unitField = value
        End Set
    End Property
End Class

''' <summary>
''' Power, density and the two limit-fail values are all strings. Whatever text the XML holds,
''' including an empty value, is kept unchanged, and a missing attribute leaves Nothing.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationPortMeasurementsMeasurementChannelPowerMeasurementData
    Inherits Object

    Private powerField As String

    Private densityField As String

    ''' <summary>
    ''' The limit-fail fields are text rather than Boolean, so the reader must test the raw string
    ''' to decide whether a limit failed.
    ''' </summary>
    Private densityLimitFailField As String

    Private powerLimitFailField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property power() As String
        Get
            Return Me.powerField
        End Get
        Set(value As String)
            Me.powerField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property density() As String
        Get
            Return Me.densityField
        End Get
        Set(value As String)
            Me.densityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property densityLimitFail() As String
        Get
            Return Me.densityLimitFailField
        End Get
        Set(value As String)
            Me.densityLimitFailField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property powerLimitFail() As String
        Get
            Return Me.powerLimitFailField
        End Get
        Set(value As String)
            Me.powerLimitFailField = value
        End Set
    End Property
End Class

''' <summary>
''' Fourteen string attributes: main and mainLimitFail, plus upper and lower adjacent and alternate
''' values, each in Abs, Rel and LimitFail form. Four sides times three forms gives twelve, and the
''' two main entries bring the total to fourteen.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorApplicationPortMeasurementsMeasurementACPRMeasurementData
    Inherits Object

    ''' <summary>
    ''' The fields are declared in mixed order. XML attributes are matched by name, so that order
    ''' does not affect reading, though it can set the order in which attributes are written.
    ''' </summary>
    Private upperAlternateAbsField As String

    Private lowerAdjacentAbsField As String

    Private upperAlternateRelField As String

    Private mainLimitFailField As String

    Private lowerAdjacentRelField As String

    Private lowerAlternateAbsField As String

    Private upperAlternateLimitFailField As String

    Private mainField As String

    Private upperAdjacentAbsField As String

    Private lowerAlternateLimitFailField As String

    Private lowerAlternateRelField As String

    Private upperAdjacentLimitFailField As String

    Private lowerAdjacentLimitFailField As String

    Private upperAdjacentRelField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property upperAlternateAbs() As String
        Get
            Return Me.upperAlternateAbsField
        End Get
        Set(value As String)
            Me.upperAlternateAbsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lowerAdjacentAbs() As String
        Get
            Return Me.lowerAdjacentAbsField
        End Get
        Set(value As String)
            Me.lowerAdjacentAbsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property upperAlternateRel() As String
        Get
            Return Me.upperAlternateRelField
        End Get
        Set(value As String)
            Me.upperAlternateRelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property mainLimitFail() As String
        Get
            Return Me.mainLimitFailField
        End Get
        Set(value As String)
            Me.mainLimitFailField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lowerAdjacentRel() As String
        Get
            Return Me.lowerAdjacentRelField
        End Get
        Set(value As String)
            Me.lowerAdjacentRelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lowerAlternateAbs() As String
        Get
            Return Me.lowerAlternateAbsField
        End Get
        Set(value As String)
            Me.lowerAlternateAbsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property upperAlternateLimitFail() As String
        Get
            Return Me.upperAlternateLimitFailField
        End Get
        Set(value As String)
            Me.upperAlternateLimitFailField = value
        End Set
    End Property

    ''' <summary>
    ''' main has no Abs or Rel split like the upper and lower entries; only main and mainLimitFail
    ''' describe it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property main() As String
        Get
            Return Me.mainField
        End Get
        Set(value As String)
            Me.mainField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property upperAdjacentAbs() As String
        Get
            Return Me.upperAdjacentAbsField
        End Get
        Set(value As String)
            Me.upperAdjacentAbsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lowerAlternateLimitFail() As String
        Get
            Return Me.lowerAlternateLimitFailField
        End Get
        Set(value As String)
            Me.lowerAlternateLimitFailField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lowerAlternateRel() As String
        Get
            Return Me.lowerAlternateRelField
        End Get
        Set(value As String)
            Me.lowerAlternateRelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property upperAdjacentLimitFail() As String
        Get
            Return Me.upperAdjacentLimitFailField
        End Get
        Set(value As String)
            Me.upperAdjacentLimitFailField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lowerAdjacentLimitFail() As String
        Get
            Return Me.lowerAdjacentLimitFailField
        End Get
        Set(value As String)
            Me.lowerAdjacentLimitFailField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property upperAdjacentRel() As String
        Get
            Return Me.upperAdjacentRelField
        End Get
        Set(value As String)
            Me.upperAdjacentRelField = value
        End Set
    End Property
End Class
