' Declares the fields of a WinForms UserControl partial class; no methods are shown here. Most
' fields come in pairs or groups: bitmaps with graphics objects, two data models, current and
' default axis bounds, X and Y arrays with jagged selector arrays over them, and colors. Menu
' items are declared WithEvents so handlers elsewhere can bind to them through Handles clauses.
' Five public EventHandler events are how the control notifies its host. Every reference field
' here starts as Nothing until other code assigns it.
Imports System.Runtime.InteropServices
Imports System.Math
Imports Preset
Imports System.Linq
Imports TraceEdit
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D
Imports PrireVel.IXREMEX
Imports Checksum
Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl
    Public Version As Single

    ''' <summary>
    ''' With MinReferenceLevel this gives a span of 130 - (-250) = 380, so a reference level that is
    ''' clamped to these two constants can never fall outside that 380-wide band.
    ''' </summary>
    Private Const MaxReferenceLevel As Integer = 130 'dBm
    Private Const MinReferenceLevel As Integer = -250   'dBm
    ''' <summary>
    ''' The value 9999 lies far above MaxReferenceLevel (130), so it cannot be confused with any
    ''' level inside the allowed span.
    ''' </summary>
    Private Const InvalidMarkerPower As Integer = 9999 'dBm
#Region "Member data"

    ''' <summary>
    ''' Bitmap and Graphics are both IDisposable, so code that replaces these fields should dispose
    ''' the old instance first or its GDI resources stay held until finalization.
    ''' </summary>
    Private formBitmap As Bitmap
    Private ctlBitmap As Bitmap

    Private formGraphics As Graphics
    Private ctlGraphics As Graphics

    Private SmoothingBox As MyBox

    Private sMeasurementMode As String

    ''code added in december-2010 for Measurment grid(Sweep,Spoctrm and Advance).

    Private editMarkerNum As Integer
    ''' <summary>
    ''' Both models share the BaseDataModel type, so the same code can read either one.
    ''' </summary>
    Private ixremexModel As BaseDataModel
    Private overlayModel As BaseDataModel

    ''' <summary>
    ''' The three CustomPopup references stay Nothing until constructed, so callers must check them
    ''' before use.
    ''' </summary>
    Private markerModeControl As CustomPopup
    Private markerRefControl As CustomPopup
    Private traceSelectControl As CustomPopup

#End Region

#Region " Windows Control Designer generated code "

    'Required by the Windows Control Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region "template"
    ''' <summary>
    ''' Because the value is negative, it can never match a zero-based array or List index.
    ''' </summary>
    Private Const InvalidMarker As Integer = -1
#End Region
#Region "limit line"
    '---------------- Limit line data -----------------------

