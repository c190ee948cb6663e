' Holds the state of a graph-viewing user control: display and print flags, a color scheme, marker
' and limit-line settings, trace and overlay arrays, and the context-menu items that act on them.
' Field initializers run before the constructor body, so the current-user registry key and the
' scale delegate exist before InitializeComponent builds the controls. The constructor then reads
' the saved marker style from the registry. Dispose releases the designer's component container
' before handing off to the base control.
Imports TraceEdit
Imports ZalreRo.SuperH
Imports ZalreRo.modTableCalc
Imports System.Drawing.Imaging
Imports Viewers
Imports Microsoft.Win32

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    Dim globalTitleColor As Color = Color.White
    Dim globalSubTitleColor As Color = Color.White
    ''' <summary>
    ''' As New applies to both names, so each starts as a separate empty Rectangle at origin with
    ''' zero size.
    ''' </summary>
    Dim titleBox, subTitleBox As New Rectangle
    Dim dragInitiator As Boolean = False
    Public InvertedColor As Color = Color.Black
    Public IsResizing As Boolean = False
    Public MarkerAppVersionCutoff As Double = 4.0
    Public AppVersion As Double = 0.0
    Dim mPenWidth As Integer = 1
    Dim bDrawXLabels As Boolean = False
    Dim bAutoRedraw As Boolean = False
    Dim bXGridLines As Boolean = False
    Dim bYGridLines As Boolean = True
    Dim bAutoScale As Boolean = False
    Dim bPrintMeasureInfo As Boolean = True
    Dim bPrintDeviceInfo As Boolean = True
    Dim bDefaultToLandscape As Boolean = True
    Dim bColorPrint As Boolean = True
    Dim bSmoothingScroll As Boolean = False
    Dim bWeightAverage As Boolean = False

    Dim bExportMag2 As Boolean = True                                 'Support for common file format for internal use.

    ''' <summary>
    ''' WithEvents lets handler methods bind to these menu items through Handles clauses rather than
    ''' explicit AddHandler calls.
    ''' </summary>
    Friend WithEvents menuEditTowerName As System.Windows.Forms.MenuItem
    Friend WithEvents menuSaveDataFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerPreset As System.Windows.Forms.MenuItem
    Friend WithEvents menuSavePreset As System.Windows.Forms.MenuItem
    Friend WithEvents menuLoadPreset As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents menuLimitLinePreset As System.Windows.Forms.MenuItem
    Friend WithEvents menuSaveLimitLinePreset As System.Windows.Forms.MenuItem
    Friend WithEvents menuLoadLimitLinePreset As System.Windows.Forms.MenuItem

    Dim isDualOverlay As Boolean = False
    Dim isDietPepsiDualDisplay As Boolean = False
    Dim markerEntryKeypress As Boolean = False
    Dim preset As New Preset.Preset
    ''' <summary>
    ''' CreateSubKey opens the key writable and creates it if absent, and it runs once for every
    ''' instance as a field initializer, before the constructor body.
    ''' </summary>
    Dim currentFolderRegKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\CYRIREX\CurrentApp")
    Dim IsRaptor As Boolean = True
    ''' <summary>
    ''' Wraps RaptorCAAGetDefaultScaleFromFile as a delegate, so the default scale can be fetched
    ''' later by invoking this field.
    ''' </summary>
    Dim RaptorGetGraphScale As RaptorGraphScale = New RaptorGraphScale(AddressOf RaptorCAAGetDefaultScaleFromFile)
    Dim sphScales As New GraphScales

#Region " Picture Box Declarations "



#End Region

#Region " General Membership Declarations "

    ''' <summary>
    ''' The literal integer keys are converted to their decimal strings when stored, so lookups must
    ''' pass strings; for example the key "17" yields DrawModes.ReturnLoss and "12" yields
    ''' DrawModes.LogMag2.
    ''' </summary>
    Dim raptorGraphToDrawModeMap As New Dictionary(Of String, DrawModes) From {{2, DrawModes.VSWR}, {17, DrawModes.ReturnLoss}, {18, DrawModes.DistRL}, {19, DrawModes.CableLoss}, {3, DrawModes.Phase}, {4, DrawModes.Smith}, {1, DrawModes.LogMag}, {20, DrawModes.DistSWR}, {8, DrawModes.Real}, {9, DrawModes.Imaginary}, {10, DrawModes.RealImp}, {11, DrawModes.ImaginaryImp}, {16, DrawModes.ZMagnitude}, {15, DrawModes.LinearMag}, {5, DrawModes.InvSmith}, {12, DrawModes.LogMag2}}
    Public sOperatorName As String = ""
    Public sTowerName As String = ""
    Public sTitle As String = ""
    Public sSubtitle As String = ""
    Public sViewMode As String = ""
    Public PrintTableRows As Integer = 0
    Public PrintTableHeight As Integer = 0
    Public iMouseMode As MouseModes = MouseModes.Position
    Public iPreviewMode As Integer = 0
    Public bIHaveChanged As Boolean = False
    Public bShowMarkerTable As Boolean = False
    Public bSnaptoPoint As Boolean = False
    Public bShowMarkerNumbers As Boolean = True
    Public iMarkerRows As Integer = 6
    ''' <summary>
    ''' The upper bound is 8, so the array holds nine entries, indexed 0 through 8.
    ''' </summary>
    Public VisibleMarkerRows(8) As Integer
    Public bAllowMarkers As Boolean = True
    Public bCompressMarkerTable As Boolean = False
    Public MarkerUbound As Integer = 7
    Public BoxCount As Integer = 0
    ''' <summary>
    ''' Declared with upper bound 3, giving four slots, indexed 0 through 3; slots start as Nothing
    ''' until assigned.
    ''' </summary>
    Public GraphBoxes(3) As GraphBox
    Public HaveData As Boolean = False
    Public cGridColor As Color = Color.FromArgb(100, 100, 100), cBackground As Color = Color.Black, cPlotFrame As Color = Color.WhiteSmoke, cActivePlotFrame As Color = Color.Red, cTextColor As Color = Color.White
    Public cDataLine As Color = Color.Yellow, cGhostTrace As Color = Color.DarkGray, cTableFore As Color = Color.Black, cTableBack As Color = Color.FromArgb(154, 255, 245), cTableHilite As Color = Color.Red, cLimitLines As Color = Color.Turquoise
    Public cMarkerColor As Color = Color.FromArgb(0, 255, 0)
    Public cMarkerActiveColor As Color = Color.FromArgb(255, 0, 0)

    Public MFreqLeft As Integer = 0
    Public MDeltaLeft As Integer = 0
    Public MFreqTop As Integer = 0
    Public MFreqRH As Integer = 0
    Public MFreqWidth As Integer = 0
    Public CheckSumFailed As Boolean = False
    Public UnsupportedMeasurement As Boolean = False

