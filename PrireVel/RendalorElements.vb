''' <summary>
''' Maps parts of an XML document onto plain classes so the .NET XmlSerializer can read and write
''' them: each class pairs private fields with public read/write properties, and the serializer
''' fills those properties on Deserialize and reads them back on Serialize. Properties marked
''' XmlAttribute become attributes named exactly after the property, the others become child
''' elements named after the property, and arrays become a wrapper element holding one item element
''' per entry. The appendix, limit, header and GPS classes hold references to further element
''' classes, so the serializer walks the document as a tree through these properties. No class
''' validates, converts or defaults anything: values land as the serializer parsed them and are
''' handed back unchanged. RendalorAppendix itself groups four single child elements with two
''' repeated lists, overlays and notes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorAppendix

    ''' <summary>
    ''' Held by reference and stays Nothing until the serializer meets an Operator element or a
    ''' caller assigns one, so a missing element leaves it Nothing and readers must check before
    ''' use.
    ''' </summary>
    Private operatorField As RendalorOperator

    Private towerField As RendalorTower

    ''' <summary>
    ''' Title and SubTitle are distinct types, so each element name maps to its own class and the
    ''' two can't be swapped without copying fields across.
    ''' </summary>
    Private titleField As RendalorTitle

    Private subtitleField As RendalorSubTitle

    ''' <summary>
    ''' The setter stores the array reference it is given rather than a copy, so the caller and this
    ''' object share one array and later edits to its entries show up here too.
    ''' </summary>
    Private overlayField() As RendalorOverlay

    ''' <summary>
    ''' Nothing means the Notes wrapper element was absent, while a wrapper that is present but
    ''' empty yields a zero-length array.
    ''' </summary>
    Private noteField() As RendalorNote

    ''' <summary>
    ''' The brackets escape the reserved word Operator so it can name a property; the serializer
    ''' uses the bare name, so the XML element is Operator.
    ''' </summary>
    Public Property [Operator]() As RendalorOperator
        Get
            Return Me.operatorField
        End Get
        Set(ByVal Value As RendalorOperator)
            Me.operatorField = Value
        End Set
    End Property

    Public Property Tower() As RendalorTower
        Get
            Return Me.towerField
        End Get
        Set(ByVal Value As RendalorTower)
            Me.towerField = Value
        End Set
    End Property

    Public Property Title() As RendalorTitle
        Get
            Return Me.titleField
        End Get
        Set(ByVal Value As RendalorTitle)
            Me.titleField = Value
        End Set
    End Property

    Public Property SubTitle() As RendalorSubTitle
        Get
            Return Me.subtitleField
        End Get
        Set(ByVal Value As RendalorSubTitle)
            Me.subtitleField = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as an Overlays wrapper element containing one Overlay element per entry; IsNullable
    ''' lets a Nothing entry round-trip as an Overlay element marked xsi:nil instead of being
    ''' dropped, so array indexes stay aligned with the XML order.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Overlay", IsNullable:=True)> _
    Public Property Overlays() As RendalorOverlay()
        Get
            Return Me.overlayField
        End Get
        Set(ByVal Value As RendalorOverlay())
            Me.overlayField = Value
        End Set
    End Property

    ''' <summary>
    ''' Same layout as Overlays with Note items; renaming the property renames the wrapper element,
    ''' and existing files would then no longer fill it.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Note", IsNullable:=True)> _
    Public Property Notes() As RendalorNote()
        Get
            Return Me.noteField
        End Get
        Set(ByVal Value As RendalorNote())
            Me.noteField = Value
        End Set
    End Property
End Class

''' <summary>
''' Describes one limit: five attributes identify and annotate it, and three child elements,
''' Control, Upper and Lower, each carry their own offset, spacing, mode and list of Point values.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorApplicationPortMeasurementsMeasurementLimitsLimit

    ''' <summary>
    ''' Like every String attribute here, Nothing is left out when writing, so an attribute absent
    ''' on input stays absent on output.
    ''' </summary>
    Private nameField As String

    Private unitField As String

    ''' <summary>
    ''' Byte limits the number attribute to 0 through 255; text such as 256, -1 or 3.5 makes
    ''' Deserialize throw rather than clamp, and because value types are always written, an absent
    ''' attribute reads as 0 and is written back as number="0".
    ''' </summary>
    Private numberField As Byte

    Private stateField As String

    Private commentField As String

    Private controlField As RendalorApplicationPortMeasurementsMeasurementLimitsLimitControl

    Private upperField As RendalorApplicationPortMeasurementsMeasurementLimitsLimitUpper

    Private lowerField As RendalorApplicationPortMeasurementsMeasurementLimitsLimitLower

    ''' <summary>
    ''' Property names double as XML attribute names and are matched case-sensitively; renaming one
    ''' makes it silently stop being read from existing files, since the serializer ignores unknown
    ''' attributes by default.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal Value As String)
            Me.nameField = Value
        End Set
    End Property

    ''' <summary>
    ''' The unit is plain text, so nothing checks it against the limit's values or converts between
    ''' units.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set(ByVal Value As String)
            Me.unitField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property number() As Byte
        Get
            Return Me.numberField
        End Get
        Set(ByVal Value As Byte)
            Me.numberField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal Value As String)
            Me.stateField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property comment() As String
        Get
            Return Me.commentField
        End Get
        Set(ByVal Value As String)
            Me.commentField = Value
        End Set
    End Property

    ''' <summary>
    ''' Control, Upper and Lower are child elements rather than attributes because they hold nested
    ''' data; each is Nothing when its element is missing.
    ''' </summary>
    Public Property Control() As RendalorApplicationPortMeasurementsMeasurementLimitsLimitControl
        Get
            Return Me.controlField
        End Get
        Set(ByVal Value As RendalorApplicationPortMeasurementsMeasurementLimitsLimitControl)
            Me.controlField = Value
        End Set
    End Property

    Public Property Upper() As RendalorApplicationPortMeasurementsMeasurementLimitsLimitUpper
        Get
            Return Me.upperField
        End Get
        Set(ByVal Value As RendalorApplicationPortMeasurementsMeasurementLimitsLimitUpper)
            Me.upperField = Value
        End Set
    End Property

    Public Property Lower() As RendalorApplicationPortMeasurementsMeasurementLimitsLimitLower
        Get
            Return Me.lowerField
        End Get
        Set(ByVal Value As RendalorApplicationPortMeasurementsMeasurementLimitsLimitLower)
            Me.lowerField = Value
        End Set
    End Property
