' Declares the classes XmlSerializer maps onto the trace-limit part of an application mode. A
' TraceLimits holds repeated Limit elements and a domain attribute. Each Limit holds repeated
' LimitLineControl elements and a graph attribute. Each LimitLineControl holds repeated Lines
' elements and several text attributes. A Line carries decimal start and stop Y values and a byte
' id. Every property only stores and returns its backing field, so all parsing and type checking
' happens inside the serializer.
Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace RaptorCAA

''' <summary>
''' AnonymousType:=true maps the class to an unnamed schema type, so its XML element name comes from
''' the property that holds it, not from the class name.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class RendalorApplicationModesModeTraceLimits
    Inherits Object
    
    Private limitField() As RendalorApplicationModesModeTraceLimitsLimit
    
    Private domainField As String
    
    ''' <summary>
    ''' XmlElement on an array property reads each &lt;Limit&gt; child as one array item, laid out
    ''' directly under the parent with no wrapping list element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Limit")>  _
    Public Property Limit() As RendalorApplicationModesModeTraceLimitsLimit()
        Get
            Return Me.limitField
        End Get
        Set
            Me.limitField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Read from an XML attribute; when the attribute is absent, the string stays Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property domain() As String
        Get
            Return Me.domainField
        End Get
        Set
            Me.domainField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class RendalorApplicationModesModeTraceLimitsLimit
    Inherits Object
    
    Private limitLineControlField() As RendalorApplicationModesModeTraceLimitsLimitLimitLineControl
    
    Private graphField As String
    
    ''' <summary>
    ''' Same flat layout as Limit: every &lt;LimitLineControl&gt; child becomes one item of this
    ''' array.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LimitLineControl")>  _
    Public Property LimitLineControl() As RendalorApplicationModesModeTraceLimitsLimitLimitLineControl()
        Get
            Return Me.limitLineControlField
        End Get
        Set
            Me.limitLineControlField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property graph() As String
        Get
            Return Me.graphField
        End Get
        Set
            Me.graphField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class RendalorApplicationModesModeTraceLimitsLimitLimitLineControl
    Inherits Object
    
    Private linesField() As RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines
    
    Private stateField As String
    
    Private activeLineModeField As String
    
    Private typeField As String
    
    Private criteriaField As String
    
    Private alarmField As String
    
    Private checkingField As String
    
    Private messageField As String
    
    ''' <summary>
    ''' Each &lt;Lines&gt; child becomes one item, with no wrapping element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Lines")>  _
    Public Property Lines() As RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines()
        Get
            Return Me.linesField
        End Get
        Set
            Me.linesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' This and the other text attributes below are kept as raw strings, with no check against any
    ''' allowed set of values, so callers must interpret them.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set
            Me.stateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property activeLineMode() As String
        Get
            Return Me.activeLineModeField
        End Get
        Set
            Me.activeLineModeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property criteria() As String
        Get
            Return Me.criteriaField
        End Get
        Set
            Me.criteriaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property alarm() As String
        Get
            Return Me.alarmField
        End Get
        Set
            Me.alarmField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property checking() As String
        Get
            Return Me.checkingField
        End Get
        Set
            Me.checkingField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property message() As String
        Get
            Return Me.messageField
        End Get
        Set
            Me.messageField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine
    Inherits Object
    
    ''' <summary>
    ''' Decimal attributes are parsed with XML number rules, which do not depend on culture, so
    ''' "-3.5" gives -3.5D and "3,5" fails; a missing attribute leaves 0.
    ''' </summary>
    Private startYField As Decimal
    
    ''' <summary>
    ''' Byte limits the id to 0–255, so an id such as 300 makes deserialization fail.
    ''' </summary>
    Private idField As Byte
    
    Private stopYField As Decimal
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property startY() As Decimal
        Get
            Return Me.startYField
        End Get
        Set
            Me.startYField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property id() As Byte
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    ''' <summary>
    ''' stopY parses like startY; nothing here requires it to be above or below startY.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property stopY() As Decimal
        Get
            Return Me.stopYField
        End Get
        Set
            Me.stopYField = value
        End Set
    End Property
End Class

End Namespace
