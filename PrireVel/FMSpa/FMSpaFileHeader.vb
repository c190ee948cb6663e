' Declares the XmlSerializer classes for the header block of a Rendalor file, its local time
' stamp, its GPS block, the GPS altitude and the GPS time stamp. The header and GPS classes only
' hold child objects; each is read from a child element named after its property and left Nothing
' when that element is absent. The time-stamp and altitude classes carry their data as XML
' attributes instead. The two time stamps give the same attribute names different types, so the
' same text can load in one and fail in the other, and code that compares or combines them has to
' convert each one separately.
Namespace FMSpa
    ''' <summary>
    ''' Every property maps to one child element of the same name. Types such as RendalorHeaderModel
    ''' are separate classes that the header only references, and all of them are Nothing until
    ''' deserialization or a caller assigns them.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorHeader

        Private modelField As RendalorHeaderModel

        Private optionsInstalledField As RendalorHeaderOptionsInstalled

        Private externalSerialNumberField As RendalorHeaderExternalSerialNumber

        ''' <summary>
        ''' The version is only stored. Nothing in this class compares it or changes how the rest of
        ''' the file is read.
        ''' </summary>
        Private fileFormatVersionField As RendalorHeaderFileFormatVersion

        Private fileTypeField As RendalorHeaderFileType

        Private descriptionField As RendalorHeaderDescription

        ''' <summary>
        ''' The element name TimeStamp appears both here and under GPS, but the two map to different
        ''' classes with different attribute types. The containing element decides which class is
        ''' used.
        ''' </summary>
        Private timeStampField As RendalorHeaderTimeStamp

        Private packageInfoField As RendalorHeaderPackageInfo

        Private gPSField As RendalorHeaderGPS

        ''' <summary>
        ''' When writing, XmlSerializer emits child elements in property declaration order, Model
        ''' first and GPS last. Moving a property changes the element order of files written
        ''' afterwards.
        ''' </summary>
        Public Property Model() As RendalorHeaderModel
            Get
                Return Me.modelField
            End Get
            Set(ByVal value As RendalorHeaderModel)
                Me.modelField = value
            End Set
        End Property

        Public Property OptionsInstalled() As RendalorHeaderOptionsInstalled
            Get
                Return Me.optionsInstalledField
            End Get
            Set(ByVal value As RendalorHeaderOptionsInstalled)
                Me.optionsInstalledField = value
            End Set
        End Property

        Public Property ExternalSerialNumber() As RendalorHeaderExternalSerialNumber
            Get
                Return Me.externalSerialNumberField
            End Get
            Set(ByVal value As RendalorHeaderExternalSerialNumber)
                Me.externalSerialNumberField = value
            End Set
        End Property

        Public Property FileFormatVersion() As RendalorHeaderFileFormatVersion
            Get
                Return Me.fileFormatVersionField
            End Get
            Set(ByVal value As RendalorHeaderFileFormatVersion)
                Me.fileFormatVersionField = value
            End Set
        End Property

        Public Property FileType() As RendalorHeaderFileType
            Get
                Return Me.fileTypeField
            End Get
            Set(ByVal value As RendalorHeaderFileType)
                Me.fileTypeField = value
            End Set
        End Property

        Public Property Description() As RendalorHeaderDescription
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As RendalorHeaderDescription)
                Me.descriptionField = value
            End Set
        End Property

        Public Property TimeStamp() As RendalorHeaderTimeStamp
            Get
                Return Me.timeStampField
            End Get
            Set(ByVal value As RendalorHeaderTimeStamp)
                Me.timeStampField = value
            End Set
        End Property

        Public Property PackageInfo() As RendalorHeaderPackageInfo
            Get
                Return Me.packageInfoField
            End Get
            Set(ByVal value As RendalorHeaderPackageInfo)
                Me.packageInfoField = value
            End Set
        End Property

        Public Property GPS() As RendalorHeaderGPS
            Get
                Return Me.gPSField
            End Get
            Set(ByVal value As RendalorHeaderGPS)
                Me.gPSField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Local time stamp held as separate numbers. Every part is a Byte except year, which is a
    ''' UShort. Parsing checks only the type range, not calendar validity: month="13" and hour="99"
    ''' load without error, while minute="-1" or year="70000" make Deserialize throw.
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class RendalorHeaderTimeStamp

        ''' <summary>
        ''' A missing attribute also yields 0. Code that builds a DateTime from these parts gets
        ''' ArgumentOutOfRangeException when month or day is 0.
        ''' </summary>
        Private minuteField As Byte

        Private monthField As Byte

        ''' <summary>
        ''' Free text that is never parsed or validated here. No format can be assumed from this
        ''' class.
        ''' </summary>
        Private timezoneField As String

        Private secondField As Byte

        Private dayField As Byte

        Private hourField As Byte

        ''' <summary>
        ''' A UShort, so it covers 0 to 65535. Larger or negative text fails the whole read.
        ''' </summary>
        Private yearField As UShort

        ''' <summary>
        ''' Attribute names are the lowercase property names as written. Changing their case breaks
        ''' matching with existing files.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property minute() As Byte
            Get
                Return Me.minuteField
            End Get
            Set(ByVal value As Byte)
                Me.minuteField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property month() As Byte
            Get
                Return Me.monthField
            End Get
            Set(ByVal value As Byte)
                Me.monthField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property timezone() As String
            Get
                Return Me.timezoneField
            End Get
            Set(ByVal value As String)
                Me.timezoneField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property second() As Byte
            Get
                Return Me.secondField
            End Get
            Set(ByVal value As Byte)
                Me.secondField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property day() As Byte
            Get
                Return Me.dayField
            End Get
            Set(ByVal value As Byte)
                Me.dayField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property hour() As Byte
            Get
                Return Me.hourField
            End Get
            Set(ByVal value As Byte)
                Me.hourField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property year() As UShort
            Get
                Return Me.yearField
            End Get
            Set(ByVal value As UShort)
                Me.yearField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Only a container for six child elements, each of its own class. Any of them can be Nothing
    ''' on its own, so a file may carry a GPS time stamp without a position, or the other way round.
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class RendalorHeaderGPS

        ''' <summary>
        ''' Held separately from the coordinates. Nothing here ties the meaning of Latitude,
        ''' Longitude or Altitude to this value.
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
            Set(ByVal value As RendalorHeaderGPSGoodFix)
                Me.goodFixField = value
            End Set
        End Property

        Public Property Latitude() As RendalorHeaderGPSLatitude
            Get
                Return Me.latitudeField
            End Get
            Set(ByVal value As RendalorHeaderGPSLatitude)
                Me.latitudeField = value
            End Set
        End Property

        Public Property Longitude() As RendalorHeaderGPSLongitude
            Get
                Return Me.longitudeField
            End Get
            Set(ByVal value As RendalorHeaderGPSLongitude)
                Me.longitudeField = value
            End Set
        End Property

        Public Property Altitude() As RendalorHeaderGPSAltitude
            Get
                Return Me.altitudeField
            End Get
            Set(ByVal value As RendalorHeaderGPSAltitude)
                Me.altitudeField = value
            End Set
        End Property

        Public Property TimeStamp() As RendalorHeaderGPSTimeStamp
            Get
                Return Me.timeStampField
            End Get
            Set(ByVal value As RendalorHeaderGPSTimeStamp)
                Me.timeStampField = value
            End Set
        End Property

        Public Property SatelliteCount() As RendalorHeaderGPSSatelliteCount
            Get
                Return Me.satelliteCountField
            End Get
            Set(ByVal value As RendalorHeaderGPSSatelliteCount)
                Me.satelliteCountField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Altitude stored as two text attributes. value is not parsed, so any string loads, and unit
    ''' is kept next to it without conversion.
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class RendalorHeaderGPSAltitude

        Private unitField As String

        Private valueField As String

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property unit() As String
            Get
                Return Me.unitField
            End Get
            Set(ByVal value As String)
                Me.unitField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' GPS time stamp: minute, second and hour are SByte (-128 to 127), while month, day and year
    ''' are strings. So minute="-1" loads here but fails in the header time stamp, hour="200" fails
    ''' here, and any text for month loads.
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class RendalorHeaderGPSTimeStamp

        ''' <summary>
        ''' An SByte, so negative values parse. A missing attribute leaves 0, the same as an
        ''' explicit "0".
        ''' </summary>
        Private minuteField As SByte

        ''' <summary>
        ''' A string, so "07" and "7" both load and stay different texts. Comparing it with the
        ''' header's Byte month needs a conversion.
        ''' </summary>
        Private monthField As String

        Private timezoneField As String

        Private secondField As SByte

        Private dayField As String

        Private hourField As SByte

        ''' <summary>
        ''' No range or format check applies. An absent attribute leaves Nothing rather than 0,
        ''' unlike the SByte parts.
        ''' </summary>
        Private yearField As String

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property minute() As SByte
            Get
                Return Me.minuteField
            End Get
            Set(ByVal value As SByte)
                Me.minuteField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property month() As String
            Get
                Return Me.monthField
            End Get
            Set(ByVal value As String)
                Me.monthField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property timezone() As String
            Get
                Return Me.timezoneField
            End Get
            Set(ByVal value As String)
                Me.timezoneField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property second() As SByte
            Get
                Return Me.secondField
            End Get
            Set(ByVal value As SByte)
                Me.secondField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property day() As String
            Get
                Return Me.dayField
            End Get
            Set(ByVal value As String)
                Me.dayField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property hour() As SByte
            Get
                Return Me.hourField
            End Get
            Set(ByVal value As SByte)
                Me.hourField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property year() As String
            Get
                Return Me.yearField
            End Get
            Set(ByVal value As String)
                Me.yearField = value
            End Set
        End Property
    End Class

End Namespace
