' Header and GPS elements that carry one value attribute, as Model does, e.g. <FileType value="..." />.
' The FMSpa and Model6xA headers use these classes too.

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderFileFormatVersion
    ''' <summary>
    ''' The version is kept as text, so any format the file uses is stored without parsing.
    ''' </summary>
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderFileType
    ''' <summary>
    ''' Each class here maps one element with a single value attribute; the element name comes from
    ''' the property that holds it.
    ''' </summary>
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderDescription
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderPackageInfo
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderGPSGoodFix
    ''' <summary>
    ''' The fix flag is a string rather than a Boolean, so whatever text the file carries is read
    ''' and written back as it is.
    ''' </summary>
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderGPSLatitude
    ''' <summary>
    ''' Latitude stays a string, so its digits and sign are kept exactly and no number conversion
    ''' can fail.
    ''' </summary>
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderGPSLongitude
    ''' <summary>
    ''' Longitude is stored the same way as latitude, as unparsed text.
    ''' </summary>
    <XmlAttribute()> Public Property value As String
End Class

<Serializable(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class RendalorHeaderGPSSatelliteCount
    ''' <summary>
    ''' The satellite count is a string too, so a non-numeric value still reads without error.
    ''' </summary>
    <XmlAttribute()> Public Property value As String
End Class
