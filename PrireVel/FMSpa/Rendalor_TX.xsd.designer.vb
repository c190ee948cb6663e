Option Strict Off
Option Explicit On

Namespace FMSpa
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeTimeDomainTracePoint

        Private unitField As String

        Private idField As UShort

        Private statusField As Byte

        Private valueField As String

        Private staleField As Byte

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property unit() As String
            Get
                Return Me.unitField
            End Get
            Set
                Me.unitField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property id() As UShort
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property status() As Byte
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property stale() As Byte
            Get
                Return Me.staleField
            End Get
            Set
                Me.staleField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeChannelPowerMeasurementData

        Private powerField As String

        Private densityField As String

        Private densityLimitFailField As String

        Private powerLimitFailField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property power() As String
            Get
                Return Me.powerField
            End Get
            Set
                Me.powerField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property density() As String
            Get
                Return Me.densityField
            End Get
            Set
                Me.densityField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property densityLimitFail() As String
            Get
                Return Me.densityLimitFailField
            End Get
            Set
                Me.densityLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property powerLimitFail() As String
            Get
                Return Me.powerLimitFailField
            End Get
            Set
                Me.powerLimitFailField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeACPRMeasurementData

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

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property upperAlternateAbs() As String
            Get
                Return Me.upperAlternateAbsField
            End Get
            Set
                Me.upperAlternateAbsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lowerAdjacentAbs() As String
            Get
                Return Me.lowerAdjacentAbsField
            End Get
            Set
                Me.lowerAdjacentAbsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property upperAlternateRel() As String
            Get
                Return Me.upperAlternateRelField
            End Get
            Set
                Me.upperAlternateRelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property mainLimitFail() As String
            Get
                Return Me.mainLimitFailField
            End Get
            Set
                Me.mainLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lowerAdjacentRel() As String
            Get
                Return Me.lowerAdjacentRelField
            End Get
            Set
                Me.lowerAdjacentRelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lowerAlternateAbs() As String
            Get
                Return Me.lowerAlternateAbsField
            End Get
            Set
                Me.lowerAlternateAbsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property upperAlternateLimitFail() As String
            Get
                Return Me.upperAlternateLimitFailField
            End Get
            Set
                Me.upperAlternateLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property main() As String
            Get
                Return Me.mainField
            End Get
            Set
                Me.mainField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property upperAdjacentAbs() As String
            Get
                Return Me.upperAdjacentAbsField
            End Get
            Set
                Me.upperAdjacentAbsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lowerAlternateLimitFail() As String
            Get
                Return Me.lowerAlternateLimitFailField
            End Get
            Set
                Me.lowerAlternateLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lowerAlternateRel() As String
            Get
                Return Me.lowerAlternateRelField
            End Get
            Set
                Me.lowerAlternateRelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property upperAdjacentLimitFail() As String
            Get
                Return Me.upperAdjacentLimitFailField
            End Get
            Set
                Me.upperAdjacentLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lowerAdjacentLimitFail() As String
            Get
                Return Me.lowerAdjacentLimitFailField
            End Get
            Set
                Me.lowerAdjacentLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property upperAdjacentRel() As String
            Get
                Return Me.upperAdjacentRelField
            End Get
            Set
                Me.upperAdjacentRelField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeOBWMeasurementData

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

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbStartFrequency() As String
            Get
                Return Me.xdbStartFrequencyField
            End Get
            Set
                Me.xdbStartFrequencyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentBandwidth() As String
            Get
                Return Me.percentBandwidthField
            End Get
            Set
                Me.percentBandwidthField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentBandwidthLimitFail() As String
            Get
                Return Me.percentBandwidthLimitFailField
            End Get
            Set
                Me.percentBandwidthLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbPowerDownPerc() As String
            Get
                Return Me.xdbPowerDownPercField
            End Get
            Set
                Me.xdbPowerDownPercField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentPowerDownDb() As String
            Get
                Return Me.percentPowerDownDbField
            End Get
            Set
                Me.percentPowerDownDbField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentStartFrequency() As String
            Get
                Return Me.percentStartFrequencyField
            End Get
            Set
                Me.percentStartFrequencyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentFrequencyError() As String
            Get
                Return Me.percentFrequencyErrorField
            End Get
            Set
                Me.percentFrequencyErrorField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbBandwidthLimitFail() As String
            Get
                Return Me.xdbBandwidthLimitFailField
            End Get
            Set
                Me.xdbBandwidthLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property powerDensity() As String
            Get
                Return Me.powerDensityField
            End Get
            Set
                Me.powerDensityField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbMidFrequency() As String
            Get
                Return Me.xdbMidFrequencyField
            End Get
            Set
                Me.xdbMidFrequencyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentEndFrequency() As String
            Get
                Return Me.percentEndFrequencyField
            End Get
            Set
                Me.percentEndFrequencyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbEndFrequency() As String
            Get
                Return Me.xdbEndFrequencyField
            End Get
            Set
                Me.xdbEndFrequencyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property channelPower() As String
            Get
                Return Me.channelPowerField
            End Get
            Set
                Me.channelPowerField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentMidFrequency() As String
            Get
                Return Me.percentMidFrequencyField
            End Get
            Set
                Me.percentMidFrequencyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property frequencyError() As String
            Get
                Return Me.frequencyErrorField
            End Get
            Set
                Me.frequencyErrorField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbPowerDownDb() As String
            Get
                Return Me.xdbPowerDownDbField
            End Get
            Set
                Me.xdbPowerDownDbField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property percentPowerDownPerc() As String
            Get
                Return Me.percentPowerDownPercField
            End Get
            Set
                Me.percentPowerDownPercField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property xdbBandwidth() As String
            Get
                Return Me.xdbBandwidthField
            End Get
            Set
                Me.xdbBandwidthField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeSEMMeasurementData

        Private segmentsField() As RendalorApplicationModesModeSEMMeasurementDataSegment

        Private referencePwrField As String

        Private referenceChannelPwrField As Decimal

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Segment", IsNullable:=false)>  _
        Public Property Segments() As RendalorApplicationModesModeSEMMeasurementDataSegment()
            Get
                Return Me.segmentsField
            End Get
            Set
                Me.segmentsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property referencePwr() As String
            Get
                Return Me.referencePwrField
            End Get
            Set
                Me.referencePwrField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property referenceChannelPwr() As Decimal
            Get
                Return Me.referenceChannelPwrField
            End Get
            Set
                Me.referenceChannelPwrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeSEMMeasurementDataSegmentResult

        Private nameField As SByte

        Private peakFreqField As ULong

        Private peakPwrField As Decimal

        Private limitPassField As Byte

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property name() As SByte
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property peakFreq() As ULong
            Get
                Return Me.peakFreqField
            End Get
            Set
                Me.peakFreqField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property peakPwr() As Decimal
            Get
                Return Me.peakPwrField
            End Get
            Set
                Me.peakPwrField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property limitPass() As Byte
            Get
                Return Me.limitPassField
            End Get
            Set
                Me.limitPassField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeInterFindMeasurementData

        Private powerLimitFailField As String

        Private powerField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property powerLimitFail() As String
            Get
                Return Me.powerLimitFailField
            End Get
            Set
                Me.powerLimitFailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property power() As String
            Get
                Return Me.powerField
            End Get
            Set
                Me.powerField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Partial Public Class RendalorApplicationModesModeEmfMeasurementData

        Private totalMaxField As String

        Private currentAxisField As String

        Private currentMinField As String

        Private totalLimitResultField As String

        Private totalAvgField As String

        Private amplitudeUnitField As String

        Private currentMaxField As String

        Private currentAvgField As String

        Private totalMinField As String

        Private currentLimitResultField As String

        Private currentMeasurementCountField As Byte

        Private elapsedMeasurementTimeField As UShort

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property TotalMax() As String
            Get
                Return Me.totalMaxField
            End Get
            Set
                Me.totalMaxField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CurrentAxis() As String
            Get
                Return Me.currentAxisField
            End Get
            Set
                Me.currentAxisField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CurrentMin() As String
            Get
                Return Me.currentMinField
            End Get
            Set
                Me.currentMinField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property TotalLimitResult() As String
            Get
                Return Me.totalLimitResultField
            End Get
            Set
                Me.totalLimitResultField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property TotalAvg() As String
            Get
                Return Me.totalAvgField
            End Get
            Set
                Me.totalAvgField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property AmplitudeUnit() As String
            Get
                Return Me.amplitudeUnitField
            End Get
            Set
                Me.amplitudeUnitField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CurrentMax() As String
            Get
                Return Me.currentMaxField
            End Get
            Set
                Me.currentMaxField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CurrentAvg() As String
            Get
                Return Me.currentAvgField
            End Get
            Set
                Me.currentAvgField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property TotalMin() As String
            Get
                Return Me.totalMinField
            End Get
            Set
                Me.totalMinField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CurrentLimitResult() As String
            Get
                Return Me.currentLimitResultField
            End Get
            Set
                Me.currentLimitResultField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CurrentMeasurementCount() As Byte
            Get
                Return Me.currentMeasurementCountField
            End Get
            Set
                Me.currentMeasurementCountField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ElapsedMeasurementTime() As UShort
            Get
                Return Me.elapsedMeasurementTimeField
            End Get
            Set
                Me.elapsedMeasurementTimeField = value
            End Set
        End Property
    End Class
End Namespace
