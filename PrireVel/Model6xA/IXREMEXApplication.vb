' Defines plain data classes that the .NET XmlSerializer maps to and from XML; each holds only
' private backing fields and public properties with no logic, so a value read from a document is
' kept exactly as parsed and written back unchanged. A mode object holds arrays of settings,
' traces, limits and markers plus single channel power, ACPR and OBW elements, a limit holds upper
' and lower boundary objects, and the appendix class groups header elements with overlay and note
' arrays. Properties marked as XML attributes become attributes spelled exactly like the property,
' unmarked ones become child elements, and array properties become a wrapper element with repeated
' item elements. Most readings are stored as strings, so parsing and unit handling fall to the
' callers.
Namespace Model6xA

    ''' <summary>
    ''' Serializable lets runtime serialization copy every private field, DesignerCategory("code")
    ''' makes Visual Studio open the class in the code editor rather than a designer, and
    ''' AnonymousType:=True tells the XML serializer the type has no named schema type of its own
    ''' and is described inline where it is used; the same three attributes sit on every class in
    ''' this namespace.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesMode
        ''' <summary>
        ''' Backing field for the name attribute; when it is Nothing the attribute is left out on
        ''' writing, and a read of an element without the attribute leaves it Nothing.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Each array field here stays Nothing when its wrapper element is absent from the input,
        ''' while an empty wrapper element gives a zero-length array, so code looping over these
        ''' arrays must test for Nothing before reading Length.
        ''' </summary>
        Private settingsField() As RendalorApplicationModesModeSetting

        Private tracesField() As RendalorApplicationModesModeTrace

        ''' <summary>
        ''' Single child objects; each remains Nothing if its element does not appear in the
        ''' document, and a Nothing value is simply not written.
        ''' </summary>
        Private channelPowerField As RendalorApplicationModesModeChannelPower

        Private aCPRField As RendalorApplicationModesModeACPR

        Private oBWField As RendalorApplicationModesModeOBW

        ''' <summary>
        ''' Unlike the other arrays in this class, this one can hold Nothing entries after a read,
        ''' because its property keeps nil items; see Limits.
        ''' </summary>
        Private limitsField() As RendalorApplicationModesModeLimit

        Private markersField() As RendalorApplicationModesModeMarker

        ''' <summary>
        ''' Written as a Settings wrapper element holding one Setting element per array entry.
        ''' IsNullable:=False means a Nothing entry is skipped on writing instead of being emitted
        ''' as a nil element, so positions are not kept across a round trip: an array of three whose
        ''' middle entry is Nothing writes two Setting elements and reads back as a two-element
        ''' array.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
        Public Property Settings() As RendalorApplicationModesModeSetting()
            Get
                ' Returns the stored array itself, not a copy, so changes a caller makes to its
                ' elements show up in this object and in any later serialization.
                Return Me.settingsField
            End Get
            Set(ByVal value As RendalorApplicationModesModeSetting())
                Me.settingsField = value
            End Set
        End Property

        ''' <summary>
        ''' Same wrapper-and-item layout as Settings with Trace as the item element name; Nothing
        ''' entries are likewise dropped on writing, shifting later traces down by one position
        ''' after a round trip.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Trace", IsNullable:=False)> _
        Public Property Traces() As RendalorApplicationModesModeTrace()
            Get
                Return Me.tracesField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTrace())
                Me.tracesField = value
            End Set
        End Property

        ''' <summary>
        ''' Carries no XML attribute, so it is written as a ChannelPower child element whose content
        ''' comes from the members of its own type.
        ''' </summary>
        Public Property ChannelPower() As RendalorApplicationModesModeChannelPower
            Get
                Return Me.channelPowerField
            End Get
            Set(ByVal value As RendalorApplicationModesModeChannelPower)
                Me.channelPowerField = value
            End Set
        End Property

        ''' <summary>
        ''' The element name comes from the property name, so it is ACPR in upper case; renaming the
        ''' property changes the element the serializer looks for, and existing documents would then
        ''' leave this property Nothing.
        ''' </summary>
        Public Property ACPR() As RendalorApplicationModesModeACPR
            Get
                Return Me.aCPRField
            End Get
            Set(ByVal value As RendalorApplicationModesModeACPR)
                Me.aCPRField = value
            End Set
        End Property

        ''' <summary>
        ''' Written and read as an OBW child element; as with the other single elements, a Nothing
        ''' value produces no element at all.
        ''' </summary>
        Public Property OBW() As RendalorApplicationModesModeOBW
            Get
                Return Me.oBWField
            End Get
            Set(ByVal value As RendalorApplicationModesModeOBW)
                Me.oBWField = value
            End Set
        End Property

        ''' <summary>
        ''' IsNullable:=True keeps Nothing entries: each is written as a Limit element marked
        ''' xsi:nil="true" and read back as Nothing in the same position, so consumers must check
        ''' every element, not just the array. Example: {limitA, Nothing} round-trips as a
        ''' two-element array whose second entry is Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Limit", IsNullable:=True)> _
        Public Property Limits() As RendalorApplicationModesModeLimit()
            Get
                Return Me.limitsField
            End Get
            Set(ByVal value As RendalorApplicationModesModeLimit())
                Me.limitsField = value
            End Set
        End Property

        ''' <summary>
        ''' Markers wrapper with one Marker element per entry that is not Nothing; Nothing entries
        ''' vanish on writing as in Settings.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Marker", IsNullable:=False)> _
        Public Property Markers() As RendalorApplicationModesModeMarker()
            Get
                Return Me.markersField
            End Get
            Set(ByVal value As RendalorApplicationModesModeMarker())
                Me.markersField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as an XML attribute named exactly "name" in lower case; Visual Basic ignores
        ''' case but XML does not, so the spelling of this property decides which attribute is
        ''' matched.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One point of a trace, stored entirely as five XML attributes on a single element with no
    ''' child elements.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeTracePoint
        ''' <summary>
        ''' UShort limits id to whole numbers from 0 through 65535; a document value outside that
        ''' range, negative, or not an integer makes the serializer throw instead of storing a
        ''' value.
        ''' </summary>
        Private idField As UShort

        ''' <summary>
        ''' Byte fields accept only whole numbers from 0 to 255 in the XML text, so status="256" or
        ''' status="-1" makes the read fail. A missing attribute leaves 0, which cannot be told
        ''' apart from an explicit 0, and since there is no companion Specified flag the attribute
        ''' is always written, even when it holds 0.
        ''' </summary>
        Private statusField As Byte

        Private staleField As Byte

        ''' <summary>
        ''' The reading and its unit are separate string attributes and no conversion happens here,
        ''' so parsing the number or combining it with the unit is left to the caller.
        ''' </summary>
        Private valueField As String

        Private unitField As String

        ''' <summary>
        ''' Attribute names in this class are the lower-case property names; changing their spelling
        ''' breaks matching against existing documents.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property id() As UShort
            Get
                Return Me.idField
            End Get
            Set(ByVal value As UShort)
                Me.idField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property status() As Byte
            Get
                Return Me.statusField
            End Get
            Set(ByVal value As Byte)
                Me.statusField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property stale() As Byte
            Get
                Return Me.staleField
            End Get
            Set(ByVal value As Byte)
                Me.staleField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                ' Here value refers to the setter parameter, which shadows the property of the
                ' same name, so this line stores the incoming argument rather than calling the
                ' property again.
                Me.valueField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property unit() As String
            Get
                Return Me.unitField
            End Get
            Set(ByVal value As String)
                Me.unitField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Channel power results as four string attributes, power and density plus a limit-fail
    ''' attribute for each, all kept as text without parsing.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeChannelPowerMeasurementData
        Private powerField As String

        Private densityField As String

        ''' <summary>
        ''' The limit-fail values are strings, not Boolean, so whatever text the document holds is
        ''' kept verbatim and interpreting it is up to the caller.
        ''' </summary>
        Private densityLimitFailField As String

        Private powerLimitFailField As String

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property power() As String
            Get
                Return Me.powerField
            End Get
            Set(ByVal value As String)
                Me.powerField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property density() As String
            Get
                Return Me.densityField
            End Get
            Set(ByVal value As String)
                Me.densityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property densityLimitFail() As String
            Get
                Return Me.densityLimitFailField
            End Get
            Set(ByVal value As String)
                Me.densityLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property powerLimitFail() As String
            Get
                Return Me.powerLimitFailField
            End Get
            Set(ByVal value As String)
                Me.powerLimitFailField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Fourteen string attributes: absolute, relative and limit-fail values for lowerAdjacent,
    ''' upperAdjacent, lowerAlternate and upperAlternate, plus main and mainLimitFail; nothing is
    ''' parsed or checked against anything else.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeACPRMeasurementData
        ''' <summary>
        ''' The fields are not grouped by side or kind; XML attributes are unordered, so declaration
        ''' order only sets the order attributes are written in and has no effect on reading, and
        ''' new members can go anywhere.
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
            Set(ByVal value As String)
                Me.upperAlternateAbsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property lowerAdjacentAbs() As String
            Get
                Return Me.lowerAdjacentAbsField
            End Get
            Set(ByVal value As String)
                Me.lowerAdjacentAbsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property upperAlternateRel() As String
            Get
                Return Me.upperAlternateRelField
            End Get
            Set(ByVal value As String)
                Me.upperAlternateRelField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property mainLimitFail() As String
            Get
                Return Me.mainLimitFailField
            End Get
            Set(ByVal value As String)
                Me.mainLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property lowerAdjacentRel() As String
            Get
                Return Me.lowerAdjacentRelField
            End Get
            Set(ByVal value As String)
                Me.lowerAdjacentRelField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property lowerAlternateAbs() As String
            Get
                Return Me.lowerAlternateAbsField
            End Get
            Set(ByVal value As String)
                Me.lowerAlternateAbsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property upperAlternateLimitFail() As String
            Get
                Return Me.upperAlternateLimitFailField
            End Get
            Set(ByVal value As String)
                Me.upperAlternateLimitFailField = value
            End Set
        End Property

        ''' <summary>
        ''' Attribute named main; like every attribute in this class it is matched by exact
        ''' lower-case spelling.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property main() As String
            Get
                Return Me.mainField
            End Get
            Set(ByVal value As String)
                Me.mainField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property upperAdjacentAbs() As String
            Get
                Return Me.upperAdjacentAbsField
            End Get
            Set(ByVal value As String)
                Me.upperAdjacentAbsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property lowerAlternateLimitFail() As String
            Get
                Return Me.lowerAlternateLimitFailField
            End Get
            Set(ByVal value As String)
                Me.lowerAlternateLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property lowerAlternateRel() As String
            Get
                Return Me.lowerAlternateRelField
            End Get
            Set(ByVal value As String)
                Me.lowerAlternateRelField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property upperAdjacentLimitFail() As String
            Get
                Return Me.upperAdjacentLimitFailField
            End Get
            Set(ByVal value As String)
                Me.upperAdjacentLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property lowerAdjacentLimitFail() As String
            Get
                Return Me.lowerAdjacentLimitFailField
            End Get
            Set(ByVal value As String)
                Me.lowerAdjacentLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property upperAdjacentRel() As String
            Get
                Return Me.upperAdjacentRelField
            End Get
            Set(ByVal value As String)
                Me.upperAdjacentRelField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eighteen string attributes: seven with an xdb prefix, eight with a percent prefix, plus
    ''' powerDensity, channelPower and frequencyError; the xdb set has no frequency error attribute,
    ''' so the two prefixed sets are not mirror images.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeOBWMeasurementData
        ''' <summary>
        ''' Every value here is a string, so a frequency or bandwidth keeps whatever formatting and
        ''' precision the document used and must be parsed before any arithmetic.
        ''' </summary>
        Private xdbStartFrequencyField As String

        Private percentBandwidthField As String

        Private percentBandwidthLimitFailField As String

        Private xdbPowerDownPercField As String

        Private percentPowerDownDbField As String

        Private percentStartFrequencyField As String

        Private percentFrequencyErrorField As String

        Private xdbBandwidthLimitFailField As String

        Private powerDensityField As String

        Private xdbMidFrequencyField As String

        Private percentEndFrequencyField As String

        Private xdbEndFrequencyField As String

        Private channelPowerField As String

        Private percentMidFrequencyField As String

        Private frequencyErrorField As String

        Private xdbPowerDownDbField As String

        Private percentPowerDownPercField As String

        Private xdbBandwidthField As String

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbStartFrequency() As String
            Get
                Return Me.xdbStartFrequencyField
            End Get
            Set(ByVal value As String)
                Me.xdbStartFrequencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentBandwidth() As String
            Get
                Return Me.percentBandwidthField
            End Get
            Set(ByVal value As String)
                Me.percentBandwidthField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentBandwidthLimitFail() As String
            Get
                Return Me.percentBandwidthLimitFailField
            End Get
            Set(ByVal value As String)
                Me.percentBandwidthLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbPowerDownPerc() As String
            Get
                Return Me.xdbPowerDownPercField
            End Get
            Set(ByVal value As String)
                Me.xdbPowerDownPercField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentPowerDownDb() As String
            Get
                Return Me.percentPowerDownDbField
            End Get
            Set(ByVal value As String)
                Me.percentPowerDownDbField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentStartFrequency() As String
            Get
                Return Me.percentStartFrequencyField
            End Get
            Set(ByVal value As String)
                Me.percentStartFrequencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentFrequencyError() As String
            Get
                Return Me.percentFrequencyErrorField
            End Get
            Set(ByVal value As String)
                Me.percentFrequencyErrorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbBandwidthLimitFail() As String
            Get
                Return Me.xdbBandwidthLimitFailField
            End Get
            Set(ByVal value As String)
                Me.xdbBandwidthLimitFailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property powerDensity() As String
            Get
                Return Me.powerDensityField
            End Get
            Set(ByVal value As String)
                Me.powerDensityField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbMidFrequency() As String
            Get
                Return Me.xdbMidFrequencyField
            End Get
            Set(ByVal value As String)
                Me.xdbMidFrequencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentEndFrequency() As String
            Get
                Return Me.percentEndFrequencyField
            End Get
            Set(ByVal value As String)
                Me.percentEndFrequencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbEndFrequency() As String
            Get
                Return Me.xdbEndFrequencyField
            End Get
            Set(ByVal value As String)
                Me.xdbEndFrequencyField = value
            End Set
        End Property

        ''' <summary>
        ''' This lower-case channelPower is a plain string attribute and is separate from the
        ''' ChannelPower element on the mode object; only the exact spelling tells the serializer
        ''' which one is meant.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property channelPower() As String
            Get
                Return Me.channelPowerField
            End Get
            Set(ByVal value As String)
                Me.channelPowerField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentMidFrequency() As String
            Get
                Return Me.percentMidFrequencyField
            End Get
            Set(ByVal value As String)
                Me.percentMidFrequencyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property frequencyError() As String
            Get
                Return Me.frequencyErrorField
            End Get
            Set(ByVal value As String)
                Me.frequencyErrorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbPowerDownDb() As String
            Get
                Return Me.xdbPowerDownDbField
            End Get
            Set(ByVal value As String)
                Me.xdbPowerDownDbField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property percentPowerDownPerc() As String
            Get
                Return Me.percentPowerDownPercField
            End Get
            Set(ByVal value As String)
                Me.percentPowerDownPercField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property xdbBandwidth() As String
            Get
                Return Me.xdbBandwidthField
            End Get
            Set(ByVal value As String)
                Me.xdbBandwidthField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A limit entry: name, state, check, comment, number and unit attributes plus Control, Upper
    ''' and Lower child elements. Upper and Lower have identical members but are separate types
    ''' sharing no base, so one cannot be assigned to the other without copying each member.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeLimit
        Private nameField As String

        Private stateField As String

        ''' <summary>
        ''' check and number are Byte attributes, so reading accepts only 0 to 255, and both are
        ''' always written, including 0, because nothing marks them as unset.
        ''' </summary>
        Private checkField As Byte

        Private commentField As String

        Private numberField As Byte

        Private unitField As String

        ''' <summary>
        ''' Child objects that each stay Nothing when their element is absent, so a limit read from
        ''' XML may have an upper boundary with no lower one, or neither.
        ''' </summary>
        Private controlField As RendalorApplicationModesModeLimitControl

        Private upperField As RendalorApplicationModesModeLimitUpper

        Private lowerField As RendalorApplicationModesModeLimitLower

        ''' <summary>
        ''' Written as a Control element; the serializer emits child elements in the order the
        ''' properties are declared, so Control comes before Upper and Lower in the output.
        ''' </summary>
        Public Property Control() As RendalorApplicationModesModeLimitControl
            Get
                Return Me.controlField
            End Get
            Set(ByVal value As RendalorApplicationModesModeLimitControl)
                Me.controlField = value
            End Set
        End Property

        Public Property Upper() As RendalorApplicationModesModeLimitUpper
            Get
                Return Me.upperField
            End Get
            Set(ByVal value As RendalorApplicationModesModeLimitUpper)
                Me.upperField = value
            End Set
        End Property

        Public Property Lower() As RendalorApplicationModesModeLimitLower
            Get
                Return Me.lowerField
            End Get
            Set(ByVal value As RendalorApplicationModesModeLimitLower)
                Me.lowerField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property state() As String
            Get
                Return Me.stateField
            End Get
            Set(ByVal value As String)
                Me.stateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property check() As Byte
            Get
                Return Me.checkField
            End Get
            Set(ByVal value As Byte)
                Me.checkField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set(ByVal value As String)
                Me.commentField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property number() As Byte
            Get
                Return Me.numberField
            End Get
            Set(ByVal value As Byte)
                Me.numberField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property unit() As String
            Get
                Return Me.unitField
            End Get
            Set(ByVal value As String)
                Me.unitField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Upper boundary of a limit: a list of point strings plus threshold, state, mode and spacing
    ''' string attributes and Byte offset and margin attributes.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeLimitUpper
        ''' <summary>
        ''' Point values are held as raw strings in document order; no parsing or sorting is done,
        ''' so the order in the XML is the order callers see.
        ''' </summary>
        Private dataField() As String

        Private thresholdField As String

        Private stateField As String

        ''' <summary>
        ''' offset and margin are Byte, so negative values cannot be represented: offset="-3" or
        ''' offset="300" in a document makes the read throw, while any whole number from 0 to 255 is
        ''' accepted.
        ''' </summary>
        Private offsetField As Byte

        Private modeField As String

        Private spacingField As String

        Private marginField As Byte

        ''' <summary>
        ''' Written as a Data wrapper with one Point element per string; with IsNullable:=False a
        ''' Nothing string is skipped on writing, so a later point moves down one position after a
        ''' round trip.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=False)> _
        Public Property Data() As String()
            Get
                Return Me.dataField
            End Get
            Set(ByVal value As String())
                Me.dataField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property threshold() As String
            Get
                Return Me.thresholdField
            End Get
            Set(ByVal value As String)
                Me.thresholdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property state() As String
            Get
                Return Me.stateField
            End Get
            Set(ByVal value As String)
                Me.stateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property offset() As Byte
            Get
                Return Me.offsetField
            End Get
            Set(ByVal value As Byte)
                Me.offsetField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property mode() As String
            Get
                Return Me.modeField
            End Get
            Set(ByVal value As String)
                Me.modeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property spacing() As String
            Get
                Return Me.spacingField
            End Get
            Set(ByVal value As String)
                Me.spacingField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property margin() As Byte
            Get
                Return Me.marginField
            End Get
            Set(ByVal value As Byte)
                Me.marginField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same members and XML layout as the upper class, attribute for attribute; because the two
    ''' share no base type, a change to one is not picked up by the other.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeLimitLower
        Private dataField() As String

        Private thresholdField As String

        Private stateField As String

        Private offsetField As Byte

        Private modeField As String

        Private spacingField As String

        Private marginField As Byte

        ''' <summary>
        ''' Point items as in the upper class: one Point element per string, with Nothing entries
        ''' dropped on writing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=False)> _
        Public Property Data() As String()
            Get
                Return Me.dataField
            End Get
            Set(ByVal value As String())
                Me.dataField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property threshold() As String
            Get
                Return Me.thresholdField
            End Get
            Set(ByVal value As String)
                Me.thresholdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property state() As String
            Get
                Return Me.stateField
            End Get
            Set(ByVal value As String)
                Me.stateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property offset() As Byte
            Get
                Return Me.offsetField
            End Get
            Set(ByVal value As Byte)
                Me.offsetField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property mode() As String
            Get
                Return Me.modeField
            End Get
            Set(ByVal value As String)
                Me.modeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property spacing() As String
            Get
                Return Me.spacingField
            End Get
            Set(ByVal value As String)
                Me.spacingField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property margin() As Byte
            Get
                Return Me.marginField
            End Get
            Set(ByVal value As Byte)
                Me.marginField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Header elements for operator, tower, title and subtitle as single child objects, with
    ''' overlays and notes as arrays; any of them is Nothing when the document lacks the element.
    ''' </summary>
    <System.Serializable(), _
    System.ComponentModel.DesignerCategory("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorAppendix
        Private operatorField As RendalorOperator

        Private towerField As RendalorTower

        Private titleField As RendalorTitle

        Private subtitleField As RendalorSubTitle

        ''' <summary>
        ''' The fields are named in the singular while the properties are plural; only the property
        ''' names, Overlays and Notes, reach the XML as wrapper element names.
        ''' </summary>
        Private overlayField() As RendalorOverlay

        Private noteField() As RendalorNote

        ''' <summary>
        ''' Operator is a reserved word in Visual Basic, so the brackets are needed to use it as a
        ''' property name; the element is still written and read as Operator.
        ''' </summary>
        Public Property [Operator]() As RendalorOperator
            Get
                Return Me.operatorField
            End Get
            Set(ByVal value As RendalorOperator)
                Me.operatorField = value
            End Set
        End Property

        Public Property Tower() As RendalorTower
            Get
                Return Me.towerField
            End Get
            Set(ByVal value As RendalorTower)
                Me.towerField = value
            End Set
        End Property

        Public Property Title() As RendalorTitle
            Get
                Return Me.titleField
            End Get
            Set(ByVal value As RendalorTitle)
                Me.titleField = value
            End Set
        End Property

        ''' <summary>
        ''' The property is spelled SubTitle with a capital T and that spelling becomes the element
        ''' name; the backing field's different casing has no effect on the XML.
        ''' </summary>
        Public Property SubTitle() As RendalorSubTitle
            Get
                Return Me.subtitleField
            End Get
            Set(ByVal value As RendalorSubTitle)
                Me.subtitleField = value
            End Set
        End Property

        ''' <summary>
        ''' IsNullable:=True keeps Nothing entries as nil Overlay elements, so the array read back
        ''' can contain Nothing items and must be checked element by element: three overlays with
        ''' the last one Nothing read back as three entries, the last still Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Overlay", IsNullable:=True)> _
        Public Property Overlays() As RendalorOverlay()
            Get
                Return Me.overlayField
            End Get
            Set(ByVal value As RendalorOverlay())
                Me.overlayField = value
            End Set
        End Property

        ''' <summary>
        ''' Notes follow the same nil-preserving rule as Overlays, so Note entries may be Nothing
        ''' after a read and positions are kept across a round trip.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Note", IsNullable:=True)> _
        Public Property Notes() As RendalorNote()
            Get
                Return Me.noteField
            End Get
            Set(ByVal value As RendalorNote())
                Me.noteField = value
            End Set
        End Property
    End Class
End Namespace
