' Items of the Appendix (RendalorAppendix in RendalorElements.vb): operator and tower carry a name,
' title, subtitle and notes a value, overlays an id, a shown state and the overlay file name.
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
    <XmlAttribute()> Public Property id As String
    <XmlAttribute()> Public Property state As String
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorNote
    <XmlAttribute()> Public Property value As String
End Class
