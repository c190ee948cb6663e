' Defines plain data holders that XmlSerializer maps to and from the header part of an XML
' document: a timestamp, a GPS block, and the GPS altitude and timestamp that the GPS block holds.
' Each class only stores values in backing fields. Reading and writing happen when a serializer
' walks the public properties, so the property names and the markers on them fix the XML names and
' shapes. Properties marked as attributes become XML attributes, and the rest become child
' elements named after the property.
Imports System.Xml.Serialization

''' <summary>
''' Serializable also lets the fields go through runtime binary serialization. DesignerCategory code
''' makes the designer open the class as code rather than as a component. AnonymousType means any
''' schema produced for the class defines the type inline, with no type name of its own.
''' </summary>
<Serializable(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderTimeStamp
    Inherits Object

    ''' <summary>
    ''' This field is unsigned 16-bit, so a year attribute must parse as 0 to 65535; text outside
    ''' that range, or text that is not numeric, makes deserialization throw. Because it is a value
    ''' type, it is written even when never set, as 0.
    ''' </summary>
    Private yearField As System.UInt16

    ''' <summary>
    ''' Month, day, hour, minute and second are bytes, so the serializer accepts 0 to 255 and does
    ''' no calendar check; month 13 or hour 99 loads without error.
    ''' </summary>
    Private monthField As System.Byte

    Private dayField As System.Byte

    Private hourField As System.Byte

    Private minuteField As System.Byte

    Private secondField As System.Byte

    ''' <summary>
    ''' Timezone is free text. When it is Nothing, the serializer leaves the attribute out instead
    ''' of writing an empty one.
    ''' </summary>
    Private timezoneField As String

    ''' <summary>
    ''' The XML attribute name equals the property name, including its lowercase spelling, so
    ''' renaming the property changes the document format.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property year() As System.UInt16
        Get
            Return Me.yearField
        End Get
        Set(value As System.UInt16)
            Me.yearField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property month() As System.Byte
        Get
            Return Me.monthField
        End Get
        Set(value As System.Byte)
            Me.monthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property day() As System.Byte
        Get
            Return Me.dayField
        End Get
        Set(value As System.Byte)
            Me.dayField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property hour() As System.Byte
        Get
            Return Me.hourField
        End Get
        Set(value As System.Byte)
            Me.hourField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property minute() As System.Byte
        Get
            Return Me.minuteField
        End Get
        Set(value As System.Byte)
            Me.minuteField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property second() As System.Byte
        Get
            Return Me.secondField
        End Get
        Set(value As System.Byte)
            Me.secondField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property timezone() As String
        Get
            Return Me.timezoneField
        End Get
        Set(value As String)
            Me.timezoneField = value
        End Set
    End Property
End Class

''' <summary>
''' None of these properties carries an attribute marker, so each one is read from and written to a
''' child element named exactly like the property, for example GoodFix or SatelliteCount.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderGPS
    Inherits Object

    ''' <summary>
    ''' Each field stays Nothing when its element is absent from the input, so readers must
    ''' null-check before going deeper. A field that is Nothing is omitted on output.
    ''' </summary>
    Private goodFixField As RendalorHeaderGPSGoodFix

    Private latitudeField As RendalorHeaderGPSLatitude

    Private longitudeField As RendalorHeaderGPSLongitude

    Private altitudeField As RendalorHeaderGPSAltitude

    Private timeStampField As RendalorHeaderGPSTimeStamp

    Private satelliteCountField As RendalorHeaderGPSSatelliteCount

    Public Property GoodFix() As RendalorHeaderGPSGoodFix
        Get
            Return Me.goodFixField
        End Get
        Set(value As RendalorHeaderGPSGoodFix)
            Me.goodFixField = value
        End Set
    End Property

    Public Property Latitude() As RendalorHeaderGPSLatitude
        Get
            Return Me.latitudeField
        End Get
        Set(value As RendalorHeaderGPSLatitude)
            Me.latitudeField = value
        End Set
    End Property

    Public Property Longitude() As RendalorHeaderGPSLongitude
        Get
            Return Me.longitudeField
        End Get
        Set(value As RendalorHeaderGPSLongitude)
            Me.longitudeField = value
        End Set
    End Property

    Public Property Altitude() As RendalorHeaderGPSAltitude
        Get
            Return Me.altitudeField
        End Get
        Set(value As RendalorHeaderGPSAltitude)
            Me.altitudeField = value
        End Set
    End Property

    Public Property TimeStamp() As RendalorHeaderGPSTimeStamp
        Get
            Return Me.timeStampField
        End Get
        Set(value As RendalorHeaderGPSTimeStamp)
            Me.timeStampField = value
        End Set
    End Property

    Public Property SatelliteCount() As RendalorHeaderGPSSatelliteCount
        Get
            Return Me.satelliteCountField
        End Get
        Set(value As RendalorHeaderGPSSatelliteCount)
            Me.satelliteCountField = value
        End Set
    End Property
End Class

''' <summary>
''' Value and unit are both kept as text, so no numeric parse happens here and any string loads,
''' including an empty one. Turning value into a number is left to whoever reads it.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderGPSAltitude
    Inherits Object

    Private valueField As String

    Private unitField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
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
''' Unlike RendalorHeaderTimeStamp, the date parts here are strings while the time parts are signed
''' bytes. An empty or non-numeric year, month or day still loads, but hour, minute or second must
''' parse within -128 to 127 or deserialization fails.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderGPSTimeStamp
    Inherits Object

    Private yearField As String

    Private monthField As String

    Private dayField As String

    ''' <summary>
    ''' SByte allows negative values. An absent hour attribute leaves 0, which cannot be told apart
    ''' from a real reading of hour 0.
    ''' </summary>
    Private hourField As SByte

    Private minuteField As SByte

    Private secondField As SByte

    Private timezoneField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property year() As String
        Get
            Return Me.yearField
        End Get
        Set(value As String)
            Me.yearField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property month() As String
        Get
            Return Me.monthField
        End Get
        Set(value As String)
            Me.monthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property day() As String
        Get
            Return Me.dayField
        End Get
        Set(value As String)
            Me.dayField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property hour() As SByte
        Get
            Return Me.hourField
        End Get
        Set(value As SByte)
            Me.hourField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property minute() As SByte
        Get
            Return Me.minuteField
        End Get
        Set(value As SByte)
            Me.minuteField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property second() As SByte
        Get
            Return Me.secondField
        End Get
        Set(value As SByte)
            Me.secondField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property timezone() As String
        Get
            Return Me.timezoneField
        End Get
        Set(value As String)
            Me.timezoneField = value
        End Set
    End Property
End Class
