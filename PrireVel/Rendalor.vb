' Declares the classes that XmlSerializer maps to and from an XML document whose root element is
' Rendalor, with Header, System, Application and Appendix sections. Each class is a plain holder:
' every public property is backed by a private field and becomes a child element named after the
' property. The small header classes each store one string, written as an attribute named value.
' Nothing here validates values or fills in defaults, so whatever a caller sets, or the serializer
' reads, is kept as it is.
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' For deserialization to match, the document root must be an element named Rendalor with no
''' namespace.
''' </summary>
<SerializableAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True), _
 XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class Rendalor
    
    ''' <summary>
    ''' A section left Nothing produces no element when serialized and stays Nothing when its
    ''' element is missing on read, so callers must check each section before using it.
    ''' </summary>
    Private headerField As RendalorHeader
    
    Private systemField As RendalorSystem

    Private applicationField As RendalorApplication

    Private appendixField As RendalorAppendix
    
    Public Property Header() As RendalorHeader
        Get
            Return Me.headerField
        End Get
        Set
            Me.headerField = Value
        End Set
    End Property
    
    Public Property System() As RendalorSystem
        Get
            Return Me.systemField
        End Get
        Set
            Me.systemField = Value
        End Set
    End Property
    
    Public Property Application() As RendalorApplication
        Get
            Return Me.applicationField
        End Get
        Set
            Me.applicationField = Value
        End Set
    End Property
    
    Public Property Appendix() As RendalorAppendix
        Get
            Return Me.appendixField
        End Get
        Set
            Me.appendixField = Value
        End Set
    End Property
End Class

''' <summary>
''' AnonymousType keeps this class from being exposed as a named schema type; it appears only as the
''' Header element inside Rendalor.
''' </summary>
<SerializableAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeader
    
    ''' <summary>
    ''' Each header entry is its own wrapper class rather than a String, so its text is written as
    ''' the value attribute of the matching child element.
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
    
    Public Property Model() As RendalorHeaderModel
        Get
            Return Me.modelField
        End Get
        Set
            Me.modelField = Value
        End Set
    End Property
    
    Public Property OptionsInstalled() As RendalorHeaderOptionsInstalled
        Get
            Return Me.optionsInstalledField
        End Get
        Set
            Me.optionsInstalledField = Value
        End Set
    End Property
    
    Public Property ExternalSerialNumber() As RendalorHeaderExternalSerialNumber
        Get
            Return Me.externalSerialNumberField
        End Get
        Set
            Me.externalSerialNumberField = Value
        End Set
    End Property
    
    Public Property FileFormatVersion() As RendalorHeaderFileFormatVersion
        Get
            Return Me.fileFormatVersionField
        End Get
        Set
            Me.fileFormatVersionField = Value
        End Set
    End Property
    
    Public Property FileType() As RendalorHeaderFileType
        Get
            Return Me.fileTypeField
        End Get
        Set
            Me.fileTypeField = Value
        End Set
    End Property
    
    Public Property Description() As RendalorHeaderDescription
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = Value
        End Set
    End Property
    
    Public Property TimeStamp() As RendalorHeaderTimeStamp
        Get
            Return Me.timeStampField
        End Get
        Set
            Me.timeStampField = Value
        End Set
    End Property
    
    Public Property PackageInfo() As RendalorHeaderPackageInfo
        Get
            Return Me.packageInfoField
        End Get
        Set
            Me.packageInfoField = Value
        End Set
    End Property

    Public Property GPS() As RendalorHeaderGPS
        Get
            Return Me.gPSField
        End Get
        Set
            Me.gPSField = Value
        End Set
    End Property

End Class

<SerializableAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderModel

    Private valueField As String

    ''' <summary>
    ''' Serialized as an XML attribute named value, and XML names are case-sensitive; leaving it
    ''' Nothing omits the attribute.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = Value
        End Set
    End Property
End Class

<SerializableAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderOptionsInstalled

    Private valueField As String

    ''' <summary>
    ''' Same single value attribute as the model entry, holding the options text as one string.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = Value
        End Set
    End Property
End Class

<SerializableAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class RendalorHeaderExternalSerialNumber

    Private valueField As String

    ''' <summary>
    ''' Same single value attribute pattern; the serial number is kept as text, so no numeric format
    ''' is imposed.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = Value
        End Set
    End Property
End Class
