' Part of a plotting UserControl that handles markers, extra traces, limit lines and a mask
' overlay. It defines the marker and annotation structures and switches markers between Normal,
' Delta, Fixed and Off. It answers the marker table's trace and reference popups, searches for a
' peak or valley between two markers, loads traces 3 to 5 with auto-scaling, writes an object
' graph to TraceData as comma-separated text, and saves limit lines to the model. The Markers
' array, markerTableModel rows and editMarkerNum are shared state. editMarkerNum must hold the
' 1-based marker number before a popup's change handler runs, and most changes end by notifying
' markerTable and calling DrawData.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports PrireVel.My.Resources

Partial Public Class IXREMEXView
    Inherits UserControl

    ''' <summary>
    ''' Signature for a function that maps one amplitude value to another.
    ''' </summary>
    Public Delegate Function AmplitudeTransform(ByVal inVal As Double) As Double

    ''' <summary>
    ''' Per-marker state. State is a bit set tested against MarkerStates flags such as Enable,
    ''' Reference and DeltaRef, and Point is the sample index into the trace arrays that the
    ''' between-marker search reads.
    ''' </summary>
    Public Structure MarkerDef
        Public Freq As Double
        Public Point As Single
        Public Power As Double
        Public State As Integer
        Public ChkBox As modPlots.MyBox
        Public Peak As Boolean
        Public Valley As Boolean
        ''' <summary>
        ''' Zero-based trace index, set as AutoSelectTraceNumber() - 1, so it is -1 when no trace is
        ''' available.
        ''' </summary>
        Public Trace As Short

        Public id As Short
        ''' <summary>
        ''' One-based number of the reference marker for a delta marker, -1 when AutoSelectRefMarker
        ''' finds none.
        ''' </summary>
        Public ref As Short
        Public dispValue As Double
        Public Funct As String
        Public FreqZero As Double
        Public refState As Integer
        Public deltaState As Integer
        Public Mode As String
    End Structure

    ''' <summary>
    ''' Carries the same first eight fields as MarkerDef, except that Power is a Single here.
    ''' </summary>
    Public Structure MarkerDef_EM
        Public Freq As Double
        Public Point As Single
        Public Power As Single
        Public State As Integer
        Public ChkBox As modPlots.MyBox
        Public Peak As Boolean
        Public Valley As Boolean
        Public Trace As Short
    End Structure

    Private Enum MouseLocation As Integer
        Hidden = 0
        InGraph = 1
        InExpanded = 2
        Outside = 3
    End Enum

    Public Enum MouseModes As Integer
        NoFunction = 0
        Position = 1
        Distance = 2
        Zoom = 3
        DragOverlay = 4
    End Enum

    Public Structure Notation
        Public Top As Single
        Public Freq As Single
        Public Height As Integer
        Public Width As Integer
        Public RightSide As Boolean
        Public Visible As Boolean
        Public Coords As Boolean
        Public Text As String
    End Structure

    Public Enum ViewModes As Integer
        Spectrum = 0
    End Enum


#Region "Private Members"

#End Region

#Region "Public Members"

#End Region


    ''' <summary>
    ''' Save the given limit object list to the IXREMEX model.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveIXREMEXLimitLines()
        ' Index 0 of the model's limit objects holds the upper limit and index 1 the lower.
        ' Nothing is created or built when both node counts are zero.
        Dim limitSettingsUpper = ixremexModel.GetLimitObject(0)
        Dim limitSettingsLower = ixremexModel.GetLimitObject(1)
        If Not (LimitNodeCount(0) = 0 And LimitNodeCount(1) = 0) Then
            Dim numberOfNodes As Short = LimitNodeCount(0) + LimitNodeCount(1)

            ' If we have no limit lines yet, make two to populate
            If (limitSettingsUpper Is Nothing) Then limitSettingsUpper = ixremexModel.CreateLimit()
            ' A missing limit object is created, so each side always has a settings object for
            ' Build.
            If (limitSettingsLower Is Nothing) Then limitSettingsLower = ixremexModel.CreateLimit()
            ' Create some control information if needed.
            If (limitSettingsUpper.Control Is Nothing) Then
                ' New String(-1) {} is a zero-length array, so Data is empty rather than Nothing.
                limitSettingsUpper.Control = ixremexModel.CreateLimitControl()
                ' Set the Data property to empty text for now. This object is not being used by the IXREMEXView
                limitSettingsUpper.Control.Data = New String(-1) {}
            End If
            If (limitSettingsLower.Control Is Nothing) Then
                limitSettingsLower.Control = ixremexModel.CreateLimitControl()
                limitSettingsLower.Control.Data = New String(-1) {}
            End If
            ' Create the other limits if needed
            Dim refOffset As Double = CDbl(ixremexModel.GetSpectrumSetting("DisplayReferenceLevelOffset").value)
            ' The upper limit comes from the upper settings object and the lower limit from the
            ' lower one.
            Dim upperLimit = limitSettingsUpper.Upper
            Dim lowerLimit = limitSettingsLower.Lower
            If upperLimit Is Nothing Then
                upperLimit = ixremexModel.CreateLimitUpper()
                upperLimit.Data = New String(-1) {}
            End If
            If lowerLimit Is Nothing Then
                lowerLimit = ixremexModel.CreateLimitLower()
                lowerLimit.Data = New String(-1) {}
            End If
            ' Null or empty Data is replaced by a fresh zero-length array, so Build always
            ' receives non-null arrays.
            If upperLimit.Data Is Nothing OrElse upperLimit.Data.Length = 0 Then
                upperLimit.Data = New String(-1) {}
            End If
            If lowerLimit.Data Is Nothing OrElse lowerLimit.Data.Length = 0 Then
                lowerLimit.Data = New String(-1) {}
            End If
            ' Build receives both node counts, each limit with its settings object, the current
            ' LimitLines and the reference-level offset read above.
            ixremexModel.LimitsBuilder.Build(LimitNodeCount, upperLimit, limitSettingsUpper, lowerLimit, limitSettingsLower, LimitLines, refOffset)
        End If
    End Sub

    ''' <summary>
    ''' Walks the public properties of obj with reflection and appends text to TraceData, which this
    ''' method never clears, so callers reset it first. Scalar values of one object are joined with
    ''' commas on one line. A collection gets its property name on a line of its own and then one
    ''' line per scalar item, or a recursive walk for complex items. A nested object gets its
    ''' property name and then recurses. Nothing is written for Nothing or for properties whose
    ''' value is Nothing.
    ''' </summary>
    Public Sub GenerateCSVData(obj As Object)
        If obj Is Nothing Then
            Return
        End If

        ' Get the Type of the object
        Dim objType As Type = obj.GetType()

        ' Iterate over the properties and fields
        Dim sLine As String
        sLine = ""
        ' The order in which GetProperties returns properties sets the column order of each output
        ' line.
        For Each prop In objType.GetProperties()
            Dim value As Object = prop.GetValue(obj)

            If value IsNot Nothing Then
                ' Check if value is a primitive, enum, or derived from an enum
                If IsPrimitive(value) Then

                    ' A property named "type" still adds its separating comma but contributes no
                    ' value text.
                    If sLine <> "" Then
                        sLine = sLine & ","
                    End If
                    If prop.Name = "type" Then
                    Else
                        sLine = sLine & value.ToString
                    End If
                ElseIf TypeOf value Is System.Collections.IEnumerable AndAlso Not TypeOf value Is String Then
                    ' If value is enumerable (like a List), iterate over it
                    If sLine <> "" Then
                        ' Pending scalars are flushed before the collection so that they stay on
                        ' their own line.
                        TraceData = TraceData & sLine & vbCrLf
                        sLine = ""
                    End If
                    Dim firstval As Boolean = True
                    TraceData = TraceData & prop.Name & vbCrLf
                    For Each item In DirectCast(value, System.Collections.IEnumerable)
                        If IsPrimitive(item) Then
                            If Not firstval Then
                                TraceData = TraceData & ","
                                firstval = False
                            End If
                            TraceData = TraceData & item.ToString & vbCrLf
                        Else
                            GenerateCSVData(item)
                        End If

                    Next item
                Else
                    ' Recurse into the object if it's not primitive, enum, or enumerable
                    If sLine <> "" Then
                        TraceData = TraceData & sLine & vbCrLf
                        sLine = ""
                    End If
                    ' If the nested type has any of these scalar-style properties, a comma follows
                    ' its name and its values continue on the same line, for example "Span,"
                    ' followed by that object's joined values. Otherwise the name stands alone on
                    ' its line.
                    TraceData = TraceData & prop.Name
                    Dim tt As Type = value.GetType()
                    If Not tt.GetProperty("value") Is Nothing _
                        OrElse Not tt.GetProperty("id") Is Nothing _
                        OrElse Not tt.GetProperty("unit") Is Nothing _
                        OrElse Not tt.GetProperty("name") Is Nothing _
                        OrElse Not tt.GetProperty("version") Is Nothing _
                        OrElse Not tt.GetProperty("offset") Is Nothing _
                        OrElse Not tt.GetProperty("spacing") Is Nothing _
                        OrElse Not tt.GetProperty("domain") Is Nothing _
                        OrElse Not tt.GetProperty("mode") Is Nothing _
                        OrElse Not tt.GetProperty("margin") Is Nothing _
                        OrElse Not tt.GetProperty("state") Is Nothing _
                        OrElse Not tt.GetProperty("threshold") Is Nothing Then
                        TraceData = TraceData & ","
                    Else
                        TraceData = TraceData & vbCrLf
                    End If

                    GenerateCSVData(value)
                End If
            End If
        Next prop

        ' Flushes the scalars collected after the last collection or nested object.
        If sLine <> "" Then
            TraceData = TraceData & sLine & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Returns True for String and for every value type, because IsValueType already covers
    ''' primitives, Decimal, enums and structures. val must not be Nothing, since GetType is called
    ''' on it.
    ''' </summary>
    Public Function IsPrimitive(val As Object) As Boolean
        Dim t = val.GetType
        Return t Is GetType(String) OrElse t.IsPrimitive OrElse t Is GetType(Decimal) OrElse t.IsValueType OrElse t Is GetType(Byte) OrElse t Is GetType(UInt16)
    End Function

    ''' <summary>
    ''' Same search as PeakBetweenMarkerAMarkerB, but it looks for the lowest point instead of the
    ''' highest.
    ''' </summary>
    Public Sub ValleyBetweenMarkerAMarkerB(sender As Object)
        SearchBetweenMarkers(sender, True)
    End Sub