End Class

''' <summary>
''' Control shares offset, spacing, mode and Data with Upper and Lower but adds domain and lacks
''' margin, state and threshold, so it can't be handled as either of them without copying fields
''' across.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorApplicationPortMeasurementsMeasurementLimitsLimitControl

    ''' <summary>
    ''' Same 0 to 255 range and always-written behaviour as the limit's number attribute.
    ''' </summary>
    Private offsetField As Byte

    Private spacingField As String

    Private domainField As String

    Private modeField As String

    ''' <summary>
    ''' Point values stay as raw text and no parsing happens here, so whatever numeric format a
    ''' Point uses is preserved and must be parsed by the caller.
    ''' </summary>
    Private dataField() As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property offset() As Byte
        Get
            Return Me.offsetField
        End Get
        Set(ByVal Value As Byte)
            Me.offsetField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property spacing() As String
        Get
            Return Me.spacingField
        End Get
        Set(ByVal Value As String)
            Me.spacingField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property domain() As String
        Get
            Return Me.domainField
        End Get
        Set(ByVal Value As String)
            Me.domainField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal Value As String)
            Me.modeField = Value
        End Set
    End Property

    ''' <summary>
    ''' Serialized as a Data element wrapping Point elements; for example, three Point children give
    ''' a three-element array, and a nil Point becomes a Nothing entry at its position.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=True)> _
    Public Property Data() As String()
        Get
            Return Me.dataField
        End Get
        Set(ByVal Value As String())
            Me.dataField = Value
        End Set
    End Property
