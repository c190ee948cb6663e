' Stores settings as plain auto-properties with no validation or logic. The four IDataAdapter
' members are met directly. The display and distance values are extra state, reachable only
' through the concrete class.
Imports Common
Imports Raptor

Public Class VNADataAdapter
    Implements IDataAdapter


    Public Property StartFrequency As Double Implements IDataAdapter.StartFrequency
    Public Property StopFrequency As Double Implements IDataAdapter.StopFrequency
    Public Property StepSize As Double Implements IDataAdapter.StepSize
    Public Property Bandwidth As Double Implements IDataAdapter.Bandwidth

    Public Property DualOverlay As Boolean
    Public Property ActiveDisplayChannel As Integer
    Public Property DisplayFormat As Integer
    Public Property Resolution As Integer
    Public Property DistanceUnits As Integer
    Public Property Span As Double
    Public Property DistanceStop As Double
    Public Property DistanceStart As Double
    ''' <summary>
    ''' Aperture is Single, unlike the Double frequency and distance values, so it holds less
    ''' precision.
    ''' </summary>
    Public Property Aperture As Single

End Class