#Region "Reference Marker Automation"
    ''' <summary>
    ''' Scans the 12 marker slots in order and returns the 1-based number of the first enabled
    ''' marker flagged Reference or DeltaRef, or -1. For example, slot 2 enabled with Reference
    ''' returns 3.
    ''' </summary>
    Private Function AutoSelectRefMarker() As Integer
        Dim ref As Integer = -1
        For i As Integer = 0 To 11

            If ((Markers(i).State And MarkerStates.Enable) = MarkerStates.Enable) AndAlso (((Markers(i).State And MarkerStates.Reference) = MarkerStates.Reference) Or ((Markers(i).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef)) Then
                ref = i + 1
                Exit For
            End If
        Next
        Return ref
    End Function
#End Region

#Region "Trace Number Automation"
    ''' <summary>
    ''' Picks the lowest-numbered trace whose bit is set in TraceStatus, from 1 to 6, or 0 when none
    ''' is set.
    ''' </summary>
    Private Function AutoSelectTraceNumber() As Integer
        Dim t As Integer
        If (TraceStatus And AvailableTraces.Trace1) <> 0 Then
            t = 1
        ElseIf (TraceStatus And AvailableTraces.Trace2) <> 0 Then
            t = 2
        ElseIf (TraceStatus And AvailableTraces.Trace3) <> 0 Then
            t = 3
        ElseIf (TraceStatus And AvailableTraces.Trace4) <> 0 Then
            t = 4
        ElseIf (TraceStatus And AvailableTraces.Trace5) <> 0 Then
            t = 5
        ElseIf (TraceStatus And AvailableTraces.Trace6) <> 0 Then
            t = 6
        Else
            t = 0
        End If
        Return t
    End Function
#End Region


#Region "Marker Mode"


    ''' <summary>
    ''' Overwrites all state bits with Enable and Reference, which makes the marker eligible as a
    ''' reference for AutoSelectRefMarker and no longer free for FindEmptyMarkerSlot. The power
    ''' passes through ampTransform, and the table row shows Position at X 0.
    ''' </summary>
    Public Sub EnablePositionMarker(ByVal index As Integer)
        Markers(index).State = MarkerStates.Enable Or MarkerStates.Reference
        Markers(index).Freq = 0.0
        Markers(index).Power = ampTransform.Transform(Markers(index).Power)

        markerTableModel(index).MarkerMode = IXREMEX.MarkerMode.Position
        markerTableModel(index).XValue = 0.0
        markerTableModel(index).YValue = Markers(index).Power
        markerTable.NotifyDataSourceChanged()
    End Sub

    ' Called when the marker mode changes from one state to another.
    Public Sub MarkerModeChange(sender As Object, e As CustomPopup.ItemSelectedEventArgs)

        ' Get the model object we are changing
        Dim model As String = e.Value
        ' e.Value carries the popup text: "Normal", "Delta", "Fixed" or "Off". Any other text
        ' leaves newMode at its default and changes no marker state, but the trace and table
        ' updates at the end still run.
        Console.WriteLine(model)

        ' Common index used thorughout the method to access the marker being changed (the index of editMarkerNum)
        Dim mIndex As Integer = editMarkerNum - 1

        ' editMarkerNum is read as a 1-based marker number, so it must be set before this handler
        ' runs.
        Dim newMode As IXREMEX.MarkerMode

        If (model = "Normal") Then
            ' Normal mode. Enable the marker
            newMode = IXREMEX.MarkerMode.Position

            EnablePositionMarker(mIndex)

            SetActiveMenuMkr(mIndex, False)
        ElseIf (model = "Delta") Then
            ' Delta Mode.  
            newMode = IXREMEX.MarkerMode.Delta

            ' set the marker state
            Markers(mIndex).State = MarkerStates.Enable Or
                                    MarkerStates.DeltaRef

            ' The state set just above includes DeltaRef, so this marker itself qualifies when no
            ' lower-numbered marker does.
            Markers(mIndex).ref = AutoSelectRefMarker()
            If (Markers(mIndex).ref = -1) Then
                ' No available reference marker, find a position marker
                Dim n = FindEmptyMarkerSlot()
                ' FindEmptyMarkerSlot returns -1 when all 12 slots are enabled, and then no
                ' position marker is added.
                If (n <> -1) Then
                    EnablePositionMarker(n)
                    Markers(mIndex).ref = n + 1
                End If
            End If

            ' The delta marker starts on its reference's frequency, power and point, which is why
            ' the table row shows 0 for both X and Y just below.
            Markers(mIndex).Freq = Markers(Markers(mIndex).ref - 1).Freq
            Markers(mIndex).Power = Markers(Markers(mIndex).ref - 1).Power
            Markers(mIndex).Point = Markers(Markers(mIndex).ref - 1).Point

            markerTableModel(mIndex).XValue = 0.0
            markerTableModel(mIndex).MarkerReference = Markers(mIndex).ref
            markerTableModel(mIndex).YValue = 0.0

        ElseIf (model = "Fixed") Then
            ' This mode is not currently implemenented.

            newMode = IXREMEX.MarkerMode.Fixed
        ElseIf (model = "Off") Then
            ' Disable this marker

            newMode = IXREMEX.MarkerMode.Off
            ' Clearing every bit makes the slot free for FindEmptyMarkerSlot and ineligible as a
            ' reference.
            Markers(mIndex).State = 0
        End If

        ' Every mode change, Off included, reassigns the marker to the first available trace. The
        ' table shows it 1-based, so 0 appears when no trace is available.
        Markers(mIndex).Trace = AutoSelectTraceNumber() - 1
        markerTableModel(mIndex).TraceNumber = Markers(mIndex).Trace + 1
        markerTable.UpdateMarkerMode(editMarkerNum, newMode)
        DrawData()
    End Sub


    ''' <summary>
    ''' Returns the lowest slot from 0 to 11 whose Enable bit is clear, or -1 when all 12 are
    ''' enabled.
    ''' </summary>
    Private Function FindEmptyMarkerSlot() As Integer
        Dim n As Integer
        Dim n2 As Integer = -1
        For n = 0 To 11
            If (Markers(n).State And MarkerStates.Enable) <> MarkerStates.Enable Then
                n2 = n
                Exit For
            End If
        Next n
        Return n2
    End Function


