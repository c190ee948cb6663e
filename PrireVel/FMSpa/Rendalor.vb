' Defines the root object that XmlSerializer produces from a Rendalor document. It holds the
' header, system, application, checksum and appendix sections. Each section is read from a child
' element of the same name and left Nothing when that element is missing. The Header property
' leads to the RendalorHeader classes, and the application section leads down to the mode and
' trace classes.
Imports System.Xml.Serialization

Namespace FMSpa
    ''' <summary>
    ''' The root element must be Rendalor in no namespace, or Deserialize throws. XmlSerializer also
    ''' needs the implicit public parameterless constructor, so adding a constructor that takes
    ''' arguments means adding an empty one too.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
    System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class Rendalor
        Private headerField As RendalorHeader

        Private systemField As RendalorSystem

        Private applicationField As RendalorApplication

        ''' <summary>
        ''' Only stored. Nothing here computes the checksum or verifies it against the other
        ''' sections.
        ''' </summary>
        Private checksumField As RendalorChecksum

        Private appendixField As RendalorAppendix

        Public Property Header() As RendalorHeader
            Get
                Return Me.headerField
            End Get
            Set(ByVal value As RendalorHeader)
                Me.headerField = value
            End Set
        End Property

        ''' <summary>
        ''' Inside this class, a name beginning with System binds to this property before the System
        ''' namespace. Framework types referenced in the class body therefore need Global.System.
        ''' </summary>
        Public Property System() As RendalorSystem
            Get
                Return Me.systemField
            End Get
            Set(ByVal value As RendalorSystem)
                Me.systemField = value
            End Set
        End Property

        Public Property Application() As RendalorApplication
            Get
                Return Me.applicationField
            End Get
            Set(ByVal value As RendalorApplication)
                Me.applicationField = value
            End Set
        End Property

        Public Property Checksum() As RendalorChecksum
            Get
                Return Me.checksumField
            End Get
            Set(ByVal value As RendalorChecksum)
                Me.checksumField = value
            End Set
        End Property

        Public Property Appendix() As RendalorAppendix
            Get
                Return Me.appendixField
            End Get
            Set(ByVal value As RendalorAppendix)
                Me.appendixField = value
            End Set
        End Property
    End Class
End Namespace
