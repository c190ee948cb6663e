' Lets the user load marker presets from XML files and limit-line presets from .lim files, and
' save the current limit lines to a .lim file, all through the preset object that reads and writes
' the file. Every method starts its file dialog in the folder kept under "Folder" in
' currentFolderRegKey, falls back to the startup path, and writes the chosen folder back after an
' OK. Both loaders accept a file only if its application type is IXREMEX or FMSPA and its domain
' matches the view's ZeroSpan setting. Otherwise they list each mismatch in an error box. A loader
' finishes by redrawing through SetUpControl, and any exception is reported in a message box.
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Math
Imports System.Drawing.Drawing2D

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

#Region "Member Variables"

#End Region

#Region "Preset"
    ''' <summary>
    ''' Turns a marker's bit flags into a table mode. Without the Enable bit the result is Off. When
    ''' enabled, Reference wins over DeltaRef, which wins over Fixed, so a state with both Reference
    ''' and DeltaRef gives Position. An enabled state with none of the three stays Off. Fixed is
    ''' tested through the MarkerState enum, not MarkerStates.
    ''' </summary>
    Private Function GetMarkerModeFromState(ByVal markerState As Integer) As IXREMEX.MarkerMode
        Dim markerMode As IXREMEX.MarkerMode = IXREMEX.MarkerMode.Off
        If (markerState And MarkerStates.Enable) = MarkerStates.Enable Then
            If (markerState And MarkerStates.Reference) = MarkerStates.Reference Then
                markerMode = IXREMEX.MarkerMode.Position
            ElseIf (markerState And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then
                markerMode = IXREMEX.MarkerMode.Delta
            ElseIf (markerState And Global.PrireVel.MarkerState.Fixed) = Global.PrireVel.MarkerState.Fixed Then
                markerMode = IXREMEX.MarkerMode.Fixed
            End If
        Else
            markerMode = IXREMEX.MarkerMode.Off
        End If
        Return markerMode
    End Function
    ''' <summary>
    ''' Rebuilds all twelve markers and the marker table from an XML preset, mapping the saved
    ''' positions onto the current axis.
    ''' </summary>
    Sub LoadPreset()
        Try
            Dim openFileDialog1 As New OpenFileDialog
            Dim strFolder As String = currentFolderRegKey.GetValue("Folder", String.Empty)
            ' Or does not short-circuit, so both string tests still run when strFolder is Nothing;
            ' the missing-folder test sends the dialog to the startup path.
            If strFolder Is Nothing Or strFolder = String.Empty Or System.IO.Directory.Exists(strFolder) = False Then
                strFolder = Application.StartupPath
            End If
            openFileDialog1.InitialDirectory = strFolder
            openFileDialog1.CheckFileExists = True
            openFileDialog1.CheckPathExists = True
            openFileDialog1.Filter = "XML Files (*.xml*)|*.xml"
            If openFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim fileName As String = openFileDialog1.FileName
                preset.SetFileName(fileName)
                Dim applicationType As String = "IXREMEX"
                ' The current trace type and "Frequency" go into the preset calls as starting
                ' values. If the file leaves either unchanged, those values are what the check
                ' below compares.
                applicationType = ixremexModel.TraceType
                Dim applicationDomain As String = "Frequency"
                preset.GetApplicationType(applicationType)
                preset.GetApplicationDomain(applicationDomain)

                ' Only IXREMEX or FMSPA files load. A zero-span trace needs the Time domain, and any
                ' other trace needs Frequency.
                If (applicationType.Equals("IXREMEX") Or applicationType.Equals("FMSPA")) And ((ZeroSpan And applicationDomain.Equals("Time")) Or (ZeroSpan = False And applicationDomain.Equals("Frequency"))) Then

                    Dim runMarker As Integer
                    Dim currentPos As Double
                    Dim dX As Double
                    Dim power As Single
                    Dim markerAmpl As Single
                    Dim mkrState As Integer
                    Dim MarkerFreq As Double
                    Dim ref As Integer
                    Me.markerTableModel = New List(Of IXREMEX.MarkerInfo)()
                    ' Markers are zero-based here but use the 1-based names "1" to "12" in the
                    ' file and in the table rows.
                    For runMarker = 0 To 11
                        preset.GetGraphLimits(currentPos, dX)
                        preset.GetMarkerValues((runMarker + 1).ToString, MarkerFreq, power, markerAmpl, mkrState, ref)
                        ' Maps the saved position from the saved range dX..currentPos onto
                        ' MinX..MaxX in proportion. Example: saved range 0..100 with a marker at
                        ' 25, shown on 1000..2000, gives 1000 + 0.25 * 1000 = 1250.
                        MarkerFreq = MinX + ((MarkerFreq - dX) / (currentPos - dX) * (MaxX - MinX))
                        Me.Markers(runMarker).Freq = MarkerFreq
                        Me.Markers(runMarker).State = mkrState
                        ' Power comes from the current trace at the mapped frequency, not from the
                        ' power value in the file, and Point is the trace index for that
                        ' frequency.
                        Markers(runMarker).Power = GetPowerFromFreq(Markers(runMarker).Freq)
                        Markers(runMarker).Point = GetMarkerIndex(Markers(runMarker).Freq)
                        Me.Markers(runMarker).Ref = ref
                        ' A disabled marker that falls outside the axis is moved to the middle so
                        ' it appears on screen when enabled. With MinX 1000 and MaxX 2000 it goes
                        ' to 1500. Power and Point are recomputed because both depend on Freq.
                        If (Me.Markers(runMarker).State And MarkerStates.Enable) = 0 Then
                            If (Me.Markers(runMarker).Freq < Me.MinX) Or (Me.Markers(runMarker).Freq > Me.MaxX) Then
                                Me.Markers(runMarker).Freq = (Me.MinX + Me.MaxX) / 2.0
                                Markers(runMarker).Power = GetPowerFromFreq(Markers(runMarker).Freq)
                                Markers(runMarker).Point = GetMarkerIndex(Markers(runMarker).Freq)
                            End If
                        End If

                        MarkerFreq = MinX + ((MarkerFreq - dX) / (currentPos - dX) * (MaxX - MinX))
                        If (Me.Markers(runMarker).State And MarkerStates.Enable) = MarkerStates.Enable Then
                            Dim mode As IXREMEX.MarkerMode = GetMarkerModeFromState(Me.Markers(runMarker).State)

                            ' The row carries the 1-based marker number and the 1-based trace
                            ' number.
                            Dim mi As IXREMEX.MarkerInfo = IXREMEX.MarkerInfo.Create(runMarker + 1, mode, Me.Markers(runMarker).Freq, Me.Markers(runMarker).Power, Me.Markers(runMarker).Trace + 1)

                            ' The reference marker is copied only for delta markers. Other modes
                            ' keep whatever Create assigns.
                            If ((Me.Markers(runMarker).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef) Then
                                mi.MarkerReference = Me.Markers(runMarker).Ref
                            End If


                            ' This branch is entered only with the Enable bit set, so every
                            ' enabled marker gets MarkerState 1.
                            If (Me.Markers(runMarker).State And MarkerStates.Enable) = MarkerStates.Enable Then
                                mi.MarkerState = 1
                            End If
                            Me.markerTableModel.Add(mi)

                        Else
                            ' A disabled marker still gets an Off row with zero values, so the
                            ' table always holds twelve rows in marker order.
                            Me.markerTableModel.Add(IXREMEX.MarkerInfo.Create(runMarker + 1, IXREMEX.MarkerMode.Off, 0, 0, 0))
                        End If

                    Next

                    ' These calls run only after markerTableModel is complete, and the view
                    ' redraws last.
                    Me.bShowMarkerTable = True
                    Me.SetupMarkerTable()
                    Me.ResetMarkerAmpl()
                    Me.UpdateMarkerTableValues()
                    Me.SetUpControl()

                Else
                    ' Each failed condition adds its own line, so the user sees the type, the
                    ' domain, or both.
                    Dim strMsg As String = "There is a mismatch in the following file parameter(s) :"
                    If (applicationType.Equals("IXREMEX") = False And applicationType.Equals("FMSPA") = False) Then
                        strMsg = strMsg + Environment.NewLine + "Preset file is of type - " + applicationType + "."
                    End If

                    If ((ZeroSpan And applicationDomain.Equals("Time")) Or (ZeroSpan = False And applicationDomain.Equals("Frequency"))) = False Then
                        strMsg = strMsg + Environment.NewLine + "Preset file is of domain - " + applicationDomain + "."
                    End If

                    MessageBox.Show(strMsg, "File Parameter Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If


                ' The folder is remembered whenever the dialog returned OK, even if the file was
                ' rejected for a mismatch.
                currentFolderRegKey.SetValue("Folder", Path.GetDirectoryName(openFileDialog1.FileName))
            End If
        Catch ex As Exception
            ' The loop writes into Markers as it goes, so markers handled before an exception keep
            ' their new values.
            MessageBox.Show("There was an error reading this preset file. Please ensure that it is properly formatted or try another file.", "Error Reading Preset File", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Writes a .lim preset holding the application type, the domain and both limit lines. It uses
    ''' the same headers the loaders check, so a file saved here passes the check in a view with the
    ''' same trace type and span mode.
    ''' </summary>
    Sub SaveLimitLines()
        Try
            Dim strFolder As String = currentFolderRegKey.GetValue("Folder", String.Empty)
            If strFolder Is Nothing Or strFolder = String.Empty Or System.IO.Directory.Exists(strFolder) = False Then
                strFolder = Application.StartupPath
            End If
            SaveFileDialog.InitialDirectory = strFolder
            ' The suggested file name is the current file's base name with the .lim extension.
            SaveFileDialog.FileName = Path.GetFileNameWithoutExtension(CurrentFile) + ".lim"
            SaveFileDialog.Filter = "LIM Files (*.lim*)|*.lim"
            SaveFileDialog.OverwritePrompt = True
            If SaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim filename As String = SaveFileDialog.FileName
                preset.CreatePresetXML(filename)
                ' Preset Type=Application
                preset.AddApplicationPreset()
                ' Application type of the current trace
                preset.AddApplicationTypeElement(ixremexModel.TraceType)
                ' A zero-span trace is saved as Time and any other as Frequency, matching the
                ' domain rule in the loaders.
                If ZeroSpan Then
                    preset.AddApplicationDomainElement("Time")
                Else
                    preset.AddApplicationDomainElement("Frequency")
                End If
                preset.AddLimitLinePreset()
                Dim nLimitLine As Integer
                Dim LimitLineName As String = ""
                ' Index 0 is always the upper line and index 1 the lower. Each element receives
                ' that line's visibility and node count plus the shared arrays and its index.
                For nLimitLine = 0 To 1
                    If nLimitLine = 0 Then
                        LimitLineName = "UpperLimitLine"
                    Else
                        LimitLineName = "LowerLimitLine"
                    End If
                    preset.AddLimitLineElement(LimitLineName, bShowLimitLines(nLimitLine), LimitNodeCount(nLimitLine), LimitLines, LimitNodeCount, nLimitLine)
                Next
                currentFolderRegKey.SetValue("Folder", Path.GetDirectoryName(SaveFileDialog.FileName))
            End If
        Catch ex As Exception
            ' Any failure is reported here, possibly after CreatePresetXML has already created the
            ' file.
            MessageBox.Show("An error occurred while generating the Preset file.")
        End Try
    End Sub

    ''' <summary>
    ''' Loads upper and lower limit lines from a .lim preset, applying each line only if it fits
    ''' inside the current X and Y ranges.
    ''' </summary>
    Sub LoadLimitLinePreset()
        Try
            Dim openFileDialog1 As New OpenFileDialog
            Dim strFolder As String = currentFolderRegKey.GetValue("Folder", String.Empty)
            If strFolder Is Nothing Or strFolder = String.Empty Or System.IO.Directory.Exists(strFolder) = False Then
                strFolder = Application.StartupPath
            End If
            openFileDialog1.InitialDirectory = strFolder
            openFileDialog1.CheckPathExists = True
            openFileDialog1.CheckFileExists = True
            openFileDialog1.Filter = "LIM Files (*.lim*)|*.lim"

            If openFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim fileName As String = openFileDialog1.FileName
                preset.SetFileName(fileName)

                Dim minDisp As Double
                Dim maxDisp As Double
                Dim minAmpl As Double
                Dim maxAmpl As Double


                Dim limlinepts As Integer
                Dim nLimitLine As Integer
                ' Holds the name of each line rejected for range, so the message can say which
                ' lines failed; an entry left as Nothing means that line was not rejected.
                Dim strLimitLineType(1) As String
                Dim LimitLineName As String = ""
                Dim bvis As Boolean = False
                Dim bExtendsBeyondRange As Boolean = False

                Dim applicationType As String = "IXREMEX"
                applicationType = ixremexModel.TraceType
                Dim applicationDomain As String = "Frequency"
                preset.GetApplicationType(applicationType)
                preset.GetApplicationDomain(applicationDomain)

                ' Same type and domain check as LoadPreset.
                If (applicationType.Equals("IXREMEX") Or applicationType.Equals("FMSPA")) And ((ZeroSpan And applicationDomain.Equals("Time")) Or (ZeroSpan = False And applicationDomain.Equals("Frequency"))) Then
                    Dim strMsgPrefix As String = ""
                    For nLimitLine = 0 To 1
                        If nLimitLine = 0 Then
                            LimitLineName = "UpperLimitLine"
                        Else
                            LimitLineName = "LowerLimitLine"
                        End If
                        preset.GetLimitLineVisibility(LimitLineName, bvis)
                        ' A line marked hidden in the file is skipped, so the view keeps its
                        ' current node count and visibility for it.
                        If bvis = True Then

                            preset.GetLimitLineCount(LimitLineName, limlinepts)
                            ' The bounds come back in the order minDisp, maxDisp, maxAmpl,
                            ' minAmpl.
                            preset.CheckGraphLimits(LimitLineName, limlinepts, minDisp, maxDisp, maxAmpl, minAmpl)
                            ' Bounds are rounded to three decimals before the test, so small float
                            ' error does not reject a line. Example: a minDisp of 999.9996 rounds
                            ' to 1000.000 and passes when MinX is 1000.
                            If ((MinX <= Round(minDisp, 3) And MaxX >= Round(maxDisp, 3)) And (MinY <= Round(minAmpl, 3) And MaxY >= Round(maxAmpl, 3))) Then
                                preset.GetLimitLineValues(LimitLineName, LimitNodeCount, nLimitLine, limlinepts, LimitLines)
                                ' CShort throws for counts above 32767, and the catch below
                                ' reports that as a read error.
                                LimitNodeCount(nLimitLine) = CShort(limlinepts)
                                bShowLimitLines(nLimitLine) = True
                            Else
                                ' A line that does not fit leaves its current node count and
                                ' visibility unchanged.
                                bExtendsBeyondRange = True
                                strLimitLineType(nLimitLine) = LimitLineName
                            End If
                        End If
                    Next
                    If bExtendsBeyondRange Then
                        ' Picks the wording from which entries were set: both lines, only the
                        ' upper line, or only the lower line.
                        If Not strLimitLineType(0) Is Nothing And Not strLimitLineType(1) Is Nothing Then
                            strMsgPrefix = "Limitline preset cannot be applied for Upper Limit Line and Lower Limit Line"
                        ElseIf Not strLimitLineType(0) Is Nothing And strLimitLineType(1) Is Nothing Then
                            strMsgPrefix = "Limitline preset cannot be applied for Upper Limit Line."
                        ElseIf strLimitLineType(0) Is Nothing And Not strLimitLineType(1) Is Nothing Then
                            strMsgPrefix = "Limitline preset cannot be applied for Lower Limit Line."
                        End If
                        strMsgPrefix = strMsgPrefix + Environment.NewLine + "The limit line(s) extends beyond the range for this measurement"
                        MessageBox.Show(strMsgPrefix, "Graph Limit Extends", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ' The view redraws even after a range error, because a line that did fit may
                    ' already have been applied.
                    Me.SetUpControl()

                Else
                    Dim strMsg As String = "There is a mismatch in the following file parameter(s) :"
                    If (applicationType.Equals("IXREMEX") = False And applicationType.Equals("FMSPA") = False) Then
                        strMsg = strMsg + Environment.NewLine + "Preset file is of type - " + applicationType + "."
                    End If

                    If ((ZeroSpan And applicationDomain.Equals("Time")) Or (ZeroSpan = False And applicationDomain.Equals("Frequency"))) = False Then
                        strMsg = strMsg + Environment.NewLine + "Preset file is of domain - " + applicationDomain + "."
                    End If

                    MessageBox.Show(strMsg, "File Parameter Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                ' The chosen folder is saved after any OK, whether the file was applied or
                ' rejected.
                currentFolderRegKey.SetValue("Folder", Path.GetDirectoryName(openFileDialog1.FileName))
            End If
        Catch ex As Exception
            MessageBox.Show("There was an error reading this preset file. Please ensure that it is properly formatted or try another file.", "Error Reading Preset File", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


#End Region

End Class