#Region "Marker Table Trace Change Support"
    Private Sub MarkerTable_TraceNumberSelect(sender As Object, e As TraceNumberSelectEventArgs) Handles markerTable.TraceNumberSelect
        ' Stored for TraceNumberChange, which runs after the user picks from the popup.
        editMarkerNum = e.MarkerNumber

        traceNumbers.Clear()

        ' The popup lists the available traces as strings in ascending order, one entry per set
        ' bit in TraceStatus.
        If (TraceStatus And AvailableTraces.Trace1) <> 0 Then
            Console.WriteLine("Trace: 1 Added ")
            traceNumbers.Add("1")
        End If
        If (TraceStatus And AvailableTraces.Trace2) <> 0 Then
            Console.WriteLine("Trace: 2 Added ")
            traceNumbers.Add("2")
        End If
        If (TraceStatus And AvailableTraces.Trace3) <> 0 Then
            Console.WriteLine("Trace: 3 Added ")
            traceNumbers.Add("3")
        End If
        If (TraceStatus And AvailableTraces.Trace4) <> 0 Then
            Console.WriteLine("Trace: 4 Added ")
            traceNumbers.Add("4")
        End If
        If (TraceStatus And AvailableTraces.Trace5) <> 0 Then
            Console.WriteLine("Trace: 5 Added ")
            traceNumbers.Add("5")
        End If
        If (TraceStatus And AvailableTraces.Trace6) <> 0 Then
            Console.WriteLine("Trace: 6 Added ")
            traceNumbers.Add("6")
        End If
        ' A new popup is built on every request and the change handler is attached to that new
        ' instance.
        traceSelectControl = New CustomPopup(traceNumbers)
        AddHandler traceSelectControl.ItemSelected, AddressOf Me.TraceNumberChange

        traceSelectControl.ShowAtPoint(Me.PointToScreen(e.Location), e.PopupWidth)

        DrawData()

    End Sub

    ''' <summary>
    ''' Lists the table's available reference markers and preselects the current one before
    ''' MarkerRefChange applies the choice.
    ''' </summary>
    Private Sub MarkerTable_RefMarkerSelect(sender As Object, e As RefMarkerSelectEventArgs) Handles markerTable.RefMarkerSelect

        markerRef.Clear()

        ' Create a custom popup object attached to the marker Ref system and display it
        Dim currentRef As Integer

        For n As Integer = 0 To markerTable.AvailableRefMarkers.Count - 1
            Console.WriteLine("Reference marker: {0}",
            markerTable.AvailableRefMarkers(n).MarkerNumber)
            markerRef.Add(markerTable.AvailableRefMarkers(n).MarkerNumber.ToString())
            ' currentRef is the 1-based position of the current reference in the list. For
            ' example, available markers 1 and 3 with a current reference of 3 give 2. It stays 0
            ' when nothing matches.
            If (markerTable.GetMarkerRef(e.MarkerNumber) = markerTable.AvailableRefMarkers(n).MarkerNumber) Then
                currentRef = n + 1
            End If
        Next

        editMarkerNum = e.MarkerNumber

        ' Use the selected index of the model we are on to select the name in the popup

        markerRefControl = New CustomPopup(markerRef)

        AddHandler markerRefControl.ItemSelected, AddressOf Me.MarkerRefChange
        markerRefControl.ShowAtPoint(Me.PointToScreen(e.Location), e.PopupWidth)
        ' The selection is set after the popup is shown.
        markerRefControl.SetSelectedItem(currentRef)

        ' Repaint the data as needed.
        DrawData()

    End Sub

    ''' <summary>
    ''' e.Value is the chosen marker number as text and is converted to Integer by assignment. Both
    ''' values in the row become deltas against the new reference.
    ''' </summary>
    Public Sub MarkerRefChange(sender As Object, e As CustomPopup.ItemSelectedEventArgs)
        ' The marker number was set using the previous Select action and the class vars editMarkerNum that these saved in those handlers
        Dim newVal As Integer = e.Value
        Markers(editMarkerNum - 1).ref = newVal
        ' X is the frequency difference. For example, a marker at 10.5 with its reference at 10
        ' shows 0.5.
        markerTableModel(editMarkerNum - 1).XValue = Markers(editMarkerNum - 1).Freq - Markers(newVal - 1).Freq

        ' Linear noise units are compared as a ratio, for example 2e-9 / 1e-9 gives 2. Log units are
        ' subtracted, for example -20 - (-30) gives 10.
        If ((iUnits = NoiseUnits.Linear_V_per_rtHz) Or (iUnits = NoiseUnits.Linear_A_per_rtHz)) Then     ' This is linear Noise units, do ratio delta (divide)
            markerTableModel(editMarkerNum - 1).YValue = Markers(editMarkerNum - 1).Power / Markers(newVal - 1).Power
        Else    ' Normal log scale, subtract for delta
            markerTableModel(editMarkerNum - 1).YValue = Markers(editMarkerNum - 1).Power - Markers(newVal - 1).Power
        End If

        ' Tells the table about the new reference for the 1-based marker number, then redraws the
        ' plot.
        markerTable.UpdateRefMarker(editMarkerNum, newVal)
        DrawData()
    End Sub

    ''' <summary>
    ''' e.Value is the 1-based trace number chosen in the popup opened by
    ''' MarkerTable_TraceNumberSelect.
    ''' </summary>
    Public Sub TraceNumberChange(sender As Object, e As CustomPopup.ItemSelectedEventArgs)
        Console.WriteLine("Trace number changed.{0}", e.Value)
        Dim newVal As Integer = e.Value
        ' The marker's trace is stored 0-based before the refresh calls below, so any of them that
        ' read Markers see the new trace.
        Markers(editMarkerNum - 1).Trace = newVal - 1
        ResetMarkerAmpl()
        SetUpControl()
        UpdateActiveMarkerValue()
        markerTable.UpdateTrace(editMarkerNum, newVal)
    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Same search as ValleyBetweenMarkerAMarkerB, but it looks for the highest point instead of
    ''' the lowest.
    ''' </summary>
    Public Sub PeakBetweenMarkerAMarkerB(sender As Object)
        SearchBetweenMarkers(sender, False)
    End Sub

    ''' <summary>
    ''' As SMCAAView's searches between markers: the sender's Tag holds two 1-based marker numbers
    ''' as "A;B" (a missing or non-numeric part ends the search). The marker after A gets the
    ''' result (after B when they are adjacent, before A when A is the fifth), placed on the highest
    ''' (or, for a valley, lowest) point of MyY strictly between the two markers' points. Both
    ''' markers on point 0 search the whole trace; adjacent markers leave nothing between and give
    ''' point 0.
    ''' </summary>
    Private Sub SearchBetweenMarkers(sender As Object, SearchForValley As Boolean)
        Dim menuBottom As MenuItem = sender
        Dim StartNum, StopNum, iSearchMarker As Integer
        Try
            ' Both parts are converted to 0-based marker indexes. Any conversion or indexing error
            ' ends the search with no change.
            StartNum = Convert.ToInt32(Split(menuBottom.Tag.ToString(), ";")(0)) - 1
            StopNum = Convert.ToInt32(Split(menuBottom.Tag.ToString(), ";")(1)) - 1
        Catch ex As Exception
            Exit Sub
        End Try
        ' Nothing is searched when both numbers name the same marker or no primary trace data is
        ' loaded.
        If StartNum = StopNum Or MyY Is Nothing Then Exit Sub
        ' Tag "1;3" gives StartNum 0 and StopNum 2, so marker 2 (index 1) takes the result. Tag
        ' "2;3" is adjacent, so marker 4 (index 3) takes it. Tag "4;5" is adjacent, but the marker
        ' after B would be index 5, so marker 3 (index 2) takes it.
        If Not StopNum = StartNum + 1 AndAlso Not StartNum + 1 = 5 Then
            iSearchMarker = StartNum + 1
        ElseIf StopNum = StartNum + 1 AndAlso StopNum + 1 < 5 Then
            iSearchMarker = StopNum + 1
        ElseIf Not StartNum = 0 Then
            iSearchMarker = StartNum - 1
        Else
            iSearchMarker = StartNum
        End If
        ' The search excludes both marker points. For example, points 100 and 140 search samples
        ' 101 to 139.
        Dim StartPoint As Integer = Math.Min(Markers(StartNum).Point, Markers(StopNum).Point) + 1
        Dim EndPoint As Integer = Math.Max(Markers(StartNum).Point, Markers(StopNum).Point) - 1
        ' EndPoint is -1 only when the larger marker point is 0.
        If EndPoint = -1 Then
            StartPoint = 0
            EndPoint = MyY.Length - 1
        End If
        ' With an empty range the loop never runs, Loc stays 0, and the marker goes to the first
        ' sample.
        Dim Loc As Integer = 0
        Dim Best As Double = If(SearchForValley, Double.MaxValue, Double.MinValue)
        For i As Integer = StartPoint To EndPoint
            If If(SearchForValley, MyY(i) < Best, MyY(i) > Best) Then
                Best = MyY(i)
                Loc = i
            End If
        Next
        ' The found point is applied as MarkerToPeak applies it.
        If (Markers(iSearchMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
            ' Fixed markers are moved through SetMarker2Freq_FixedMarker, and the rest through
            ' SetMarker2Freq.
            SetMarker2Freq_FixedMarker(MyX(Loc), iSearchMarker)
        Else
            SetMarker2Freq(MyX(Loc), iSearchMarker)
        End If
        Me(iSearchMarker + 1) = True
        markerTableModel(iSearchMarker).XValue = Markers(iSearchMarker).Freq
        markerTableModel(iSearchMarker).YValue = Markers(iSearchMarker).Power
        ' A row that was Off is switched to Position, so the table shows the marker that was just
        ' placed.
        If markerTableModel(iSearchMarker).MarkerMode = IXREMEX.MarkerMode.Off Then
            markerTableModel(iSearchMarker).MarkerMode = IXREMEX.MarkerMode.Position
        End If
        markerTable.NotifyDataSourceChanged()
        AutoRedraw = True
    End Sub

    ''' <summary>
    ''' Datalen is the last index, not a count. -1 or any value past UBound(X) becomes UBound(X).
    ''' For example, 1001 samples give Datalen 1000 and arrays indexed 0 to 1000. Y must have at
    ''' least Datalen + 1 elements. On any failure the Catch shrinks both arrays, clears HaveData
    ''' and may show a message box.
    ''' </summary>
    Public Sub SetDataTrace3(ByVal X() As Double, ByVal Y() As Double, Optional ByVal Datalen As Integer = -1)
        If Datalen = -1 Then
            Datalen = UBound(X)
        ElseIf Datalen > UBound(X) Then
            Datalen = UBound(X)
        End If

        ' The Short counter limits Datalen to 32767. A larger index raises OverflowException and
        ' takes the error path.
        Dim i As Short

        Try
            ReDim MyX3(Datalen)
            ReDim MyY3(Datalen)
            ' Auto-scaling is forced when the current Y range is empty or inverted.
            mAutoScale = mAutoScale Or (MinY >= MaxY)
            ' Increasing X values are kept. Otherwise X is replaced by the sample index, so five
            ' samples span 0 to 4.
            If X(Datalen) > X(0) Then
                DefMinX = X(0)
                DefMaxX = X(Datalen)

                For i = 0 To Datalen
                    MyX3(i) = X(i)
                Next i
            Else
                DefMinX = 0
                DefMaxX = Datalen

                For i = 0 To Datalen
                    MyX3(i) = i
                Next i
            End If

            Dim t As Single
            ' Files with Version 2 or higher already hold display values. Older files are passed
            ' through ConvertUnits into the current units.
            t = rVal(ExtractParameter("Version", -1, 1.0, ""))
            If t >= 2 Then
                DefMaxY = Y(0)
                DefMinY = DefMaxY
            Else
                DefMaxY = ConvertUnits(Y(0), iUnits, 50.0)
                DefMinY = ConvertUnits(Y(0), iUnits, 50.0)
            End If

            For i = 0 To Datalen
                If t >= 2 Then
                    MyY3(i) = Y(i)
                Else
                    MyY3(i) = ConvertUnits(Y(i), iUnits, 50.0)
                End If
                ' Without auto-scaling, the default Y limits stay at the first sample, and only
                ' the 10% margin below is applied.
                If mAutoScale Then
                    If DefMinY > MyY3(i) Then DefMinY = MyY3(i)
                    If DefMaxY < MyY3(i) Then DefMaxY = MyY3(i)
                End If
            Next i

            ' The margin is 10% of each limit's magnitude. For example, -80 and -20 become -88 and
            ' -18.
            DefMinY = DefMinY - (0.1 * Math.Abs(DefMinY))
            DefMaxY = DefMaxY + (0.1 * Math.Abs(DefMaxY))

            If mAutoScale Then
                MinX = DefMinX
                MaxX = DefMaxX
                MinY = DefMinY
                MaxY = DefMaxY
            End If

            ' MyZ copies the trace 1 data when Trace1 is available and the trace 2 data otherwise.
            ' The trace just loaded is not used for it.
            If (GetTraceStatus() And AvailableTraces.Trace1) <> 0 Then
                MyZ = DirectCast(MyY.Clone, Double())
            Else
                MyZ = DirectCast(MyY2.Clone, Double())
            End If

            HaveData = True
        Catch ex As Exception
            ReDim MyX3(1)
            ReDim MyY3(1)
            If bShowMessages Then
                MsgBox("Error reading the measurement file.", MsgBoxStyle.Critical, "File Error")
            End If
            HaveData = False
        End Try

        ' Unit strings are refreshed even after a failed load, using the current MinY and MaxY.
        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, 1, "")

        If bAutoRedraw Then
            SetUpControl()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as SetDataTrace3, filling MyX4 and MyY4.
    ''' </summary>
    Public Sub SetDataTrace4(ByVal X() As Double, ByVal Y() As Double, Optional ByVal Datalen As Integer = -1)
        If Datalen = -1 Then
            Datalen = UBound(X)
        ElseIf Datalen > UBound(X) Then
            Datalen = UBound(X)
        End If

        Dim i As Short

        Try
            ReDim MyX4(Datalen)
            ReDim MyY4(Datalen)
            mAutoScale = mAutoScale Or (MinY >= MaxY)
            If X(Datalen) > X(0) Then
                DefMinX = X(0)
                DefMaxX = X(Datalen)

                For i = 0 To Datalen
                    MyX4(i) = X(i)
                Next i
            Else
                DefMinX = 0
                DefMaxX = Datalen

                For i = 0 To Datalen
                    MyX4(i) = i
                Next i
            End If

            Dim t As Single
            t = rVal(ExtractParameter("Version", -1, 1.0, ""))
            If t >= 2 Then
                DefMaxY = Y(0)
                DefMinY = DefMaxY
            Else
                DefMaxY = ConvertUnits(Y(0), iUnits, 50.0)
                DefMinY = ConvertUnits(Y(0), iUnits, 50.0)
            End If

            For i = 0 To Datalen
                If t >= 2 Then
                    MyY4(i) = Y(i)
                Else
                    MyY4(i) = ConvertUnits(Y(i), iUnits, 50.0)
                End If
                If mAutoScale Then
                    If DefMinY > MyY4(i) Then DefMinY = MyY4(i)
                    If DefMaxY < MyY4(i) Then DefMaxY = MyY4(i)
                End If
            Next i

            DefMinY = DefMinY - (0.1 * Math.Abs(DefMinY))
            DefMaxY = DefMaxY + (0.1 * Math.Abs(DefMaxY))

            If mAutoScale Then
                MinX = DefMinX
                MaxX = DefMaxX
                MinY = DefMinY
                MaxY = DefMaxY
            End If
            If (GetTraceStatus() And AvailableTraces.Trace1) <> 0 Then
                MyZ = DirectCast(MyY.Clone, Double())
            Else
                MyZ = DirectCast(MyY2.Clone, Double())
            End If

            HaveData = True
        Catch ex As Exception
            ReDim MyX4(1)
            ReDim MyY4(1)
            If bShowMessages Then
                MsgBox("Error reading the measurement file.", MsgBoxStyle.Critical, "File Error")
            End If
            HaveData = False
        End Try

        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, 1, "")

        If bAutoRedraw Then
            SetUpControl()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as SetDataTrace3, filling MyX5 and MyY5.
    ''' </summary>
    Public Sub SetDataTrace5(ByVal X() As Double, ByVal Y() As Double, Optional ByVal Datalen As Integer = -1)
        If Datalen = -1 Then
            Datalen = UBound(X)
        ElseIf Datalen > UBound(X) Then
            Datalen = UBound(X)
        End If

        Dim i As Short

        Try
            ReDim MyX5(Datalen)
            ReDim MyY5(Datalen)
            mAutoScale = mAutoScale Or (MinY >= MaxY)
            If X(Datalen) > X(0) Then
                DefMinX = X(0)
                DefMaxX = X(Datalen)

                For i = 0 To Datalen
                    MyX5(i) = X(i)
                Next i
            Else
                DefMinX = 0
                DefMaxX = Datalen

                For i = 0 To Datalen
                    MyX5(i) = i
                Next i
            End If

            Dim t As Single
            t = rVal(ExtractParameter("Version", -1, 1.0, ""))
            If t >= 2 Then
                DefMaxY = Y(0)
                DefMinY = DefMaxY
            Else
                DefMaxY = ConvertUnits(Y(0), iUnits, 50.0)
                DefMinY = ConvertUnits(Y(0), iUnits, 50.0)
            End If

            For i = 0 To Datalen
                If t >= 2 Then
                    MyY5(i) = Y(i)
                Else
                    MyY5(i) = ConvertUnits(Y(i), iUnits, 50.0)
                End If
                If mAutoScale Then
                    If DefMinY > MyY5(i) Then DefMinY = MyY5(i)
                    If DefMaxY < MyY5(i) Then DefMaxY = MyY5(i)
                End If
            Next i

            DefMinY = DefMinY - (0.1 * Math.Abs(DefMinY))
            DefMaxY = DefMaxY + (0.1 * Math.Abs(DefMaxY))

            If mAutoScale Then
                MinX = DefMinX
                MaxX = DefMaxX
                MinY = DefMinY
                MaxY = DefMaxY
            End If
            If (GetTraceStatus() And AvailableTraces.Trace1) <> 0 Then
                MyZ = DirectCast(MyY.Clone, Double())
            Else
                MyZ = DirectCast(MyY2.Clone, Double())
            End If

            HaveData = True
        Catch ex As Exception
            ReDim MyX5(1)
            ReDim MyY5(1)
            If bShowMessages Then
                MsgBox("Error reading the measurement file.", MsgBoxStyle.Critical, "File Error")
            End If
            HaveData = False
        End Try

        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, 1, "")

        If bAutoRedraw Then
            SetUpControl()
        End If
    End Sub

    ''' <summary>
    ''' Passes through to the model with no local check, so ixremexModel must exist.
    ''' </summary>
    Public Function GetTraceStatus() As Integer

        Return ixremexModel.GetTraceStatus()
    End Function

    Public Function GetTraceDisplayStatus() As Integer

        ' No trace is shown for a limit file opened on its own.
        If ixremexModel Is Nothing Then Return 0
        Return ixremexModel.GetTraceDisplayStatus()
    End Function

    ''' <summary>
    ''' Draws each mask segment as one line, only while the SEM mask measurement is active. Segment
    ''' frequencies are divided by 1,000,000 before ScaleX, and amplitudes are converted to the
    ''' current units before ScaleY.
    ''' </summary>
    Private Sub DrawSEMMask()
        Dim MyPen As New Pen(cLimitLines)
        Dim MyBrush As New SolidBrush(cLimitLines)
        Dim I As Short
        Dim X1, Y1, X2, Y2 As Single

        ' Get Limit line data
        Dim LimPen As Pen = Pens.LightBlue
        Dim MaskData As SemMask = semMask

        If ActiveMeasurement = MeasMode.SEM_MASK Then
            LimPen = Pens.LightBlue

            ' Preview mode 2 on a page without color draws the mask in black.
            If iPreviewMode = 2 And Not MyDoc.DefaultPageSettings.Color Then LimPen = Pens.Black

            For I = 0 To MaskData.GetSegmentLength() - 1
                'Draw each segment
                X1 = ScaleX(MaskData.GetMaskSegment(I).fcStart / 1000000)
                Y1 = ScaleY(ConvertUnits(MaskData.GetMaskSegment(I).ampStart, iUnits, 50.0), GraphBox)
                If Y1 <= Int32.MaxValue Then  ' For runaway limit lines, don't draw with a very long line
                    X2 = ScaleX(MaskData.GetMaskSegment(I).fcStop / 1000000)
                    Y2 = ScaleY(ConvertUnits(MaskData.GetMaskSegment(I).ampStop, iUnits, 50.0), GraphBox)
                    If Y2 <= Int32.MaxValue Then 'Same as above
                        formGraphics.DrawLine(LimPen, X1, Y1, X2, Y2)
                    End If
                End If
            Next

        End If

        MyPen.Dispose()
        MyBrush.Dispose()
    End Sub
End Class