End Class

''' <summary>
''' Upper and Lower declare the same seven members with the same types, yet are separate classes, so
''' code that handles both must be written against each type or copy values between them.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorApplicationPortMeasurementsMeasurementLimitsLimitUpper

    ''' <summary>
    ''' Offset and margin are both Byte, so each accepts only 0 through 255 and is written even when
    ''' never set.
    ''' </summary>
    Private offsetField As Byte

    Private marginField As Byte

    Private spacingField As String

    Private modeField As String

    Private stateField As String

    ''' <summary>
    ''' The threshold is held as text rather than a number, so it is kept verbatim and any
    ''' comparison against it needs the caller's own parsing.
    ''' </summary>
    Private thresholdField As String

    Private dataField() As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property offset() As Byte
        Get
            Return Me.offsetField
        End Get
        Set(ByVal Value As Byte)
            Me.offsetField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property margin() As Byte
        Get
            Return Me.marginField
        End Get
        Set(ByVal Value As Byte)
            Me.marginField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property spacing() As String
        Get
            Return Me.spacingField
        End Get
        Set(ByVal Value As String)
            Me.spacingField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal Value As String)
            Me.modeField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal Value As String)
            Me.stateField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property threshold() As String
        Get
            Return Me.thresholdField
        End Get
        Set(ByVal Value As String)
            Me.thresholdField = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Data and Point layout as in the Control class, with the same handling of nil points.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=True)> _
    Public Property Data() As String()
        Get
            Return Me.dataField
        End Get
        Set(ByVal Value As String())
            Me.dataField = Value
        End Set
    End Property
End Class

''' <summary>
''' Declares the same members as the Upper class, so the same attribute names and Point layout
''' appear on Lower elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorApplicationPortMeasurementsMeasurementLimitsLimitLower

    ''' <summary>
    ''' As in Upper, both Byte fields make Deserialize throw for values below 0 or above 255.
    ''' </summary>
    Private offsetField As Byte

    Private marginField As Byte

    Private spacingField As String

    Private modeField As String

    Private stateField As String

    Private thresholdField As String

    Private dataField() As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property offset() As Byte
        Get
            Return Me.offsetField
        End Get
        Set(ByVal Value As Byte)
            Me.offsetField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property margin() As Byte
        Get
            Return Me.marginField
        End Get
        Set(ByVal Value As Byte)
            Me.marginField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property spacing() As String
        Get
            Return Me.spacingField
        End Get
        Set(ByVal Value As String)
            Me.spacingField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal Value As String)
            Me.modeField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal Value As String)
            Me.stateField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property threshold() As String
        Get
            Return Me.thresholdField
        End Get
        Set(ByVal Value As String)
            Me.thresholdField = Value
        End Set
    End Property

    ''' <summary>
    ''' Point entries keep their XML order, so index i in this array matches the i-th Point under
    ''' Data.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=True)> _
    Public Property Data() As String()
        Get
            Return Me.dataField
        End Get
        Set(ByVal Value As String())
            Me.dataField = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds twelve results as attributes, all typed String, so the serializer stores each exactly as
