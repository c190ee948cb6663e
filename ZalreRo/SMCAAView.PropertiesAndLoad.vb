' Holds the public properties and file-loading logic of the SMCAAView control, plus the text
' summary shown for a loaded trace. LoadFromFile reads the whole file into TraceData and checks
' its checksum. It then sends the file to OpenRaptorMeas or OpenVNA, depending on whether it
' parses as XML, and either of them fills MyData. RaptorTraceInfo later builds a multi-line
' summary from two sources: named values pulled out of TraceData through ExtractParameter, and the
' measurement summary held by raptorAdapter. Most property setters store a value and then rebuild
' the display through SetUpControl only while bAutoRedraw is True; otherwise the change shows at
' the next SetUpControl call.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Imports Raptor


Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Backing fields for XLabel and YLabel; setting them does not trigger a redraw.
    ''' </summary>
    Private xLbl, yLbl As String

    ''' <summary>
    ''' Measurement data filled by OpenRaptorMeas or OpenVNA during LoadFromFile; RaptorTraceInfo
    ''' reads its draw mode and writes its DPlatform flag.
    ''' </summary>
    Private MyData As DataStructure
    ''' <summary>
    ''' SweepType and UnitName are set from the MODE and UNIT_NAME entries only when RaptorTraceInfo
    ''' takes the D-platform branch; otherwise they keep their previous values.
    ''' </summary>
    Public SweepType As String
    Public UnitName As String
    ''' <summary>
    ''' Entire text of the last loaded file. Every ExtractParameter lookup in this file reads from
    ''' it, and LoadFromFile resets it to empty before reading.
    ''' </summary>
    Private TraceData As String
    ''' <summary>
    ''' Assigned only when the control is in preview mode.
    ''' </summary>
    Private CurrentFile As String



    ''' <summary>
    ''' Source of the MeasurementParameters summary; when it is Nothing, RaptorTraceInfo returns an
    ''' empty string.
    ''' </summary>
    Private raptorAdapter As RaptorDataAdapter

    ''' <summary>
    ''' Builds the trace summary as CR-LF separated "Label = value" lines. The PLATFORM entry picks
    ''' the layout. "D" gives a file-only layout that starts the string fresh. Any other value mixes
    ''' adapter values with file values, chooses a block by draw mode (distance, group delay or
    ''' other), and then appends bias-tee, GPS, operator and tower lines. An AppVersion below 5
    ''' selects the older calibration wording.
    ''' </summary>
    Private Function RaptorTraceInfo() As String
        Dim TraceInfo As String = String.Empty
        If raptorAdapter Is Nothing Then
            TraceInfo = ""
        Else
            Dim maesParams As MeasurementParameters = raptorAdapter.MeasurementSummary
            Dim nPoints As Integer = maesParams.DataPointCount
            ' RESOLUTION scales the point count: nPoints is divided by 2^(2 - resolution). With
            ' DataPointCount 1000, resolution 0 gives 1000 \ 4 = 250, resolution 1 gives 500, and
            ' resolution 2 keeps 1000.
            Dim nResolution As Integer = rVal(ExtractParameter(TraceData, "RESOLUTION", -1, 1, ""))
            MyData.DPlatform = (ExtractParameter(TraceData, "PLATFORM", -1, 1, "") = "D")
            If MyData.DPlatform = False Then
                ' Values of 130 or more are treated as resolution 2, which leaves the point count
                ' unreduced.
                If nResolution >= 130 Then nResolution = 2
                nPoints = nPoints \ 2 ^ (2 - nResolution)
                ' Distance modes: the calibration wording follows AppVersion, while frequencies,
                ' distance resolution, loss and velocity come from the adapter summary rather than
                ' from the file.
                If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                    Dim CalStatus As Integer = Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, ""))
                    Dim CalMode As Integer = Val(ExtractParameter(TraceData, "CAL_MODE", -1, 1, ""))
                    ' For older versions the status comes from the file: a CAL_STATUS of 1 or more
                    ' means on, and a CAL_MODE equal to 1 picks the first wording. Newer versions
                    ' print the adapter's CalibrationStatus text as is.
                    If AppVersion < 5 Then
                        If CalStatus >= 1 Then
                            If CalMode = 1 Then
                                TraceInfo &= vbCrLf & "Calibration Status = On, FlexCal"
                            Else
                                TraceInfo &= vbCrLf & "Calibration Status = On, Standard"
                            End If
                        Else
                            TraceInfo &= vbCrLf & "Calibration Status = Off"
                        End If
                    Else
                        TraceInfo &= vbCrLf & "Calibration Status = " & maesParams.CalibrationStatus
                    End If
                    ' Start and stop frequencies are multiplied by 0.001 and passed through
                    ' FormatParameter, then rVal turns them back into a number for ScaleFreq.
                    TraceInfo &= vbCrLf & "Start Frequency = " & ScaleFreq(rVal(FormatParameter(maesParams.StartFrequency * 0.001, 6, 0.001, "")), DrawModes.ReturnLoss, 6)
                    TraceInfo &= vbCrLf & "Stop Frequency = " & ScaleFreq(rVal(FormatParameter(maesParams.StopFrequency * 0.001, 6, 0.001, "")), DrawModes.ReturnLoss, 6)
                    Dim sDist As String
                    ' Any DistUnits value other than meters or time falls back to feet.
                    Select Case DistUnits
                        Case DistanceUnits.Meters : sDist = "m"
                        Case DistanceUnits.Time : sDist = "time"
                        Case Else : sDist = "ft"
                    End Select
                    ' DistanceResolution and CableLoss are multiplied by 1000 and printed to three
                    ' places with the distance unit suffix.
                    TraceInfo &= vbCrLf & "Fault Resolution = " & FormatParameter(maesParams.DistanceResolution * 1000, 3, 0.001, sDist)
                    TraceInfo &= vbCrLf & "Cable Loss= " & FormatParameter(maesParams.CableLoss * 1000, 3, 0.001, sDist)
                    TraceInfo &= vbCrLf & "Propagation Velocity = " & FormatParameter(maesParams.PropagationVelocity * 1000, 3, 0.001, "")
                    ' A nonzero CW_STATUS is reported as low RF immunity, and zero as high.
                    If Val(ExtractParameter(TraceData, "CW_STATUS", -1, 1, "")) <> 0 Then
                        TraceInfo &= vbCrLf & "RF Immunity = Low"
                    Else
                        TraceInfo &= vbCrLf & "RF Immunity = High"
                    End If
                    If AppVersion < 5 Then
                        TraceInfo &= vbCrLf & "Averaging = " & rVal(ExtractParameter(TraceData, "AVERAGING", -1, 1, ""))
                    Else
                        ' After negation, only a zero AveragingState prints OFF; any other value
                        ' prints ON.
                        Dim iAv As Integer = -maesParams.AveragingState
                        Dim sAvg = ""
                        If iAv = 0 Then sAvg = "OFF" Else sAvg = "ON"
                        TraceInfo &= vbCrLf & "Averaging = " & sAvg
                    End If
                    TraceInfo &= vbCrLf & "Smoothing % = " & rVal(maesParams.SmoothingPercent)
                ElseIf MyData.iDrawComplexMode = DrawModes.GroupDelay Or MyData.iDrawComplexMode = DrawModes.TwoPortGroupDelay Then
                    Dim CalStatus As Integer = Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, ""))
                    Dim CalMode As Integer = Val(ExtractParameter(TraceData, "CAL_MODE", -1, 1, ""))
                    If AppVersion < 5 Then
                        If CalStatus >= 1 Then
                            If CalMode = 1 Then
                                TraceInfo &= vbCrLf & "Calibration Status = On, FlexCal"
                            Else
                                TraceInfo &= vbCrLf & "Calibration Status = On, Standard"
                            End If
                        Else
                            TraceInfo &= vbCrLf & "Calibration Status = Off"
                        End If
                    Else
                        ' Newer versions decode CAL_MODE as bit flags, and only when CAL_MODE is
                        ' below 256. Bit value 8 takes priority over bit value 1 for the wording,
                        ' and bit value 16 appends a suffix to that line. For example, CAL_MODE 17
                        ' gives the standard wording plus the suffix, and CAL_MODE 24 gives the
                        ' bit-8 wording plus the suffix.
                        If (CalStatus >= 1) And CalMode < 256 Then
                            If (CalMode And 8) Then
                                TraceInfo &= vbCrLf & "Calibration Status = On, FlexCal"
                            ElseIf (CalMode And 1) > 0 Then
                                TraceInfo &= vbCrLf & "Calibration Status = On, Standard"
                            End If

                            If (CalMode And 16) Then TraceInfo &= ", InstaCal"
                        Else
                            TraceInfo &= vbCrLf & "Calibration Status = Off"
                        End If
                    End If
                    TraceInfo &= vbCrLf & "Data Points = " & nPoints.ToString
                    ' HighLow formats the numeric RF_SOURCE_POWER_LEVEL; SWEEP_TIME is printed to
                    ' three places with an "s" suffix.
                    TraceInfo &= vbCrLf & "Output Power = " & HighLow(Val(ExtractParameter(TraceData, "RF_SOURCE_POWER_LEVEL", -1, 1, "")))
                    TraceInfo &= vbCrLf & "Sweep Time = " & ExtractParameter(TraceData, "SWEEP_TIME", 3, 1, "s")
                Else
                    ' Remaining modes take most values straight from the adapter summary; return
                    ' loss mode leaves out the output power line.
                    Dim CalStatus As Integer = Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, ""))
                    Dim CalMode As Integer = Val(ExtractParameter(TraceData, "CAL_MODE", -1, 1, ""))
                    If AppVersion < 5 Then
                        If CalStatus >= 1 Then
                            If CalMode = 1 Then
                                TraceInfo &= vbCrLf & "Calibration Status = On, FlexCal"
                            Else
                                TraceInfo &= vbCrLf & "Calibration Status = On, Standard"
                            End If
                        Else
                            TraceInfo &= vbCrLf & "Calibration Status = Off"
                        End If
                    Else
                        TraceInfo &= vbCrLf & "Calibration Status = " & maesParams.CalibrationStatus
                    End If
                    TraceInfo &= vbCrLf & "Data Points = " & maesParams.DataPointCount
                    'Output Power
                    If MyData.iDrawComplexMode <> DrawModes.ReturnLoss Then TraceInfo &= vbCrLf & "Output Power = " & maesParams.PortSourcePowerRange
                    'RF Immunity
                    If maesParams.RfImmunity = "LOW" Then
                        TraceInfo += vbCrLf & "RF Immunity = Low"
                    Else
                        TraceInfo += vbCrLf & "RF Immunity = High"
                    End If
                    'Averaging
                    If (maesParams.AveragingState) Then
                        ' When a sweep count is present, the line shows progress as count/factor,
                        ' e.g. "ON (3/8)"; a zero count shows plain ON.
                        If (Convert.ToInt64(rVal(maesParams.SweepCountForAveraging))) > 0 Then
                            TraceInfo += vbCrLf & "Averaging = " & "ON (" & maesParams.SweepCountForAveraging & "/" & maesParams.AveragingFactor & ")"
                        Else
                            TraceInfo += vbCrLf & "Averaging = " & "ON"
                        End If
                    Else
                        TraceInfo += vbCrLf & "Averaging = OFF"
                    End If
                    'Smoothing %
                    TraceInfo += vbCrLf & "Smoothing % = " & maesParams.SmoothingPercent
                    'Average Cable Loss
                    Dim HaveCableLoss As Boolean = (MyData.iDrawComplexMode = DrawModes.CableLoss)
                    ' The average cable loss line is added if the current mode, or any of the
                    ' BoxCount graph boxes, shows cable loss.
                    For b As Integer = 0 To BoxCount - 1
                        HaveCableLoss = HaveCableLoss Or GraphBoxes(b).GraphType = DrawModes.CableLoss
                    Next
                    If HaveCableLoss Then
                        ' Midpoint of CableLossMax and CableLossMin: 3.2 and 1.8 give 2.5, printed
                        ' as "2.5 dB". An exact zero prints as dashes instead.
                        Dim dACL As Double = (CableLossMax + CableLossMin) / 2
                        If dACL = 0 Then
                            TraceInfo &= vbCrLf & "Average Cable Loss = -- dB"
                        Else
                            TraceInfo &= vbCrLf & "Average Cable Loss = " & Format(dACL, "0.0") & " dB"
                        End If
                    End If
                End If
                ' Bias-tee lines apply only to the five two-port modes listed. A BIAS_TEE_STATE of
                ' 0 prints voltage and current; any other value prints Off.
                If MyData.iDrawComplexMode = DrawModes.TwoPortDual Or MyData.iDrawComplexMode = DrawModes.TwoPortGain Or MyData.iDrawComplexMode = DrawModes.TwoPortGroupDelay Or MyData.iDrawComplexMode = DrawModes.TwoPortPhase Or MyData.iDrawComplexMode = DrawModes.TwoPortRho Then
                    Dim BiasTeeState As Double = Val(ExtractParameter(TraceData, "BIAS_TEE_STATE", -1, 1, ""))
                    If BiasTeeState = 0 Then
                        TraceInfo &= vbCrLf & "Bias-Tee Voltage = " & ExtractParameter(TraceData, "BIAS_TEE_VOLTAGE", 3, 0.000000000000001, "V")
                        TraceInfo &= vbCrLf & "Bias-Tee Current = " & ExtractParameter(TraceData, "BIAS_TEE_CURRENT", 1, 1R, "mA")
                    Else
                        TraceInfo &= vbCrLf & "Bias-Tee = Off"
                    End If
                End If

                'GPS INFO
                If Val(ExtractParameter(TraceData, "GPS_FIX_AVAIL", -1, 1, "")) = 1 Then
                    ' Reached only when GPS_FIX_AVAIL is exactly 1; a blank line separates the GPS
                    ' lines from the settings above.
                    TraceInfo &= vbCrLf
                    TraceInfo &= vbCrLf & "GPS Longitude = " & ExtractParameter(TraceData, "GPS_FIX_LONGITUDE", -1, 1, "")
                    TraceInfo &= vbCrLf & "GPS Latitude = " & ExtractParameter(TraceData, "GPS_FIX_LATITUDE", -1, 1, "")
                    TraceInfo &= vbCrLf & "GPS Fix Time = " & ExtractParameter(TraceData, "GPS_FIX_TIME", -1, 1, "")
                End If

                'OPERATOR NAME
                If ExtractParameter(TraceData, "#OPERATOR_NAME", -1, 1, "") <> "- -" Then
                    ' The text "- -" means the file holds no operator name. In that case the
                    ' existing sOperatorName is kept and bIHaveChanged is raised, which
                    ' HaveIChanged then reports.
                    sOperatorName = ExtractParameter(TraceData, "#OPERATOR_NAME", -1, 1, "")
                Else
                    bIHaveChanged = True
                End If
                TraceInfo &= vbCrLf & "Operator Name = " & sOperatorName

                'TOWER NAME
                If ExtractParameter(TraceData, "#TOWER_NAME", -1, 1, "") <> "- -" Then
                    ' Same rule as the operator name: a "- -" tower name keeps the current
                    ' sTowerName and sets bIHaveChanged.
                    sTowerName = ExtractParameter(TraceData, "#TOWER_NAME", -1, 1, "")
                Else
                    bIHaveChanged = True
                End If
                TraceInfo &= vbCrLf & "Tower = " & sTowerName
            Else 'SPA and VNA

                'DO NOT ADD ANYTHIING TO THE Main TraceInfo String before this block.
                SweepType = ExtractParameter(TraceData, "MODE", -1, 1, "")
                ' UnitName has to be set here because the smoothing line further down tests it.
                UnitName = ExtractParameter(TraceData, "UNIT_NAME", -1, 1, "")
                ' Both D-platform layouts assign TraceInfo with = rather than appending. The
                ' distance layout therefore leads with Data Points, and the other layout leads
                ' with Cal Status.
                If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                    'MODE = DTF RL
                    TraceInfo = "Data Points = " & rVal(ExtractParameter(TraceData, "UI_DATA_POINTS", -1, 1, ""))
                    Dim dateStr As String = ExtractParameter(TraceData, "DATE", -1, 1, "")
                    Dim timeStr As String = ""
                    ' DATE is expected to hold at least seven dash-separated fields. Fields 0 to 2
                    ' feed DateSerial, field 3 is skipped, and fields 4 to 6 feed TimeSerial. With
                    ' fewer fields, the raw DATE text is shown and the time is left blank.
                    Dim DateInfo() As String = Split(dateStr, "-")
                    If UBound(DateInfo) > 5 Then
                        dateStr = DateSerial(DateInfo(0), DateInfo(1), DateInfo(2))
                        timeStr = TimeSerial(DateInfo(4), DateInfo(5), DateInfo(6))
                    End If

                    TraceInfo &= vbCrLf & "Date = " & dateStr
                    TraceInfo &= vbCrLf & "Time = " & timeStr
                    TraceInfo &= vbCrLf & "Model = " & ExtractParameter(TraceData, "UNIT_NAME", -1, 1, "")
                    TraceInfo &= vbCrLf & "Cal Status = " & OnOff(Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, "")))
                    TraceInfo &= vbCrLf & "Serial Number = " & ExtractParameter(TraceData, "SN", -1, 1, "")
                    TraceInfo &= vbCrLf & "Fixed CW On/Off = " & OnOff(Val(ExtractParameter(TraceData, "CW_ONOFF", -1, 1, "")))
                    ' CABLE_LOSS and PROP_VEL are scaled by 0.001 and printed to three places.
                    TraceInfo &= vbCrLf & "Cable Loss = " & ExtractParameter(TraceData, "CABLE_LOSS", 3, 0.001, "dB/m")
                    TraceInfo &= vbCrLf & "Prop. Velocity = " & ExtractParameter(TraceData, "PROP_VEL", 3, 0.001, "")
                    TraceInfo &= vbCrLf & "Start Freq = " & ScaleFreq(rVal(ExtractParameter(TraceData, "FREQ_START", -1, 1, "")), DrawModes.ReturnLoss, 6)
                    TraceInfo &= vbCrLf & "Stop Freq = " & ScaleFreq(rVal(ExtractParameter(TraceData, "FREQ_STOP", -1, 1, "")), DrawModes.ReturnLoss, 6)
                    TraceInfo &= vbCrLf & "Firmware Version = " & ExtractParameter(TraceData, "APP_VER", -1, 1, "")
                Else
                    TraceInfo = "Cal Status = " & OnOff(Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, "")))
                    TraceInfo &= vbCrLf & "Data Points = " & rVal(ExtractParameter(TraceData, "UI_DATA_POINTS", -1, 1, ""))
                    ' Here the average cable loss is read straight from the file, and only for
                    ' cable loss and two-port gain modes.
                    If MyData.iDrawComplexMode = DrawModes.CableLoss Or MyData.iDrawComplexMode = DrawModes.TwoPortGain Then TraceInfo &= vbCrLf & "Avg. Cable Loss = " & ExtractParameter(TraceData, "AVERAGE_CABLE_LOSS", 3, 1, "dB")
                    Dim dateStr As String = ExtractParameter(TraceData, "DATE", -1, 1, "")
                    Dim timeStr As String = ""
                    Dim DateInfo() As String = Split(dateStr, "-")
                    If UBound(DateInfo) > 5 Then
                        dateStr = DateSerial(DateInfo(0), DateInfo(1), DateInfo(2))
                        timeStr = TimeSerial(DateInfo(4), DateInfo(5), DateInfo(6))
                    End If

                    TraceInfo &= vbCrLf & "Date = " & dateStr
                    TraceInfo &= vbCrLf & "Time = " & timeStr
                    TraceInfo &= vbCrLf & "Fixed CW On/Off = " & OnOff(Val(ExtractParameter(TraceData, "CW_ONOFF", -1, 1, "")))
                    TraceInfo &= vbCrLf & "Serial Number = " & ExtractParameter(TraceData, "SN", -1, 1, "")
                    TraceInfo &= vbCrLf & "Firmware Version = " & ExtractParameter(TraceData, "APP_VER", -1, 1, "")
                    TraceInfo &= vbCrLf & "Model = " & ExtractParameter(TraceData, "UNIT_NAME", -1, 1, "")
                    'SMOOTHING FACTOR ADDED 9/22/2011
                    If UnitName.Contains("S8") Then TraceInfo &= vbCrLf & "Smoothing Factor = " & ExtractParameter(TraceData, "SMOOTHING_FACTOR", -1, 1, "")
                End If
            End If
            ' A checksum failure that LoadFromFile let through is flagged by prefixing the whole
            ' summary, whatever the platform.
            If CheckSumFailed Then TraceInfo = "CHECKSUM FAILURE" & vbCrLf & TraceInfo
        End If
        Return TraceInfo
    End Function

    ''' <summary>
    ''' Public entry point; delegates to RaptorTraceInfo.
    ''' </summary>
    Function TraceInfo() As String
        Return RaptorTraceInfo()
    End Function

    ''' <summary>
    ''' Reports the flag RaptorTraceInfo raises when the operator or tower name in the file is the
    ''' "- -" placeholder; nothing in this file clears it.
    ''' </summary>
    Overloads Function HaveIChanged() As Boolean
        HaveIChanged = bIHaveChanged
    End Function

    ''' <summary>
    ''' True only when GPS_FIX_AVAIL parses to exactly 1.
    ''' </summary>
    Function GPSAvailable() As Boolean
        GPSAvailable = Val(ExtractParameter(TraceData, "GPS_FIX_AVAIL", -1, 1, "")) = 1
    End Function



    ''' <summary>
    ''' Returns fix time, longitude and latitude joined by "|" in that order, or an empty string
    ''' when there is no fix.
    ''' </summary>
    Function GPSInfo() As String
        'Check for GPS Lat/Lon
        If GPSAvailable() Then
            GPSInfo = ExtractParameter(TraceData, "GPS_FIX_TIME", -1, 1, "") & "|"
            GPSInfo &= ExtractParameter(TraceData, "GPS_FIX_LONGITUDE", -1, 1, "") & "|"
            GPSInfo &= ExtractParameter(TraceData, "GPS_FIX_LATITUDE", -1, 1, "")
        Else
            GPSInfo = ""
        End If
    End Function

#Region "Supported Measurement"

    ''' <summary>
    ''' Inverse of UnsupportedMeasurement, which LoadFromFile also checks when a measurement fails
    ''' to open.
    ''' </summary>
    Public ReadOnly Property SupportedMeasurement() As Boolean
        Get
            Return Not UnsupportedMeasurement
        End Get
    End Property

#End Region

    Public Property ShowMarkerNumbers() As Boolean
        Get
            ShowMarkerNumbers = bShowMarkerNumbers
        End Get
        Set(ByVal Value As Boolean)
            bShowMarkerNumbers = Value
            ' Redraw happens only while bAutoRedraw is True; otherwise the flag is stored for the
            ' next SetUpControl.
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

    Public Property XLabel() As String
        Get
            XLabel = xLbl
        End Get
        Set(ByVal Value As String)
            xLbl = Value
        End Set
    End Property

    Public Property YLabel() As String
        Get
            YLabel = yLbl
        End Get
        Set(ByVal Value As String)
            yLbl = Value
        End Set
    End Property

    Public Property AutoScale() As Boolean
        Get
            AutoScale = bAutoScale
        End Get
        Set(ByVal Value As Boolean)
            bAutoScale = Value
            ' Turning autoscale off while data is loaded resets all four graph boxes, indexes 0 to
            ' 3, to the default scale read from the file, before any redraw.
            If HaveData And (Not Value) Then
                RaptorCAAGetDefaultScaleFromFile(GraphBoxes(0), True)
                RaptorCAAGetDefaultScaleFromFile(GraphBoxes(1), True)
                RaptorCAAGetDefaultScaleFromFile(GraphBoxes(2), True)
                RaptorCAAGetDefaultScaleFromFile(GraphBoxes(3), True)
            End If
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

    Public Property ShowMarkerTable() As Boolean
        Get
            ShowMarkerTable = bShowMarkerTable
        End Get
        Set(ByVal Value As Boolean)
            bShowMarkerTable = Value
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#Region "Default Scale"

    ''' <summary>
    ''' Restores the X and Y limits of box nSet to its stored defaults. An nSet outside 0 to 3
    ''' changes nothing but still redraws when bAutoRedraw is True.
    ''' </summary>
    Public Sub DefaultScale(ByVal nSet As Integer)
        If nSet >= 0 And nSet <= 3 Then
            GraphBoxes(nSet).MinX = GraphBoxes(nSet).DefMinX
            GraphBoxes(nSet).MaxX = GraphBoxes(nSet).DefMaxX
            GraphBoxes(nSet).MinY = GraphBoxes(nSet).DefMinY
            GraphBoxes(nSet).MaxY = GraphBoxes(nSet).DefMaxY
        End If
        If bAutoRedraw = True Then SetUpControl()
    End Sub

#End Region

#Region "MinimumY"

    ''' <summary>
    ''' Default indexed property for the lower Y limit of boxes 0 to 3; an out-of-range index reads
    ''' as 0.
    ''' </summary>
    Default Public Property MinimumY(ByVal nSet As Integer) As Single
        Get
            If nSet >= 0 And nSet <= 3 Then
                MinimumY = GraphBoxes(nSet).MinY
            End If
        End Get
        Set(ByVal Value As Single)
            ' Any assignment turns autoscale off, even when nSet is out of range and nothing is
            ' stored.
            If nSet >= 0 And nSet <= 3 Then GraphBoxes(nSet).MinY = Value
            bAutoScale = False
            If bAutoRedraw = True Then
                SetUpControl()
            End If
        End Set
    End Property

#End Region

#Region "MaximumY"

    Public Property MaximumY(ByVal nSet As Integer) As Single
        Get
            If nSet >= 0 And nSet <= 3 Then
                MaximumY = GraphBoxes(nSet).MaxY
            End If
        End Get
        Set(ByVal Value As Single)
            ' As in MinimumY, an out-of-range index stores nothing, yet autoscale is still
            ' switched off.
            If nSet >= 0 And nSet <= 3 Then GraphBoxes(nSet).MaxY = Value
            bAutoScale = False
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#End Region

#Region "XGridLines"

    Public Property XGridLines() As Boolean
        Get
            XGridLines = bXGridLines
        End Get
        Set(ByVal Value As Boolean)
            bXGridLines = Value
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#End Region

#Region "YGridLines"

    Public Property YGridLines() As Boolean
        Get
            YGridLines = bYGridLines
        End Get
        Set(ByVal Value As Boolean)
            bYGridLines = Value
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#End Region

#Region "YResolution"

    Public Property YResolution(ByVal nSet As Integer) As Single
        Get
            If nSet >= 0 And nSet <= 3 Then
                YResolution = GraphBoxes(nSet).StepY
            End If
        End Get
        Set(ByVal Value As Single)
            ' Unlike the Y limits, changing this value leaves autoscale as it is.
            If nSet >= 0 And nSet <= 3 Then GraphBoxes(nSet).StepY = Value
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#End Region

#Region "MouseMode"

    Public Property MouseMode() As MouseModes
        Get
            MouseMode = iMouseMode
        End Get
        Set(ByVal Value As MouseModes)
            ' Once the mode is NoFunction, the setter ignores every later value, so this property
            ' cannot leave that state.
            If iMouseMode = MouseModes.NoFunction Then Exit Property
            iMouseMode = Value
        End Set
    End Property

#End Region

#Region "JPEGSummary"

    Public Property JPEGSummary() As Boolean
        Get
            JPEGSummary = bJPEGSummary
        End Get
        Set(ByVal Value As Boolean)
            ' Stored only; no redraw.
            bJPEGSummary = Value
        End Set
    End Property

#End Region

#Region "JPEGDevice"

    Public Property JPEGDevice() As Boolean
        Get
            JPEGDevice = bJPEGDevice
        End Get
        Set(ByVal Value As Boolean)
            bJPEGDevice = Value
        End Set
    End Property

#End Region

#Region "Title"

    Public Property Title() As String
        Get
            Title = sTitle
        End Get
        Set(ByVal Value As String)
            sTitle = Value
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#End Region

#Region "Subtitle"

    Public Property Subtitle() As String
        Get
            Subtitle = sSubtitle
        End Get
        Set(ByVal Value As String)
            sSubtitle = Value
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

#End Region

#Region "Overlays"

    ''' <summary>
    ''' Works as a show/hide switch. If any overlay is visible, all are hidden; otherwise every
    ''' overlay whose Name compares greater than a single space is shown. The display is rebuilt
    ''' whatever the value of bAutoRedraw.
    ''' </summary>
    Public Sub ToggleOverlays()
        Dim i As Short
        Dim b As Boolean
        For i = 0 To OverlayUBound
            b = b Or Overlays(i).bShowOverlay
        Next
        For i = 0 To OverlayUBound
            Overlays(i).bShowOverlay = (Overlays(i).Name > " ") And Not b
        Next
        SetUpControl()
    End Sub

#End Region

#Region "Load From File"

    ''' <summary>
    ''' The result starts as True. It becomes False only when an exception is caught or when OpenVNA
    ''' returns False for a non-XML file.
    ''' </summary>
    Function LoadFromFile(ByVal Filename As String) As Boolean

        LoadFromFile = True
        ' Any name containing ".txt" anywhere, in any case, goes to ImportCSV. The function then
        ' returns True without clearing the control or reading TraceData.
        If Filename.ToLower.IndexOf(".txt") > -1 Then
            ImportCSV(Filename)
            Exit Function
        End If

        ' Clears the current display before the new file replaces TraceData.
        Clear(False)

        TraceData = ""
        If iPreviewMode = drPrevType.drPreview Then
            CurrentFile = Filename
        End If
        Try

            ' Reads the whole file as single-byte code page 1252 text for TestCheckSum and
            ' ExtractParameter.
            TraceData = System.IO.File.ReadAllText(Filename, System.Text.Encoding.GetEncoding(1252))

            ' On a bad checksum, in normal mode with messages on, the load stops after the
            ' message. The exception is when the key polled by GetKeyState(17) is held down: then
            ' the flag is cleared and loading continues. In preview mode, or with messages off,
            ' the load continues with CheckSumFailed still set.
            If Not TestCheckSum(TraceData) Then
                CheckSumFailed = True
                If (iPreviewMode = 0) And bShowMessages Then
                    MsgBox("Checksum is not valid.  File cannot be loaded." & vbCrLf & Filename, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, "File Open Error")
                    If GetKeyState(17) >= 0 Then Exit Function
                    CheckSumFailed = False
                End If
            Else
                CheckSumFailed = False
            End If

            'Load Marker Limits Colors
            ReadMarkerLimitColors()

            ' Files that parse as XML are treated as Raptor measurements, and anything else goes
            ' to the older VNA loader. IsRaptor and IsSPHVnaMode are set as a pair, so they never
            ' both hold True.
            If IsXmlFormat(Filename) = True Then
                'Raptor Format
                IsRaptor = True
                IsSPHVnaMode = False
                ' With messages off or in preview mode, a failed open falls through with no
                ' message. A successful open clears CheckSumFailed.
                If Not OpenRaptorMeas(Filename, MyData) Then
                    If (iPreviewMode = 0) And bShowMessages Then
                        If CheckSumFailed Then
                            MsgBox("Checksum is not valid.  File cannot be loaded." & vbCrLf & Filename, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, "File Open Error")
                            Exit Function
                        ElseIf UnsupportedMeasurement Then
                            MsgBox("The measurement is not supported." & vbCrLf & Filename, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, "Unsupported Measurement")
                            Exit Function
                        Else
                            Exit Function
                        End If
                    End If
                Else
                    CheckSumFailed = False
                End If
            Else
                'Old VNA Format
                IsRaptor = False
                IsSPHVnaMode = True
                LoadFromFile = OpenVNA(Filename, MyData)
            End If
        Catch ex As Exception
            ' Any exception during reading or parsing ends the load with False, showing a message
            ' only when bShowMessages is True.
            If bShowMessages Then MsgBox("Error loading requested file." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "File Error")
            LoadFromFile = False
        End Try
    End Function

#Region "Is Xml Format"
    ''' <summary>
    ''' Decides the format by attempting a full XmlDocument load; any exception, including a missing
    ''' file, counts as not XML. Setting XmlResolver to Nothing stops external resources from being
    ''' resolved during the load.
    ''' </summary>
    Function IsXmlFormat(ByVal fileName As String) As Boolean
        IsXmlFormat = False

        Try
            Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(fileName)
            IsXmlFormat = True
        Catch ex As Exception
            'NotXmlFormat
            IsXmlFormat = False
        End Try

    End Function
#End Region

#End Region
End Class
