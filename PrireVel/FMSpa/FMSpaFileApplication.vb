' Defines the XmlSerializer object model for one mode block of the application section. A Mode
' element carries settings, trace collections, optional measurement sections, limits, markers and
' a name attribute, and the Trace, point and time-domain trace types sit beneath it. Each class
' only holds data in private fields behind get/set properties. While reading, XmlSerializer
' creates each instance through the implicit parameterless constructor and fills it through the
' setters; while writing, it reads the getters. Child elements map to properties by name, arrays
' are wrapped in a plural element, and point values are XML attributes, so the property names and
' their declaration order define the file layout.
Namespace FMSpa
    ''' <summary>
    ''' AnonymousType means the class has no named schema type of its own, and the element name
    ''' comes from the property that holds it. DesignerCategory("code") keeps Visual Studio from
    ''' opening the class in a designer. Serializable allows runtime serialization, which also
    ''' requires every field type to be serializable.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesMode
        ''' <summary>
        ''' Holds the items of the Settings wrapper element. It is Nothing when the file has no
        ''' Settings element, so code that loops over it checks for Nothing first.
        ''' </summary>
        Private settingsField() As RendalorApplicationModesModeSetting

        Private traceHistoryField As RendalorApplicationModesModeTraceHistory

        Private tracesField() As RendalorApplicationModesModeTrace

        ''' <summary>
        ''' A single optional child like this one stays Nothing when its element is absent, because
        ''' no default instance is created. The same holds for every non-array section field that
        ''' follows.
        ''' </summary>
        Private timeDomainTraceField As RendalorApplicationModesModeTimeDomainTrace

        Private channelPowerField As RendalorApplicationModesModeChannelPower

        Private aCPRField As RendalorApplicationModesModeACPR

        Private oBWField As RendalorApplicationModesModeOBW

        Private sEMField As RendalorApplicationModesModeSEM

        Private interFindField As RendalorApplicationModesModeInterFind

        Private iqCaptureField As RendalorApplicationModesModeIqCapture

        Private emfField As RendalorApplicationModesModeEmf

        Private amfmField As RendalorApplicationModesModeAmfm

        Private recordPlaybackField As RendalorApplicationModesModeRecordPlayback

        Private cINTField As RendalorApplicationModesModeCINT

        Private bPOWERField As RendalorApplicationModesModeBPOWER

        Private tHDField As RendalorApplicationModesModeTHD

        Private limitsField() As RendalorApplicationModesModeLimit

        Private markersField() As RendalorApplicationModesModeMarker

        Private nameField As String

        ''' <summary>
        ''' Writes one Settings element holding a Setting element for each array entry. Because
        ''' IsNullable is False, a Nothing entry is skipped rather than written with xsi:nil. An
        ''' array of three with a Nothing in the middle therefore reads back as two entries, and a
        ''' Nothing array leaves out the wrapper entirely.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
        Public Property Settings() As RendalorApplicationModesModeSetting()
            Get
                Return Me.settingsField
            End Get
            Set(ByVal value As RendalorApplicationModesModeSetting())
                Me.settingsField = value
            End Set
        End Property

        Public Property TraceHistory() As RendalorApplicationModesModeTraceHistory
            Get
                Return Me.traceHistoryField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTraceHistory)
                Me.traceHistoryField = value
            End Set
        End Property

        ''' <summary>
        ''' Traces are written in array order, each with its own name attribute. Nothing here checks
        ''' that names are unique, so two Trace entries can share a name.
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

        Public Property TimeDomainTrace() As RendalorApplicationModesModeTimeDomainTrace
            Get
                Return Me.timeDomainTraceField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTimeDomainTrace)
                Me.timeDomainTraceField = value
            End Set
        End Property

        Public Property ChannelPower() As RendalorApplicationModesModeChannelPower
            Get
                Return Me.channelPowerField
            End Get
            Set(ByVal value As RendalorApplicationModesModeChannelPower)
                Me.channelPowerField = value
            End Set
        End Property

        ''' <summary>
        ''' Element names come from property names, and matching is case-sensitive. Renaming ACPR to
        ''' Acpr would make the serializer look for an Acpr element and leave this property Nothing
        ''' for files that contain ACPR.
        ''' </summary>
        Public Property ACPR() As RendalorApplicationModesModeACPR
            Get
                Return Me.aCPRField
            End Get
            Set(ByVal value As RendalorApplicationModesModeACPR)
                Me.aCPRField = value
            End Set
        End Property

        Public Property OBW() As RendalorApplicationModesModeOBW
            Get
                Return Me.oBWField
            End Get
            Set(ByVal value As RendalorApplicationModesModeOBW)
                Me.oBWField = value
            End Set
        End Property

        Public Property SEM() As RendalorApplicationModesModeSEM
            Get
                Return Me.sEMField
            End Get
            Set(ByVal value As RendalorApplicationModesModeSEM)
                Me.sEMField = value
            End Set
        End Property

        Public Property InterFind() As RendalorApplicationModesModeInterFind
            Get
                Return Me.interFindField
            End Get
            Set(ByVal value As RendalorApplicationModesModeInterFind)
                Me.interFindField = value
            End Set
        End Property

        Public Property IqCapture() As RendalorApplicationModesModeIqCapture
            Get
                Return Me.iqCaptureField
            End Get
            Set(ByVal value As RendalorApplicationModesModeIqCapture)
                Me.iqCaptureField = value
            End Set
        End Property

        Public Property Emf() As RendalorApplicationModesModeEmf
            Get
                Return Me.emfField
            End Get
            Set(ByVal value As RendalorApplicationModesModeEmf)
                Me.emfField = value
            End Set
        End Property

        Public Property Amfm() As RendalorApplicationModesModeAmfm
            Get
                Return Me.amfmField
            End Get
            Set(ByVal value As RendalorApplicationModesModeAmfm)
                Me.amfmField = value
            End Set
        End Property

        Public Property RecordPlayback() As RendalorApplicationModesModeRecordPlayback
            Get
                Return Me.recordPlaybackField
            End Get
            Set(ByVal value As RendalorApplicationModesModeRecordPlayback)
                Me.recordPlaybackField = value
            End Set
        End Property

        ''' <summary>
        ''' The brackets are needed because CInt is a Visual Basic keyword and names are
        ''' case-insensitive. They only escape the identifier, so the XML element is still named
        ''' CINT.
        ''' </summary>
        Public Property [CINT]() As RendalorApplicationModesModeCINT
            Get
                Return Me.cINTField
            End Get
            Set(ByVal value As RendalorApplicationModesModeCINT)
                Me.cINTField = value
            End Set
        End Property

        Public Property BPOWER() As RendalorApplicationModesModeBPOWER
            Get
                Return Me.bPOWERField
            End Get
            Set(ByVal value As RendalorApplicationModesModeBPOWER)
                Me.bPOWERField = value
            End Set
        End Property

        Public Property THD() As RendalorApplicationModesModeTHD
            Get
                Return Me.tHDField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTHD)
                Me.tHDField = value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same wrapper rule as Settings: a Limits element with Limit children, and
        ''' Nothing entries are skipped when writing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Limit", IsNullable:=False)> _
        Public Property Limits() As RendalorApplicationModesModeLimit()
            Get
                Return Me.limitsField
            End Get
            Set(ByVal value As RendalorApplicationModesModeLimit())
                Me.limitsField = value
            End Set
        End Property

        ''' <summary>
        ''' Markers are read as a Markers wrapper with Marker children. A missing wrapper leaves
        ''' this property Nothing, not an empty array.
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
        ''' Read from the Mode element's own attribute, not from a child element. The lowercase
        ''' property name is the attribute name, so renaming it to Name would stop it matching
        ''' name="..." and leave it Nothing.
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
    ''' A Trace holds its settings, the measured points under TraceData, and further points under
    ''' NormalizationData. Both arrays use Point items, so the wrapper element decides which point
    ''' class each Point becomes.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeTrace
        Private settingsField() As RendalorApplicationModesModeTraceSetting

        ''' <summary>
        ''' Stays Nothing when the TraceData element is missing. Points keep their file order here,
        ''' and their id attributes are not checked for order or duplicates.
        ''' </summary>
        Private traceDataField() As RendalorApplicationModesModeTracePoint

        Private normalizationDataField() As RendalorApplicationModesModeTracePoint1

        Private nameField As String

        <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
        Public Property Settings() As RendalorApplicationModesModeTraceSetting()
            Get
                Return Me.settingsField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTraceSetting())
                Me.settingsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=False)> _
        Public Property TraceData() As RendalorApplicationModesModeTracePoint()
            Get
                Return Me.traceDataField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTracePoint())
                Me.traceDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same Point item name as TraceData but deserializes into TracePoint1. Nothing
        ''' here requires this array to match TraceData in length or in ids.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=False)> _
        Public Property NormalizationData() As RendalorApplicationModesModeTracePoint1()
            Get
                Return Me.normalizationDataField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTracePoint1())
                Me.normalizationDataField = value
            End Set
        End Property

        ''' <summary>
        ''' The Trace's own name attribute, separate from the Mode's name. It is Nothing when the
        ''' attribute is absent.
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
    ''' One Point element whose data sits entirely in attributes. XmlSerializer parses the numeric
    ''' attributes strictly: a value that does not fit its property type makes Deserialize throw
    ''' InvalidOperationException for the whole file, while an absent attribute leaves the field at
    ''' 0.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeTracePoint
        Private unitField As String

        ''' <summary>
        ''' A UShort, so ids run from 0 to 65535. id="70000" or id="-1" fails the whole read.
        ''' </summary>
        Private idField As UShort

        ''' <summary>
        ''' A Byte holding 0 to 255. After reading, a missing status attribute and status="0" cannot
        ''' be told apart.
        ''' </summary>
        Private statusField As Byte

        ''' <summary>
        ''' Kept as text and never parsed here, so any string loads, including an empty one. Callers
        ''' convert it themselves alongside the separate unit string.
        ''' </summary>
        Private valueField As String

        ''' <summary>
        ''' Also a Byte, so stale="true" throws during Deserialize. Only integer text such as "0" or
        ''' "1" within 0 to 255 parses.
        ''' </summary>
        Private staleField As Byte

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property unit() As String
            Get
                Return Me.unitField
            End Get
            Set(ByVal value As String)
                Me.unitField = value
            End Set
        End Property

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
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                ' Inside this setter the identifier value binds to the parameter, not to the
                ' property of the same name, because Visual Basic names are case-insensitive and
                ' the parameter shadows the member. The line therefore stores the incoming text.
                Me.valueField = value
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
    End Class

    ''' <summary>
    ''' Same attributes and rules as RendalorApplicationModesModeTracePoint, but a separate type. An
    ''' attribute added to one is not read into the other, so the two are changed together.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeTracePoint1
        ''' <summary>
        ''' Mirrors TracePoint exactly: id takes 0 to 65535, status and stale take 0 to 255, and an
        ''' out-of-range attribute fails the whole read.
        ''' </summary>
        Private unitField As String

        Private idField As UShort

        Private statusField As Byte

        Private valueField As String

        Private staleField As Byte

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property unit() As String
            Get
                Return Me.unitField
            End Get
            Set(ByVal value As String)
                Me.unitField = value
            End Set
        End Property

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
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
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
    End Class

    ''' <summary>
    ''' Unlike Trace, it has no name attribute, and Mode holds at most one of it rather than an
    ''' array. Its Point items deserialize into a separate time-domain point class.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class RendalorApplicationModesModeTimeDomainTrace
        Private settingsField() As RendalorApplicationModesModeTimeDomainTraceSetting

        Private traceDataField() As RendalorApplicationModesModeTimeDomainTracePoint

        <System.Xml.Serialization.XmlArrayItemAttribute("Setting", IsNullable:=False)> _
        Public Property Settings() As RendalorApplicationModesModeTimeDomainTraceSetting()
            Get
                Return Me.settingsField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTimeDomainTraceSetting())
                Me.settingsField = value
            End Set
        End Property

        ''' <summary>
        ''' Its Point children become TimeDomainTracePoint objects. The property stays Nothing when
        ''' the TraceData element is absent under TimeDomainTrace.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Point", IsNullable:=False)> _
        Public Property TraceData() As RendalorApplicationModesModeTimeDomainTracePoint()
            Get
                Return Me.traceDataField
            End Get
            Set(ByVal value As RendalorApplicationModesModeTimeDomainTracePoint())
                Me.traceDataField = value
            End Set
        End Property
    End Class

End Namespace
