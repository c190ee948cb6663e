' Writes the displayed measurement back out through ixremexModel, and covers printing, previews,
' reports and scale settings. SaveFile first copies the frequency span, vertical scale, markers,
' title, overlays, limit lines and notes into the model and its appendix. It then saves in the
' model's own format with a checksum, or writes CSV text built in TraceData. ExportCSV calls
' SaveFile and rewrites that CSV text with the separators the user picks, then restores TraceData.
' Printing sets flags and page settings on MyDoc before Print; previews and reports reload a file
' and reuse ctlBitmap. The scale properties redraw through SetUpControl only while bAutoRedraw is
' set.
Option Explicit On
Imports Preset
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ZalreRo.modPlots
Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    Function SaveFile(ByVal Filename As String) As Boolean
        ' Save the file data
        Dim ii As Integer
        Dim jj As Short
        Dim Txt As String
        Dim exten As String

        Dim myargs As EventArgs
        Dim myAppendix As Object

        myargs = New EventArgs
        myAppendix = ixremexModel.GetAppendix

        ' The axis limits are scaled by 1,000,000 before they are stored. For example, MinX 100
        ' and MaxX 200 give start 1e8, stop 2e8, center 1.5e8 and span 1e8.
        If isFrequencyChanged Then
            ixremexModel.SetSpectrumSettingValue("StartFrequency", MinX * 1000000)
            ixremexModel.SetSpectrumSettingValue("StopFrequency", MaxX * 1000000)
            ixremexModel.SetSpectrumSettingValue("CenterFrequency", ((MaxX + MinX) / 2) * 1000000)
            ixremexModel.SetSpectrumSettingValue("Span", ((MaxX - MinX) * 1000000))
            isFrequencyChanged = False
        End If

        myAppendix.Operator = ixremexModel.CreateOperator
        myAppendix.Tower = ixremexModel.CreateTower
        myAppendix.Operator.name = sOperatorName
        myAppendix.Tower.name = sTowerName

        ' An empty name falls back to the current file. If that name is also blank, the whole
        ' block is skipped and the function returns the Boolean default, False, without writing.
        If Filename = "" Then
            Filename = CurrentFile
        End If
        If Filename > " " Then
            ' The grid has ten vertical divisions, so MaxY 0 and MinY -100 give 10 per division.
            Dim VerticalDivisions As Single = (MaxY - MinY) / 10
            Dim referencefloat As Single = Convert2Units(MaxY + RefLevelOffset, iUnits, 0, 50)
            ixremexModel.SetSpectrumSettingValue("DisplayReferenceLevel", referencefloat)
            ixremexModel.SetSpectrumSettingValue("ScalePerDivision", VerticalDivisions)
            Dim Loc = ixremexModel.GetMarkers
            Dim iiMarker = 0
            Dim deltamarker As Single
            For jj = 0 To Loc.Length - 1
                ' Marker ids are 1-based. An id of 0 or less gives a negative index and the marker
                ' is skipped.
                iiMarker = Markers(jj).id - 1
                If iiMarker >= 0 Then
                    If (Markers(jj).State And MarkerStates.Enable) = MarkerStates.Enable Then
                        If (Markers(jj).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then 'delta
                            Dim referencemarker As Integer = Markers(jj).ref
                            ' The reference is a 1-based marker number, so ref 2 reads Markers(1).
                            ' The stored value is the marker's own power minus the reference
                            ' power: -30 against -10 gives -20.
                            deltamarker = Markers(referencemarker - 1).Power
                            ixremexModel(iiMarker, "MarkerValue").value = Markers(jj).Power - deltamarker
                        Else
                            ' markers don't set power for fix
                            If ixremexModel(iiMarker, "MarkerMode").value <> "FIX" Then
                                ixremexModel(iiMarker, "MarkerValue").value = Markers(jj).Power
                            End If
                        End If
                        ' Reference is tested before DeltaRef, so a marker carrying both flags is
                        ' written as POS.
                        If (Markers(jj).State And MarkerStates.Reference) = MarkerStates.Reference Then 'pos
                            ixremexModel(iiMarker, "MarkerMode").value = "POS"
                            If ZeroSpan Then
                                ixremexModel(iiMarker, "MarkerPositionZeroSpan").value = Markers(jj).Freq * 1000000
                            Else
                                ixremexModel(iiMarker, "MarkerPosition").value = Markers(jj).Freq * 1000000
                            End If

                        ElseIf (Markers(jj).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then 'delta
                            ixremexModel(iiMarker, "MarkerMode").value = "DELT"
                            Dim refEnum As Integer = Markers(jj).ref
                            ixremexModel(iiMarker, "MarkerMode").value = "DELT"
                            ixremexModel(iiMarker, "MarkerReference").value = refEnum

                            If ZeroSpan Then
                                ixremexModel(iiMarker, "MarkerPositionZeroSpan").value = Markers(jj).Freq * 1000000
                            Else
                                ixremexModel(iiMarker, "MarkerPosition").value = Markers(jj).Freq * 1000000
                            End If
                        ElseIf (Markers(jj).State And MarkerState.Fixed) = MarkerState.Fixed Then
                            ixremexModel(iiMarker, "MarkerMode").value = "FIX"
                            If ZeroSpan Then
                                ixremexModel(iiMarker, "MarkerPositionZeroSpan").value = Markers(jj).Freq * 1000000
                            Else
                                ixremexModel(iiMarker, "MarkerPosition").value = Markers(jj).Freq * 1000000
                            End If

                        End If
                        ' The display value, function, state, delta state and trace below are
                        ' written for every enabled marker, whatever mode was chosen above.
                        ixremexModel(iiMarker, "MarkerDisplayValue").value = Markers(jj).dispValue
                        ixremexModel(iiMarker, "MarkerFunction").value = Markers(jj).Funct
                        ' Outside zero span the separate zero-span position is still kept, so both
                        ' positions survive in the file.
                        If Not ZeroSpan Then
                            ixremexModel(iiMarker, "MarkerPositionZeroSpan").value = Markers(jj).FreqZero
                        End If

                        ixremexModel(iiMarker, "MarkerState").value = "1" 'Is it active or not?
                        ixremexModel(iiMarker, "MarkerDeltaState").value = Markers(jj).deltaState
                        ' The model numbers traces from 1, so the marker's trace index is shifted
                        ' up by one.
                        ixremexModel(iiMarker, "MarkerTrace").value = Markers(jj).Trace + 1
                    Else
                        ' A disabled marker is only touched when the model already holds settings
                        ' for it. It is then switched off, but its position and power are still
                        ' stored.
                        If Not (Loc(iiMarker).Settings Is Nothing) Then
                            ixremexModel.EnableMarker(iiMarker, False)
                            If ZeroSpan Then
                                ixremexModel(iiMarker, "MarkerPositionZeroSpan").value = Markers(jj).Freq * 1000000
                            Else
                                ixremexModel(iiMarker, "MarkerPosition").value = Markers(jj).Freq * 1000000
                            End If
                            ixremexModel(iiMarker, "MarkerValue").value = Markers(jj).Power
                        End If
                    End If
                End If
            Next


            ' The test matches ".csv" anywhere in the name. Only names without it get the title,
            ' subtitle and overlay entries.
            If Filename.ToLower.IndexOf(".csv") = -1 Then
                myAppendix.Title = ixremexModel.CreateTitle()
                myAppendix.SubTitle = ixremexModel.CreateSubtitle()
                myAppendix.Title.value = sTitle
                myAppendix.SubTitle.value = sSubtitle

                If myAppendix.Overlays Is Nothing Then
                    myAppendix.Overlays = ixremexModel.CreateOverlay(4)
                End If

                ' Overlay slots 0 through 4 are filled, creating any missing entry, with ids "1"
                ' to "5".
                For ii = 0 To 4
                    If myAppendix.Overlays(ii) Is Nothing Then
                        myAppendix.Overlays(ii) = ixremexModel.CreateOverlay()
                    End If
                    myAppendix.Overlays(ii).id = CStr(ii + 1)
                    ' Formatting the Boolean gives "True" or "False", which is stored lowercased.
                    myAppendix.Overlays(ii).state = Format(Overlays(ii).bShowOverlay, "").ToLowerInvariant
                    myAppendix.Overlays(ii).value = Overlays(ii).Name
                Next
            End If
            SaveIXREMEXLimitLines()
            'trace notes
            If myAppendix.Notes Is Nothing Then
                myAppendix.Notes = ixremexModel.CreateNote(NoteCount - 1)
            Else
                ' The notes array is rebuilt whenever its length differs from NoteCount - 1 or it
                ' is empty. Entries that are still missing are created inside the loop.
                If myAppendix.Notes.Length <> NoteCount - 1 OrElse myAppendix.Notes.Length = 0 Then
                    myAppendix.Notes = ixremexModel.CreateNote(NoteCount - 1)
                End If
            End If
            For ii = 0 To NoteCount - 1
                ' Each note becomes "1=" followed by frequency, top, side, visibility, coordinates
                ' and text, separated by "; ". Frequency and top are formatted with nfi, and line
                ' breaks become "<cr>" so the note stays one value.
                Txt = Format(1, "") & "=" & Annotations(ii).Freq.ToString(nfi) & "; " & Annotations(ii).Top.ToString(nfi) & "; " & Annotations(ii).RightSide & "; " & Annotations(ii).Visible & "; " & Annotations(ii).Coords & "; " & Replace(Annotations(ii).Text.Trim(), vbCrLf, "<cr>")

                If myAppendix.Notes(ii) Is Nothing Then
                    myAppendix.Notes(ii) = ixremexModel.CreateNote()
                End If
                myAppendix.Notes(ii).value = Txt
            Next

            exten = System.IO.Path.GetExtension(Filename)
            ' The dot is stripped before the support check, so "trace.csv" is checked as "csv".
            exten = exten.Trim(New Char() {"."c})
            Dim isSupportedExtension = ixremexModel.IsSupportedExtension(exten)
            If isSupportedExtension = True Then

                ' Only this branch updates CurrentFile, clears the change flag and raises
                ' SavedDataFile. The CSV branch below does none of these.
                CurrentFile = Filename
                ixremexModel.Appendix = myAppendix
                ' The checksum is applied to the model before Save writes it. The MS20X0A class
                ' also gets SetCheckSum on the written file afterwards.
                ixremexModel.ApplyChecksum()
                ixremexModel.Save(Filename)
                If ixremexModel.InstrumentClass = InstrumentModelClass.MS20X0A Then
                    SetCheckSum(Filename)
                End If
                bIHaveChanged = False
                RaiseEvent SavedDataFile(Me, myargs)
                Return True
            Else
                ' TraceData is cleared first so GenerateCSVData builds the CSV text from the
                ' model's root node alone.
                TraceData = ""
                ixremexModel.Appendix = myAppendix
                GenerateCSVData(ixremexModel.RootNode)
                Try
                    FileOpen(1, Filename, OpenMode.Output)
                Catch ex As Exception
                    ' A read-only target shows a message and returns False. Any other error is
                    ' rethrown to the caller; ExportCSV catches it there.
                    If ex.GetType.Name = "UnauthorizedAccessException" Then
                        MessageBox.Show("File opened in read - only mode. Please use the Save As option from the File menu to save the measurement.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        Return False
                    End If
                    Throw
                End Try
                ' The generated CSV text goes to file number 1, which is then closed, and the
                ' function returns True.
                Print(1, TraceData)
                FileClose(1)
            End If
            Return True
        End If
    End Function

    Sub ExportCSV(ByVal Filename As String, Optional ByVal CSVMode As Integer = 0)
        'General purpose export for CSV/EXCEL compatible file formats
        Dim fn As Short
        Dim Txt As String
        Txt = TraceData.ToString
        If Filename = "" Then
            ' InStr gives the 1-based position of the first dot, and Left keeps that dot. So
            ' "run1.dat" (dot at 5) becomes "run1.csv", and "a.b.dat" becomes "a.csv".
            fn = InStr(CurrentFile, ".")
            If fn > 0 Then
                SaveFileDialog.FileName = Microsoft.VisualBasic.Left(CurrentFile, fn) & "csv"
            Else
                SaveFileDialog.FileName = CurrentFile & ".csv"
            End If
            SaveFileDialog.Filter = "CSV [Comma delimited:  #.##, #.##] (*.csv)|*.csv"
            SaveFileDialog.Filter &= "|CSV [Semi-colon delimited: #,##; #,##] (*.csv)|*.csv"
            SaveFileDialog.Filter &= "|Text [Tab delimited: #.##    #.##] (*.txt)|*.txt"
            SaveFileDialog.Filter &= "|Text [Tab delimited: #,##    #,##] (*.txt)|*.txt"
            ' A True comparison converts to -1 in Visual Basic, so 2 + -1 gives 1, while False
            ' gives 2.
            SaveFileDialog.FilterIndex = 2 + (CultureDot = ".") ' 1 if region retrieves a dot
            SaveFileDialog.OverwritePrompt = True
            If SaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Filename = SaveFileDialog.FileName
                ' The four filters are listed in the same order as the CSVMode cases, so index 3
                ' (tab with dot) becomes mode 2. A cancelled dialog leaves Filename empty and
                ' nothing is written.
                CSVMode = SaveFileDialog.FilterIndex - 1
            End If
        End If
        Dim saved As Boolean = False
        If Filename.Length > 0 Then
            Try
                ' The CSV is rewritten only when SaveFile succeeded and produced text that differs
                ' from TraceData on entry. A native-format save leaves TraceData as it was, so no
                ' rewrite follows.
                saved = SaveFile(Filename) AndAlso TraceData <> Txt
            Catch ex As Exception
                MsgBox("There was an error creating the export file." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Export CSV")
            End Try
        End If
        ' For a CSV or text name SaveFile leaves the CSV it wrote in TraceData, comma-separated. Its
        ' commas become "=" so that the separators chosen below replace them, and the file is
        ' written again.
        TraceData = Replace(TraceData, ",", "=")
        ' This drops a space left before a separator, so "1.5 ,2" becomes "1.5=2" before the final
        ' separator goes in.
        TraceData = Replace(TraceData, " =", "=")
        Select Case CSVMode
            Case 0 : TraceData = Replace(TraceData, "=", ",") 'csv , .
            ' Separators are set before dots become commas, so "1.5=-20.3" ends as "1,5;-20,3" and
            ' cannot be confused with the new decimal commas.
            Case 1 : TraceData = Replace(TraceData, "=", ";") : TraceData = Replace(TraceData, ".", ",")  'csv ; ,
            Case 2 : TraceData = Replace(TraceData, "=", vbTab)   'txt  .
            Case 3 : TraceData = Replace(TraceData, "=", vbTab) : TraceData = Replace(TraceData, ".", ",") 'txt ,
        End Select
        ' This runs after the separators are chosen, so "MHz" is always preceded by a literal
        ' comma in every mode.
        TraceData = Replace(TraceData, "MHz", ",MHz")
        If saved Then File.WriteAllText(Filename, TraceData)
        ' TraceData is put back to its value on entry, whether or not the export was written.
        TraceData = Txt
    End Sub

    Sub PrintGraph(ByVal PrintMeasureInfo As Boolean, ByVal PrintDeviceInfo As Boolean, ByVal DefaultToLandscape As Boolean, ByVal ColorPrint As Boolean)
        ' this mumbo jumbo allows the dialog box to come up with the 
        ' correct printer set as default
        Dim PageSetup As New PageSetupDialog

        ' Orientation and margins are set before the dialog opens so it starts from them. Margins
        ' of 50 are in hundredths of an inch.
        MyDoc.DefaultPageSettings.Landscape = DefaultToLandscape
        MyDoc.DefaultPageSettings.Margins = New Printing.Margins(50, 50, 50, 50)
        PageSetup.Document = MyDoc
        ' The color setting and print flags are stored only when the user confirms. Cancel prints
        ' nothing and leaves the earlier flags in place.
        If PageSetup.ShowDialog() = DialogResult.OK Then
            MyDoc.DefaultPageSettings.Color = ColorPrint
            bColorPrint = ColorPrint
            bPrintMeasureInfo = PrintMeasureInfo
            bPrintDeviceInfo = PrintDeviceInfo
            bDefaultToLandscape = DefaultToLandscape
            MyDoc.Print()
        End If
    End Sub
    Sub PrintGraphNoDialog(ByVal MeasureInfo As Boolean, ByVal DeviceInfo As Boolean, ByVal Landscape As Boolean, ByVal PrinterName As String, ByVal DefaultToLandscape As Boolean, ByVal ColorPrint As Boolean)
        ' Page orientation comes from Landscape. DefaultToLandscape is only stored in
        ' bDefaultToLandscape and does not change this page's orientation.
        MyDoc.DefaultPageSettings.Landscape = Landscape
        bPrintMeasureInfo = MeasureInfo
        bPrintDeviceInfo = DeviceInfo
        bDefaultToLandscape = DefaultToLandscape
        MyDoc.PrinterSettings.PrinterName = PrinterName
        MyDoc.DefaultPageSettings.Color = ColorPrint
        bColorPrint = ColorPrint
        MyDoc.Print()
    End Sub


    Public Function GetPicture() As Image
        ' Returns the object held in ctlBitmap itself, not a new image.
        GetPicture = ctlBitmap
    End Function
    Sub Preview2File(ByVal Filename As String, ByVal JPEGFile As String)
        GetPreview(Filename)
        ctlBitmap.Save(JPEGFile)
        ' GetPreview has already set CurrentFile to Filename, so this reloads that same file once
        ' preview mode is back to 0.
        If CurrentFile > "" Then LoadFromFile(CurrentFile)
    End Sub
    Function GetPreview(ByVal Filename As String) As Image
        ' Preview mode is 1 only while this file is loaded and reset to 0 just before returning.
        iPreviewMode = 1
        CurrentFile = Filename
        LoadFromFile(Filename)
        ' After the load, a failed checksum is marked by red bold text at (40, 40) on the
        ' control's graphics. The font and brush are disposed once it is drawn.
        If CheckSumFailed = True Then
            Dim myFont As New Font("Arial", 12, FontStyle.Bold)
            Dim mySolidBrush As New SolidBrush(Color.Red)
            ctlGraphics.DrawString("Checksum Failure", myFont, mySolidBrush, 40, 40)
            myFont.Dispose()
            mySolidBrush.Dispose()
        End If
        GetPreview = ctlBitmap
        iPreviewMode = 0
    End Function

    Function CreateReport() As String
        Dim Report As String
        Dim JPEGName As String
        ' Create a popup report.
        ' First, create the graphic
        RaiseEvent GetOptions(Me, New System.EventArgs)
        ' The JPEG goes next to the current file, in its folder, with BaseFilename's result plus
        ' ".jpg".
        JPEGName = IO.Path.Combine(IO.Path.GetDirectoryName(CurrentFile), BaseFilename(CurrentFile) & ".jpg")
        SavePicture(JPEGName, False, False, bInvertJPEG, iJPEGQuality, True)

        ' The report is centered HTML: the picture at width 640 with border 3, then two-column
        ' tables of TraceInfo and DeviceInfo.
        Report = "<center>"
        Report = Report & "<img border=3 width=640 src=" & Chr(34) & JPEGName & Chr(34) & ">" & vbCrLf
        Report = Report & HTMLTable("Measurement Parameters", 2, TraceInfo)
        Report = Report & HTMLTable("Device Information", 2, DeviceInfo)
        Report = Report & "</center>"
        Return Report
    End Function
#Region "Scale"
    '------------------------------------------------------------
    ' Properties to set / get the style of the "UserControl"
    '------------------------------------------------------------
    Public Property XLabel() As String
        Get
            Return xLbl
        End Get
        Set(ByVal Value As String)
            xLbl = Value
        End Set
    End Property


    Public Property YLabel() As String
        Get
            Return yLbl
        End Get
        Set(ByVal Value As String)
            yLbl = Value
        End Set
    End Property

    Public Property XGridLines() As Boolean
        Get
            Return bXGridLines
        End Get
        Set(ByVal Value As Boolean)
            bXGridLines = Value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    Public Property YGridLines() As Boolean
        Get
            Return bYGridLines
        End Get
        Set(ByVal Value As Boolean)
            bYGridLines = Value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    ''' <summary>
    ''' Turning autoscale off while data is loaded reloads the default scale from the file. Turning
    ''' it on stores the current limits as the defaults after the redraw.
    ''' </summary>
    Public Property AutoScale() As Boolean
        Get
            Return mAutoScale
        End Get
        Set(ByVal Value As Boolean)
            mAutoScale = Value
            If Not mAutoScale And HaveData Then
                GetDefaultScaleFromFile(True)
            End If
            If bAutoRedraw Then SetUpControl()
            If mAutoScale Then
                DefMinY = MinY
                DefMaxY = MaxY
                DefStepY = StepY
                DefMinX = MinX
                DefMaxX = MaxX
            End If
        End Set
    End Property

    Public Property ShowMarkerTable() As Boolean
        Get
            Return bShowMarkerTable
        End Get
        Set(ByVal Value As Boolean)
            bShowMarkerTable = Value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property
    Public Property MinimumY() As Single
        Get
            Return CSng(MinY)
        End Get
        Set(ByVal Value As Single)
            ' Setting a Y limit switches autoscale off through the field, bypassing the AutoScale
            ' setter, so no default scale is reloaded.
            MinY = Value
            mAutoScale = False
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    Public Property MaximumY() As Single
        Get
            Return CSng(MaxY)
        End Get
        Set(ByVal Value As Single)
            MaxY = Value
            mAutoScale = False
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

    Public Property YResolution() As Single
        Get
            Return CSng(StepY)
        End Get
        Set(ByVal Value As Single)
            ' Unlike the Y limits, changing the step leaves autoscale as it is.
            StepY = Value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property
    Public ReadOnly Property Locked() As Boolean
        Get
            ' Reports locked whenever traceForm holds an object.
            Return Not (traceForm Is Nothing)
        End Get
    End Property
    Public Sub DefaultScale()
        GetDefaultScaleFromFile(True)
        If bAutoRedraw Then SetUpControl()
    End Sub
#End Region

End Class