''' written and does no numeric or culture-dependent conversion; an absent attribute stays Nothing
''' and is omitted again on output.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorApplicationPortMeasurementsMeasurementOBWMeasurementData

    Private percentBandwidthField As String

    ''' <summary>
    ''' The two LimitFail attributes are text too, so a pass or fail value is whatever string the
    ''' file carries, and nothing here turns it into a Boolean.
    ''' </summary>
    Private percentBandwidthLimitFailField As String

    Private percentPowerDownDbField As String

    Private percentStartFrequencyField As String

    Private percentFrequencyErrorField As String

    Private xdbBandwidthLimitFailField As String

    Private powerDensityField As String

    Private percentEndFrequencyField As String

    Private channelPowerField As String

    Private percentMidFrequencyField As String

    Private frequencyErrorField As String

    Private percentPowerDownPercField As String

    ''' <summary>
    ''' Each attribute name is the property name with its exact casing, for example
    ''' percentBandwidth, not PercentBandwidth.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentBandwidth() As String
        Get
            Return Me.percentBandwidthField
        End Get
        Set(ByVal Value As String)
            Me.percentBandwidthField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentBandwidthLimitFail() As String
        Get
            Return Me.percentBandwidthLimitFailField
        End Get
        Set(ByVal Value As String)
            Me.percentBandwidthLimitFailField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentPowerDownDb() As String
        Get
            Return Me.percentPowerDownDbField
        End Get
        Set(ByVal Value As String)
            Me.percentPowerDownDbField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentStartFrequency() As String
        Get
            Return Me.percentStartFrequencyField
        End Get
        Set(ByVal Value As String)
            Me.percentStartFrequencyField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentFrequencyError() As String
        Get
            Return Me.percentFrequencyErrorField
        End Get
        Set(ByVal Value As String)
            Me.percentFrequencyErrorField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property xdbBandwidthLimitFail() As String
        Get
            Return Me.xdbBandwidthLimitFailField
        End Get
        Set(ByVal Value As String)
            Me.xdbBandwidthLimitFailField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property powerDensity() As String
        Get
            Return Me.powerDensityField
        End Get
        Set(ByVal Value As String)
            Me.powerDensityField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentEndFrequency() As String
        Get
            Return Me.percentEndFrequencyField
        End Get
        Set(ByVal Value As String)
            Me.percentEndFrequencyField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property channelPower() As String
        Get
            Return Me.channelPowerField
        End Get
        Set(ByVal Value As String)
            Me.channelPowerField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentMidFrequency() As String
        Get
            Return Me.percentMidFrequencyField
        End Get
        Set(ByVal Value As String)
            Me.percentMidFrequencyField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property frequencyError() As String
        Get
            Return Me.frequencyErrorField
        End Get
        Set(ByVal Value As String)
            Me.frequencyErrorField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property percentPowerDownPerc() As String
        Get
            Return Me.percentPowerDownPercField
        End Get
        Set(ByVal Value As String)
            Me.percentPowerDownPercField = Value
        End Set
    End Property
End Class

Namespace Model6xA

''' <summary>
''' Declared inside Model6xA, so callers must import or qualify that namespace to reach it. It
''' groups nine child elements, each with its own class, held as references that stay Nothing when
''' their element is absent.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorHeader

    ''' <summary>
    ''' Each header field points to a separate small class per element, so every element name is
    ''' tied to exactly one class.
    ''' </summary>
    Private modelField As RendalorHeaderModel

    Private optionsInstalledField As RendalorHeaderOptionsInstalled

    Private externalSerialNumberField As RendalorHeaderExternalSerialNumber

    Private fileFormatVersionField As RendalorHeaderFileFormatVersion

    Private fileTypeField As RendalorHeaderFileType

    Private descriptionField As RendalorHeaderDescription

    Private timeStampField As RendalorHeaderTimeStamp

    Private packageInfoField As RendalorHeaderPackageInfo

    Private gPSField As RendalorHeaderGPS

    ''' <summary>
    ''' The child element name comes from the property name, so this reads an element called Model.
    ''' </summary>
    Public Property Model() As RendalorHeaderModel
        Get
            Return Me.modelField
        End Get
        Set(ByVal Value As RendalorHeaderModel)
            Me.modelField = Value
        End Set
    End Property

    Public Property OptionsInstalled() As RendalorHeaderOptionsInstalled
        Get
            Return Me.optionsInstalledField
        End Get
        Set(ByVal Value As RendalorHeaderOptionsInstalled)
            Me.optionsInstalledField = Value
        End Set
    End Property

    Public Property ExternalSerialNumber() As RendalorHeaderExternalSerialNumber
        Get
            Return Me.externalSerialNumberField
        End Get
        Set(ByVal Value As RendalorHeaderExternalSerialNumber)
            Me.externalSerialNumberField = Value
        End Set
    End Property

    Public Property FileFormatVersion() As RendalorHeaderFileFormatVersion
        Get
            Return Me.fileFormatVersionField
        End Get
        Set(ByVal Value As RendalorHeaderFileFormatVersion)
            Me.fileFormatVersionField = Value
        End Set
    End Property

    Public Property FileType() As RendalorHeaderFileType
        Get
            Return Me.fileTypeField
        End Get
        Set(ByVal Value As RendalorHeaderFileType)
            Me.fileTypeField = Value
        End Set
    End Property

    Public Property Description() As RendalorHeaderDescription
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal Value As RendalorHeaderDescription)
            Me.descriptionField = Value
        End Set
    End Property

    Public Property TimeStamp() As RendalorHeaderTimeStamp
        Get
            Return Me.timeStampField
        End Get
        Set(ByVal Value As RendalorHeaderTimeStamp)
            Me.timeStampField = Value
        End Set
    End Property

    Public Property PackageInfo() As RendalorHeaderPackageInfo
        Get
            Return Me.packageInfoField
        End Get
        Set(ByVal Value As RendalorHeaderPackageInfo)
            Me.packageInfoField = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name GPS is used as is for the element name, so only an element spelled GPS in
    ''' upper case fills it.
    ''' </summary>
    Public Property GPS() As RendalorHeaderGPS
        Get
            Return Me.gPSField
        End Get
        Set(ByVal Value As RendalorHeaderGPS)
            Me.gPSField = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds the header date and time as separate numeric attributes; nothing combines them into a