#End Region

    '------------ Trace Annotation -----------------------

    '---- widget data from parent clsSAance

    '-------- Display (Zoom) Options ----------------
    '------------- widget data -------------
    Public centerfreqval As Double

    '--------------- Marker data -----------------------
    Private iMarkerType As MarkerTypes
    ''' <summary>
    ''' A Boolean field starts as False, so this flag is off until code sets it.
    ''' </summary>
    Private bDeltaActive As Boolean

    'Xrsm Trace math
    'Xrsm Ghost trace
    '------------------- Limit line data -------------------

    '--------------------- Active Window info -----------------------

    '------------------ trace data --------------------
    Private MaxX As Double
    ''' <summary>
    ''' Each current bound has a Def counterpart, which allows the current bounds to be reset from
    ''' the defaults. All of them start at 0.0, so min and max are equal until assigned.
    ''' </summary>
    Private MinX As Double
    Private MaxY As Double
    Private MinY As Double
    Private StepY As Double
    Private DefStepY As Double
    Private DefMaxX As Double
    Private DefMinX As Double
    Private DefMaxY As Double
    Private DefMinY As Double
    ''' <summary>
    ''' None of these arrays is allocated by its declaration, so reading Length or indexing before
    ''' assignment throws NullReferenceException.
    ''' </summary>
    Private MyX() As Double
    Private MyY() As Double
    Private MyZ() As Double
    ''' <summary>
    ''' Numbered X and Y arrays come in matching pairs, 1 through 5. Each Y array needs at least as
    ''' many elements as its X partner for index-aligned access.
    ''' </summary>
    Private MyX1() As Double
    Private MyY1() As Double
    Private MyX2() As Double
    Private MyY2() As Double
    Private MyX3() As Double
    Private MyY3() As Double
    Private MyX4() As Double
    Private MyY4() As Double
    Private MyX5() As Double
    Private MyY5() As Double

    ''' <summary>
    ''' Jagged arrays: each outer element is a separate Double() that may differ in length from the
    ''' others. Both the outer array and each inner array are Nothing until assigned.
    ''' </summary>
    Private TraceXSelector()() As Double
    Private TraceYSelector()() As Double

    Private MydBm() As Double

    Private iUnits As Integer
    ''' <summary>
    ''' Despite its i prefix, this field is a Double, so it can hold fractional values.
    ''' </summary>
    Private iMul As Double
    Private XZero As Boolean
    Private DistX0 As Integer
    Private DistY0 As Integer
    Private xLbl As String
    Private yLbl As String
    Private ParamBoxTop As Integer
    Private ParamBoxHeight As Integer
    ''' <summary>
    ''' The list is Nothing until a New List is assigned, so Add or Count before then throws.
    ''' </summary>
    Private markerTableModel As List(Of IXREMEX.MarkerInfo)

    '---------------- Mouse --------------------------
    Private MyMouse As MouseLocation
    Private GraphBox As MyBox

    '--------------- Measurement table --------------------
    Private MyTarget As MyBox


    Private TraceData As String


    ''' <summary>
    ''' In VB, RaiseEvent with no subscribers does nothing, so the host does not have to handle any
    ''' of these events.
    ''' </summary>
    Public Event MouseModeChange As EventHandler
    Public Event SavedDataFile As EventHandler
    Public Event TitleChanged As EventHandler
    Public Event GetOptions As EventHandler
    Public Event OpenThisFile As EventHandler

    Private CurrentFile As String

    ''' <summary>
    ''' A Const declared with no access modifier inside a class is Private.
    ''' </summary>
    Const MB_TOPMOST As Integer = &H40000

    ''' <summary>
    ''' Color is a structure, so each field starts as Color.Empty rather than Nothing until it is
    ''' assigned.
    ''' </summary>
    Private ActiveMkrColor As Color
    Private InActiveMkrColor As Color
    Private UpperLimitLineColor As Color
    Private LowerLimitLineColor As Color
    Private TraceAColor As Color
    Private TraceBColor As Color
    Private TraceCColor As Color
    Private ChildWindowBackClr As Color
    Private ChangeTextClr As Color
    Private TraceDColor As Color
    Private TraceEColor As Color
    Private TraceFColor As Color

    '**********************************************************************
    Private semMask As SemMask
    ''' <summary>
    ''' Assigning a new instance to a WithEvents field moves its Handles-clause handlers to that
    ''' instance. Assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents menuTraceEditor As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileOperatorName As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileTowerName As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerPreset As MenuItem
    Friend WithEvents menuSavePreset As MenuItem
    Friend WithEvents menuLoadPreset As MenuItem
    Friend WithEvents MenuItem23 As MenuItem
    Friend WithEvents menuLimitLinePreset As MenuItem
    Friend WithEvents menuSaveLimitLines As MenuItem
    Friend WithEvents menuLoadLimitLines As MenuItem
    ''' <summary>
    ''' This is a ContextMenuStrip with ToolStripMenuItem entries, unlike the older ContextMenu and
    ''' MenuItem types used by PopupGraphMenu and PopupLineMenu.
    ''' </summary>
    Friend WithEvents markerModeMenu As ContextMenuStrip
    Friend WithEvents NormalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeltaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FixedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OFFToolStripMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' Declared WithEvents, so events raised by this form reach handlers that have Handles clauses
    ''' on this field.
    ''' </summary>
    Friend WithEvents traceForm As TraceForm
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents PopupGraphMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents menuCopy2Clip As System.Windows.Forms.MenuItem
    Friend WithEvents menuSaveFile As System.Windows.Forms.MenuItem
    Friend WithEvents menuSaveBitmap As System.Windows.Forms.MenuItem
    Friend WithEvents menuExport As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents menuUndoZoom As System.Windows.Forms.MenuItem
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
    ''' <summary>
    ''' The field has the same name as its type. Inside the class, the unqualified name refers to
    ''' this field, not to the type.
    ''' </summary>
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents menuVertRight As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewLimitLines As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewMarkerTable As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMouseFunctions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseDistance As System.Windows.Forms.MenuItem
    Friend WithEvents menuMousePosition As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseZoom As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerSnap2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextSize As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextLargest As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextLarger As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextMedium As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextSmaller As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextSmallest As System.Windows.Forms.MenuItem
    Friend WithEvents menuClipboard As System.Windows.Forms.MenuItem
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkersNumbers As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerLine As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerInverted As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileTitle As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileSubtitle As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMarkersHead As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewLimitLinesUpper As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewLimitLinesLower As System.Windows.Forms.MenuItem
    Friend WithEvents menuDisplayOptions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseDragOverlay As System.Windows.Forms.MenuItem
    Friend WithEvents NodeTip As System.Windows.Forms.ToolTip
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNoteAdd As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAnnotations As System.Windows.Forms.MenuItem

    '*** from CP3000 ******
    Private Trace1Parameters As String
    ''' <summary>
    ''' Declared alongside Trace1Parameters with the same String type.
    ''' </summary>
    Private Trace2Parameters As String
    Private filePathName As String

    '_______________________________________________________________________________________

#Region " ActiveTRcae "
#End Region

#Region "Markers properties-k"

#End Region

    ''' <summary>
    ''' ToolBarButton has no Click event of its own; clicks arrive through the owning ToolBar's
    ''' ButtonClick event, so these fields do not need to be WithEvents.
    ''' </summary>
    Private markerTraceButton As System.Windows.Forms.ToolBarButton
    Private refButton As System.Windows.Forms.ToolBarButton

End Class
