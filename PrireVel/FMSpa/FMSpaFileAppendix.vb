' Appendix of the FMSpa file and its items, shaped as the root namespace's (RendalorElements.vb,
' AppendixClasses.vb).
Namespace FMSpa
    ''' <summary>
    ''' The element layout matches the root-namespace Appendix, but these are separate types in
    ''' FMSpa. Objects of one cannot be assigned to properties of the other.
    ''' </summary>
    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorAppendix
        ''' <summary>
        ''' The brackets escape the Visual Basic keyword, and the element is still written as
        ''' Operator.
        ''' </summary>
        Public Property [Operator] As RendalorOperator
        Public Property Tower As RendalorTower
        Public Property Title As RendalorTitle
        Public Property SubTitle As RendalorSubTitle
        ''' <summary>
        ''' With IsNullable True, a Nothing entry is written as an Overlay element marked xsi:nil
        ''' instead of being dropped. The number of entries therefore survives a write, and the nil
        ''' entry reads back as Nothing.
        ''' </summary>
        <XmlArrayItem("Overlay", IsNullable:=True)>
        Public Property Overlays As RendalorOverlay()
        ''' <summary>
        ''' Notes follow the same nil rule as Overlays, so an empty slot in the array keeps its
        ''' place in the file.
        ''' </summary>
        <XmlArrayItem("Note", IsNullable:=True)>
        Public Property Notes As RendalorNote()
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorOperator
        <XmlAttribute()> Public Property name As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorTower
        <XmlAttribute()> Public Property name As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorTitle
        <XmlAttribute()> Public Property value As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorSubTitle
        <XmlAttribute()> Public Property value As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorOverlay
        ''' <summary>
        ''' id, state and value are all kept as unparsed strings, so no conversion can fail while
        ''' the Appendix is read.
        ''' </summary>
        <XmlAttribute()> Public Property id As String
        <XmlAttribute()> Public Property state As String
        <XmlAttribute()> Public Property value As String
    End Class

    <Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
    Public Class RendalorNote
        <XmlAttribute()> Public Property value As String
    End Class
End Namespace