''' DateTime or checks that they form a real date.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorHeaderTimeStamp

    ''' <summary>
    ''' UShort takes 0 through 65535, so Deserialize fails for a negative year or one above 65535.
    ''' </summary>
    Private yearField As UShort

    ''' <summary>
    ''' Byte fields accept 0 to 255 without calendar checks, so a month of 13 or an hour of 25 is
    ''' stored as given, and building a DateTime from such values throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private monthField As Byte

    Private dayField As Byte

    Private hourField As Byte

    Private minuteField As Byte

    Private secondField As Byte

    Private timezoneField As String

    ''' <summary>
    ''' As value types, all six numeric attributes are written on output even when never set, so an
    ''' unset stamp comes out as year="0" month="0" and so on.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property year() As UShort
        Get
            Return Me.yearField
        End Get
        Set(ByVal Value As UShort)
            Me.yearField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property month() As Byte
        Get
            Return Me.monthField
        End Get
        Set(ByVal Value As Byte)
            Me.monthField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property day() As Byte
        Get
            Return Me.dayField
        End Get
        Set(ByVal Value As Byte)
            Me.dayField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property hour() As Byte
        Get
            Return Me.hourField
        End Get
        Set(ByVal Value As Byte)
            Me.hourField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property minute() As Byte
        Get
            Return Me.minuteField
        End Get
        Set(ByVal Value As Byte)
            Me.minuteField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property second() As Byte
        Get
            Return Me.secondField
        End Get
        Set(ByVal Value As Byte)
            Me.secondField = Value
        End Set
    End Property

    ''' <summary>
    ''' The zone is free text and is never applied to the numeric fields.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property timezone() As String
        Get
            Return Me.timezoneField
        End Get
        Set(ByVal Value As String)
            Me.timezoneField = Value
        End Set
    End Property
End Class

