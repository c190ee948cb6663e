' Sets up a plot user control for traces, markers, limit lines and printing, and declares the
' settings it starts from. Construction runs in a fixed order. Field initializers run right after
' MyBase.New, so the registry key held in the currentFolderRegKey field is created before the
' constructor body reads it. Next, InitializeComponent builds the designer parts. Last, the marker
' style is loaded from the current user's registry.
Imports System.BitConverter
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Checksum

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose call passes True and releases the designer components; a
        ' finalizer call skips that step because those managed objects may already be gone.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base control is released whichever way Dispose was called, so this line must stay
        ' outside the If block.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Painting goes to an off-screen buffer first, which stops the plot flickering on each
        ' redraw.
        Me.DoubleBuffered = True
        ' This local hides the currentFolderRegKey field and opens the same key read-only. The
        ' field initializer has already created the key, so Nothing is only expected if that
        ' creation failed.
        Dim currentFolderRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", False)
        If currentFolderRegKey IsNot Nothing Then
            ' A missing "Marker Type" value defaults to 1 and gives the inverted triangle, and any
            ' other number selects the line marker. A stored value that CInt cannot convert throws
            ' here, during construction.
            If CInt(currentFolderRegKey.GetValue("Marker Type", 1)) = 1 Then
                iMarkerType = modPlots.MarkerTypes.InvertedTriangle
            Else
                iMarkerType = modPlots.MarkerTypes.Line
            End If
            ' Only this read-only handle is closed; the field's key stays open.
            currentFolderRegKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' WithEvents lets the class handle this table's events through Handles clauses.
    ''' </summary>
    Private WithEvents markerTable As MarkerTable

    Friend TraceStatus As Integer = 0

    Public globalTitleColor As Color = Color.White
    Public globalSubTitleColor As Color = Color.White
    Public dragInitiator As Boolean = False

    Private InvertedColor As Color = Color.Black
    Private isTrackingGeneratorMeasurement As Boolean = False
    Private isNormalizedTrackingGeneratorMeasurement As Boolean = False
    Private isMaxMinHoldEnable As Boolean = False
    Private CarrierTraceDisplay As Integer = 0
    Public spanValue As Double = 0

    Public mAutoScale As Boolean = True
    Public mPenWidth As Integer = 1
    Public bInvertJPEG As Boolean = False    ' Invert Colors on the PrireVel
    Public iJPEGQuality As Integer = 80
    Public bPrintMeasureInfo As Boolean = True

    Public bDefaultToLandscape As Boolean = True

    Public bColorPrint As Boolean = True
    Public bPrintDeviceInfo As Boolean = True
    Public bSmoothingScroll As Boolean = False
    Public bWeightAverage As Boolean = False


    Public bSnaptoPoint As Boolean = True
    Public IsResizing As Boolean = False
    Public bAutoRedraw As Boolean = True
    Public bXGridLines As Boolean = False
    Public bYGridLines As Boolean = True
    Public BlockMouseEvents As Boolean = False
    Public bMeasurementWindow As Boolean = False
    Public MeasurementWidth As Integer = 0
    Public MeasurementHeight As Integer = 0

    ''' <summary>
    ''' VB array bounds are upper indices, so each of these is a 16 by 16 grid indexed 0 to 15.
    ''' </summary>
    Public MeasurementText(15, 15), MeasurementText_temp(15, 15) As String
    Public limitextension As Boolean = False
    Friend isOpenedReadOnly As Boolean = False
    Dim markerEntryKeypress As Boolean = False

    Public preset As New Preset.IXREMEXPreset
    ''' <summary>
    ''' This key is opened with write access and is created if it is absent, on every construction
    ''' of the control.
    ''' </summary>
    Dim currentFolderRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CYRIREX\CurrentApp")

    Private isFrequencyChanged As Boolean = False

    ''' <summary>
    ''' Marker modes are kept as display strings, in this order.
    ''' </summary>
    Private markerModes As New List(Of String) From {"Normal", "Delta", "Off"}
    Private traceNumbers As New List(Of String) From {"1", "2", "3", "4", "5", "6"}
    Private markerRef As New List(Of String)

    Friend bMouseDown As Boolean = False
    ''' <summary>
    ''' Starts out pointing at DefaultTransform, so the delegate is never Nothing unless something
    ''' assigns Nothing to it.
    ''' </summary>
    Friend fixMkrTransformFunc As AmplitudeTransform = AddressOf DefaultTransform
    Friend bUpperLimitRelFreq As Boolean = False
    Friend bUpperLimitRelAmp As Boolean = False
    Friend bLowerLimitRelFreq As Boolean = False
    Friend bLowerLimitRelAmp As Boolean = False

    Public NoteCount As Integer = 0
    ''' <summary>
    ''' Eight slots, 0 to 7. In ActiveNote and SelectedNote, -1 means no note.
    ''' </summary>
    Friend Annotations(7) As Notation
    Friend ActiveNote As Integer = -1
    Friend SelectedNote As Integer = -1
    Friend sOperatorName As String = ""
    Friend sTowerName As String = ""
    Friend nCurrentView As ViewModes = ViewModes.Spectrum
    Friend sTitle As String = ""
    Friend sSubtitle As String = ""
    Friend sViewMode As String = ""

    Friend PrintTableRows As Integer = 0

    Friend iMouseMode As MouseModes = MouseModes.Position
    Friend bCanZoom As Boolean = True
    Friend iPreviewMode As Integer = 0
    Public bIHaveChanged As Boolean = False

    Friend bShowMarkerNumbers As Boolean = True
    Friend bAllowMarkers As Boolean = True
    Friend bMarker1asReference As Boolean = False

    Public bCompressMarkerTable As Boolean = False

    Private iMarkerRows As Integer = 6
    ''' <summary>
    ''' Twelve entries, 0 to 11.
    ''' </summary>
    Public VisibleMarkerRows(11) As Integer

    Public bMarkerConcert As Boolean = True

    ''' <summary>
    ''' Markers, Markers_THD and FixMarkers each have 46 slots, 0 to 45, so the same index can be
    ''' used across all three.
    ''' </summary>
    Public Markers(45) As MarkerDef
    Public Markers_THD(45) As MarkerDef_EM
    Public FixMarkers(45) As MarkerDef

    Friend ActiveMarker As Integer = 0

    Public bTraceSmoothing As Boolean = False
    Public SmoothingPercent As Single = 1

    Public bTraceMath As Boolean = False
    Public iTraceMathMode As Integer = 0

    Public bShowGhostTrace As Boolean = True

    ' Limit Lines
    Public LimitLines(1, 2, 320) As Single
    ''' <summary>
    ''' One node count per limit line. This matches the first dimension of LimitLines, which holds 2
    ''' lines, 3 values per node and up to 321 nodes.
    ''' </summary>
    Public LimitNodeCount(1) As Short
    Public bAllowLimitLines As Boolean = True

    ''' <summary>
    ''' -1 in ActiveLine or ActiveNode means no limit line or node is selected.
    ''' </summary>
    Public ActiveLine As Integer = -1
    Public ActiveNode As Integer = -1

    Friend MFreqLeft As Integer = 0
    Friend MDeltaLeft As Integer = 0
    Friend MFreqTop As Integer = 0
    Friend MFreqRH As Integer = 0
    Friend MFreqWidth As Integer = 0

    Public ZeroSpan As Boolean = False
    Public ZeroSpanSweepTime As Double = 0
    ''' <summary>
    ''' The centre and span fields come in six numbered copies, which matches the six traces in
    ''' traceNumbers and the trace menus.
    ''' </summary>
    Public FreqCenter As Double = 0
    Public FreqCenter2 As Double = 0
    Public FreqCenter3 As Double = 0
    Public FreqCenter4 As Double = 0
    Public FreqCenter5 As Double = 0
    Public FreqCenter6 As Double = 0
    Public Impedance As Double = 50.0

    Public FreqSpan As Double = 0
    Public FreqSpan2 As Double = 0
    Public FreqSpan3 As Double = 0
    Public FreqSpan4 As Double = 0
    Public FreqSpan5 As Double = 0
    Public FreqSpan6 As Double = 0

    Public ChannelPowerWidth As Double = 0
    Public AdjChannelPowerWidth As Double = 0
    Public AltChannelPowerWidth As Double = 0
    Public ChannelSpacing As Double = 0

    Public ObwXdbStartFreq As Double = 0
    Public ObwXdbStopFreq As Double = 0

    Friend RefLevelOffset As Single = 0.0

    Public ActiveMeasurement As Integer = 0
    Friend sUnits As String = "dBm"
    Friend sDeltaUnits As String = "dB"
    Public HaveData As Boolean = False

    Friend bDrawXLabels As Boolean = False

    Public isTrigger As Boolean = False

    ''' <summary>
    ''' Same RGB value as the default note background cNoteBack.
    ''' </summary>
    Friend MyYellow As Color = Color.FromArgb(255, 255, 125)

    'helper class to implement auto scaling
    Public ampTransform As New AmplitudeScaler

    'Drawing Attributes
    Friend cGridColor As Color = Color.FromArgb(100, 100, 100)
    ''' <summary>
    ''' These colors are the starting defaults for drawing, and each one can be reassigned at run
    ''' time.
    ''' </summary>
    Friend cBackground As Color = Color.Black
    Friend cPlotFrame As Color = Color.WhiteSmoke
    Friend cTextColor As Color = Color.White
    Friend cDataLine As Color = Color.Yellow
    Friend cGhostTrace As Color = Color.DarkGray
    Friend cTableFore As Color = Color.Black
    Friend cTableBack As Color = Color.FromArgb(154, 255, 245)
    Friend cTableHilite As Color = Color.Red
    Friend cLimitLines As Color = Color.Green
    Friend cMarkerColor As Color = Color.FromArgb(0, 255, 0)
    Friend cNoteText As Color = Color.Black
    Friend cNoteBack As Color = Color.FromArgb(255, 255, 125)

    Friend iFontSize As Integer = 9  ' default size for window.

    Friend bShowMarkerTable As Boolean = False

    ' Limit Lines, Show
    Friend bShowLimitLines() As Boolean = {False, False}
    ''' <summary>
    ''' Five overlay slots, 0 to 4.
    ''' </summary>
    Friend Overlays(4) As modPlots.OverlayStructure

    Dim CheckSumFailed As Boolean = False

    Public bJPEGSummary As Boolean = True
    Public bJPEGDevice As Boolean = True
    Public bShowMessages As Boolean = True

    ''' <summary>
    ''' The print document is created together with the control, and WithEvents lets its events be
    ''' handled in the class.
    ''' </summary>
    Friend WithEvents MyDoc As New System.Drawing.Printing.PrintDocument