#End Region

#Region " Device Information "

    Public DisplayInfo As DeviceInfo


#End Region

#Region " Trace Information Declarations "

    Public InputTraces() As TraceData
#End Region

#Region " View Mode Declarations "

#End Region

#Region " Print Configuration Declarations "


    Dim bJPEGSummary As Boolean = True
    Dim bJPEGDevice As Boolean = True
    Dim iFontSize As Integer = 9

#End Region

#Region " Graph Math "

    Dim bTraceSmoothing As Boolean = False
    Dim bTraceMath As Boolean = False
    Dim iTraceMathMode As Integer = 0
    Dim bShowGhostTrace As Boolean = True
    Dim bInvertJPEG As Boolean = False
    Dim iJPEGQuality As Integer = 80

    Public SmoothingPercent As Single = 1.0
    Public ApertureValue As Single = 0.05
#End Region

#Region " Overlay Declarations "

    ''' <summary>
    ''' Sized by OverlayUBound, so it holds OverlayUBound + 1 entries.
    ''' </summary>
    Public Overlays(OverlayUBound) As OverlayStructure
#End Region

    Public DistUnits As DistanceUnits = DistanceUnits.Meters

    Public Exports2pRI As Boolean = True        'Introduce Convert Flag for future use.

    Dim bShowMessages As Boolean = True
    Public IsSPHVnaMode As Boolean = False

    ''' <summary>
    ''' Created at field initialization and declared WithEvents, so its print events can be handled
    ''' through Handles clauses for as long as the control lives.
    ''' </summary>
    Friend WithEvents MyDoc As New System.Drawing.Printing.PrintDocument

    Public CableLossMin As Double = 0
    Public CableLossMax As Double = 0

    ''' <summary>
    ''' InitializeComponent must run first so designer-created controls exist before any setting is
    ''' applied.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Opened read-only; when the key is missing, the registry step is skipped and iMarkerType
        ' keeps whatever value it already had.
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", False)
        If regKey IsNot Nothing Then
            ' An absent "Marker Type" value defaults to 1 and yields Triangle; any other integer,
            ' such as 0 or 2, yields Line. A stored value that cannot convert to Integer makes
            ' CInt throw.
            If CInt(regKey.GetValue("Marker Type", 1)) = 1 Then
                iMarkerType = MarkerTypes.Triangle
            Else
                iMarkerType = MarkerTypes.Line
            End If
            ' Closed here because the key is only needed for this one read.
            regKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Managed components are released only when disposing is True; the base Dispose runs in every
    ''' case.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' These menu items belong to the designer-built menus and are created in InitializeComponent,
    ''' which the constructor calls first.
    ''' </summary>
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents PopupGraphMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents menuCopy2Clip As System.Windows.Forms.MenuItem
    Friend WithEvents menuSaveFile As System.Windows.Forms.MenuItem
    Friend WithEvents menuSaveBitmap As System.Windows.Forms.MenuItem
    Friend WithEvents menuExport As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents menuUndoZoom As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A second context menu, separate from PopupGraphMenu, holding the node-editing and
    ''' horizontal/vertical placement items declared below.
    ''' </summary>
    Friend WithEvents PopupLineMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents menuDeleteNode As System.Windows.Forms.MenuItem
    Friend WithEvents menuAddNode As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditNode As System.Windows.Forms.MenuItem
    Friend WithEvents menuHorzLeft As System.Windows.Forms.MenuItem
    Friend WithEvents menuHorzRight As System.Windows.Forms.MenuItem
    Friend WithEvents menuVertLeft As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents menuCopyBitmap As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents menuVertRight As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewLimitLines As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewMarkerTable As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMouseFunctions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseDistance As System.Windows.Forms.MenuItem
    Friend WithEvents menuMousePosition As System.Windows.Forms.MenuItem

End Class