''' <summary>
''' Gathers six GPS child elements into one object, each a reference that is Nothing when its
''' element is absent.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorHeaderGPS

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
        Set(ByVal Value As RendalorHeaderGPSGoodFix)
            Me.goodFixField = Value
        End Set
    End Property

    Public Property Latitude() As RendalorHeaderGPSLatitude
        Get
            Return Me.latitudeField
        End Get
        Set(ByVal Value As RendalorHeaderGPSLatitude)
            Me.latitudeField = Value
        End Set
    End Property

    Public Property Longitude() As RendalorHeaderGPSLongitude
        Get
            Return Me.longitudeField
        End Get
        Set(ByVal Value As RendalorHeaderGPSLongitude)
            Me.longitudeField = Value
        End Set
    End Property

    Public Property Altitude() As RendalorHeaderGPSAltitude
        Get
            Return Me.altitudeField
        End Get
        Set(ByVal Value As RendalorHeaderGPSAltitude)
            Me.altitudeField = Value
        End Set
    End Property

    Public Property TimeStamp() As RendalorHeaderGPSTimeStamp
        Get
            Return Me.timeStampField
        End Get
        Set(ByVal Value As RendalorHeaderGPSTimeStamp)
            Me.timeStampField = Value
        End Set
    End Property

    Public Property SatelliteCount() As RendalorHeaderGPSSatelliteCount
        Get
            Return Me.satelliteCountField
        End Get
        Set(ByVal Value As RendalorHeaderGPSSatelliteCount)
            Me.satelliteCountField = Value
        End Set
    End Property
End Class

''' <summary>
''' Stores the altitude as two text attributes, so the number and its unit are kept together and
''' never parsed.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorHeaderGPSAltitude

    Private valueField As String

    Private unitField As String

    ''' <summary>
    ''' The property is named value and its setter parameter Value; VB names are case-insensitive,
    ''' so inside the setter Value means the parameter, and Me.valueField makes the assignment
    ''' target explicit.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal Value As String)
            Me.valueField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property unit() As String
        Get
            Return Me.unitField
        End Get
        Set(ByVal Value As String)
            Me.unitField = Value
        End Set
    End Property
End Class

''' <summary>
''' Unlike the header TimeStamp, year, month and day are text here while hour, minute and second are
''' SByte, so code reading both stamps has to convert between the two layouts.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RendalorHeaderGPSTimeStamp

    ''' <summary>
    ''' Text date parts are kept exactly as written, including leading zeros such as 07, which a
    ''' numeric field would drop on output.
    ''' </summary>
    Private yearField As String

    Private monthField As String

    Private dayField As String

    ''' <summary>
    ''' SByte allows -128 through 127, so Deserialize accepts a negative hour such as -1 and rejects
    ''' 128 or more.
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
        Set(ByVal Value As String)
            Me.yearField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property month() As String
        Get
            Return Me.monthField
        End Get
        Set(ByVal Value As String)
            Me.monthField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property day() As String
        Get
            Return Me.dayField
        End Get
        Set(ByVal Value As String)
            Me.dayField = Value
        End Set
    End Property

    ''' <summary>
    ''' hour, minute and second are written as attributes even when never assigned, because SByte
    ''' has no null state and the class defines no Specified companion.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property hour() As SByte
        Get
            Return Me.hourField
        End Get
        Set(ByVal Value As SByte)
            Me.hourField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property minute() As SByte
        Get
            Return Me.minuteField
        End Get
        Set(ByVal Value As SByte)
            Me.minuteField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property second() As SByte
        Get
            Return Me.secondField
        End Get
        Set(ByVal Value As SByte)
            Me.secondField = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text like the header stamp's timezone; Nothing leaves the attribute out when writing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property timezone() As String
        Get
            Return Me.timezoneField
        End Get
        Set(ByVal Value As String)
            Me.timezoneField = Value
        End Set
    End Property
End Class

End Namespace