#Region "3 Trace Edit"
    ''' <summary>
    ''' The text matches the menu captions below, so a selected item's text can be compared directly
    ''' with this value.
    ''' </summary>
    Friend ActiveTrace As String = "Trace 1"

    ''' <summary>
    ''' TraceMenu and MkrTraceMenu each get their own six items, because one MenuItem instance
    ''' cannot belong to two menus at once.
    ''' </summary>
    Private WithEvents TraceMenu As New ContextMenu
    Private WithEvents MkrTraceMenu As New ContextMenu
    Private WithEvents TraceItem1 As New MenuItem("Trace 1")
    Private WithEvents TraceItem2 As New MenuItem("Trace 2")
    Private WithEvents TraceItem3 As New MenuItem("Trace 3")
    Private WithEvents TraceItem4 As New MenuItem("Trace 4")
    Private WithEvents TraceItem5 As New MenuItem("Trace 5")
    Private WithEvents TraceItem6 As New MenuItem("Trace 6")

    Private WithEvents MkrItem1 As New MenuItem("Trace 1")
    Private WithEvents MkrItem2 As New MenuItem("Trace 2")
    Private WithEvents MkrItem3 As New MenuItem("Trace 3")
    Private WithEvents MkrItem4 As New MenuItem("Trace 4")
    Private WithEvents MkrItem5 As New MenuItem("Trace 5")
    Private WithEvents MkrItem6 As New MenuItem("Trace 6")
#End Region

    ''' <summary>
    ''' Starts at one trace, out of the six the menus offer.
    ''' </summary>
    Public TraceCount As Integer = 1

    Public MyYPos As Single = 1

End Class
