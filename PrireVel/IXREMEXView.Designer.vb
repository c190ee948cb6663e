Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents MenuNoteDelete As System.Windows.Forms.MenuItem

    Friend WithEvents MenuNoteHide As System.Windows.Forms.MenuItem

    Friend WithEvents MenuNoteShowAll As System.Windows.Forms.MenuItem

    Friend WithEvents MenuNoteEdit As System.Windows.Forms.MenuItem

    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem

    Friend WithEvents PanelEntry As System.Windows.Forms.Panel

    Friend WithEvents txtMarkerEntry As System.Windows.Forms.TextBox

    Friend WithEvents lblUnits As System.Windows.Forms.Label

    Friend WithEvents txtFocusShift As System.Windows.Forms.TextBox

    Friend WithEvents lblSmoothing As System.Windows.Forms.Label

    Friend WithEvents menuMarkersRefMarker1 As System.Windows.Forms.MenuItem

    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem

    Friend WithEvents menuMarkersResetPositions As System.Windows.Forms.MenuItem

    Friend WithEvents menuMarkersInConcert As System.Windows.Forms.MenuItem

    Friend WithEvents menuCompressMarkerTable As MenuItem

    Friend WithEvents TraceToolBar As System.Windows.Forms.ToolBar

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupGraphMenu = New System.Windows.Forms.ContextMenu()
        Me.menuDisplayOptions = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuMarkersHead = New System.Windows.Forms.MenuItem()
        Me.menuViewMarkerTable = New System.Windows.Forms.MenuItem()
        Me.menuCompressMarkerTable = New System.Windows.Forms.MenuItem()
        Me.menuMarkerSnap2 = New System.Windows.Forms.MenuItem()
        Me.menuMarkersNumbers = New System.Windows.Forms.MenuItem()
        Me.MenuItem15 = New System.Windows.Forms.MenuItem()
        Me.menuMarkersRefMarker1 = New System.Windows.Forms.MenuItem()
        Me.menuMarkersInConcert = New System.Windows.Forms.MenuItem()
        Me.menuMarkersResetPositions = New System.Windows.Forms.MenuItem()
        Me.MenuItem18 = New System.Windows.Forms.MenuItem()
        Me.menuMarkerLine = New System.Windows.Forms.MenuItem()
        Me.menuMarkerInverted = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.menuViewLimitLines = New System.Windows.Forms.MenuItem()
        Me.menuViewLimitLinesUpper = New System.Windows.Forms.MenuItem()
        Me.menuViewLimitLinesLower = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuAnnotations = New System.Windows.Forms.MenuItem()
        Me.MenuNoteAdd = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.MenuNoteEdit = New System.Windows.Forms.MenuItem()
        Me.MenuNoteHide = New System.Windows.Forms.MenuItem()
        Me.MenuNoteDelete = New System.Windows.Forms.MenuItem()
        Me.MenuItem20 = New System.Windows.Forms.MenuItem()
        Me.MenuNoteShowAll = New System.Windows.Forms.MenuItem()
        Me.MenuItem17 = New System.Windows.Forms.MenuItem()
        Me.MenuMouseFunctions = New System.Windows.Forms.MenuItem()
        Me.menuMousePosition = New System.Windows.Forms.MenuItem()
        Me.menuMouseDistance = New System.Windows.Forms.MenuItem()
        Me.menuMouseZoom = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.menuMouseDragOverlay = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.menuTextSize = New System.Windows.Forms.MenuItem()
        Me.menuTextLargest = New System.Windows.Forms.MenuItem()
        Me.menuTextLarger = New System.Windows.Forms.MenuItem()
        Me.menuTextMedium = New System.Windows.Forms.MenuItem()
        Me.menuTextSmaller = New System.Windows.Forms.MenuItem()
        Me.menuTextSmallest = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.menuClipboard = New System.Windows.Forms.MenuItem()
        Me.menuCopyBitmap = New System.Windows.Forms.MenuItem()
        Me.menuCopy2Clip = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.menuFile = New System.Windows.Forms.MenuItem()
        Me.menuSaveFile = New System.Windows.Forms.MenuItem()
        Me.menuSaveBitmap = New System.Windows.Forms.MenuItem()
        Me.menuExport = New System.Windows.Forms.MenuItem()
        Me.menuPrint = New System.Windows.Forms.MenuItem()
        Me.MenuItem16 = New System.Windows.Forms.MenuItem()
        Me.menuFileTitle = New System.Windows.Forms.MenuItem()
        Me.menuFileSubtitle = New System.Windows.Forms.MenuItem()
        Me.menuFileOperatorName = New System.Windows.Forms.MenuItem()
        Me.menuFileTowerName = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.menuUndoZoom = New System.Windows.Forms.MenuItem()
        Me.MenuItem21 = New System.Windows.Forms.MenuItem()
        Me.menuMarkerPreset = New System.Windows.Forms.MenuItem()
        Me.menuSavePreset = New System.Windows.Forms.MenuItem()
        Me.menuLoadPreset = New System.Windows.Forms.MenuItem()
        Me.MenuItem23 = New System.Windows.Forms.MenuItem()
        Me.menuLimitLinePreset = New System.Windows.Forms.MenuItem()
        Me.menuSaveLimitLines = New System.Windows.Forms.MenuItem()
        Me.menuLoadLimitLines = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.menuTraceEditor = New System.Windows.Forms.MenuItem()
        Me.PopupLineMenu = New System.Windows.Forms.ContextMenu()
        Me.menuDeleteNode = New System.Windows.Forms.MenuItem()
        Me.menuAddNode = New System.Windows.Forms.MenuItem()
        Me.menuEditNode = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.menuHorzLeft = New System.Windows.Forms.MenuItem()
        Me.menuHorzRight = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.menuVertLeft = New System.Windows.Forms.MenuItem()
        Me.menuVertRight = New System.Windows.Forms.MenuItem()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.NodeTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSmoothing = New System.Windows.Forms.Label()
        Me.PanelEntry = New System.Windows.Forms.Panel()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.txtMarkerEntry = New System.Windows.Forms.TextBox()
        Me.txtFocusShift = New System.Windows.Forms.TextBox()
        Me.markerModeMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NormalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeltaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FixedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OFFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TraceToolBar = New System.Windows.Forms.ToolBar()
        Me.refButton = New System.Windows.Forms.ToolBarButton()
        Me.markerTraceButton = New System.Windows.Forms.ToolBarButton()
        Me.PanelEntry.SuspendLayout()
        Me.markerModeMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'PopupGraphMenu
        '
        Me.PopupGraphMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuDisplayOptions, Me.MenuItem4, Me.MenuMarkersHead, Me.MenuItem7, Me.menuViewLimitLines, Me.MenuItem2, Me.MenuAnnotations, Me.MenuItem17, Me.MenuMouseFunctions, Me.MenuItem3, Me.menuTextSize, Me.MenuItem8, Me.menuClipboard, Me.MenuItem11, Me.menuFile, Me.MenuItem5, Me.menuUndoZoom, Me.MenuItem21, Me.menuMarkerPreset, Me.MenuItem23, Me.menuLimitLinePreset, Me.MenuItem13, Me.menuTraceEditor})
        '
        'menuDisplayOptions
        '
        Me.menuDisplayOptions.Index = 0
        Me.menuDisplayOptions.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.menuDisplayOptions.Text = "Data Display Options ..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "-"
        '
        'MenuMarkersHead
        '
        Me.MenuMarkersHead.Index = 2
        Me.MenuMarkersHead.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewMarkerTable, Me.menuCompressMarkerTable, Me.menuMarkerSnap2, Me.menuMarkersNumbers, Me.MenuItem15, Me.menuMarkersRefMarker1, Me.menuMarkersInConcert, Me.menuMarkersResetPositions, Me.MenuItem18, Me.menuMarkerLine, Me.menuMarkerInverted})
        Me.MenuMarkersHead.Text = "Data Markers"
        '
        'menuViewMarkerTable
        '
        Me.menuViewMarkerTable.Index = 0
        Me.menuViewMarkerTable.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.menuViewMarkerTable.Text = "Display Marker Table"
        '
        'menuCompressMarkerTable
        '
        Me.menuCompressMarkerTable.Index = 1
        Me.menuCompressMarkerTable.Text = "Compress Marker Table"
        '
        'menuMarkerSnap2
        '
        Me.menuMarkerSnap2.Index = 2
        Me.menuMarkerSnap2.Text = "Markers Snap to Data"
        '
        'menuMarkersNumbers
        '
        Me.menuMarkersNumbers.Index = 3
        Me.menuMarkersNumbers.Text = "Show Marker Numbers"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 4
        Me.MenuItem15.Text = "-"
        '
        'menuMarkersRefMarker1
        '
        Me.menuMarkersRefMarker1.Index = 5
        Me.menuMarkersRefMarker1.Text = "Marker 1 Reference "
        Me.menuMarkersRefMarker1.Enabled = False
        '
        'menuMarkersInConcert
        '
        Me.menuMarkersInConcert.Index = 6
        Me.menuMarkersInConcert.Text = "Move Deltas with Reference"
        '
        'menuMarkersResetPositions
        '
        Me.menuMarkersResetPositions.Index = 7
        Me.menuMarkersResetPositions.Text = "Reset Marker Positions"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 8
        Me.MenuItem18.Text = "-"
        '
        'menuMarkerLine
        '
        Me.menuMarkerLine.Index = 9
        Me.menuMarkerLine.Text = "Vertical Line"
        '
        'menuMarkerInverted
        '
        Me.menuMarkerInverted.Index = 10
        Me.menuMarkerInverted.Text = "Inverted Triangle"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.Text = "-"
        '
        'menuViewLimitLines
        '
        Me.menuViewLimitLines.Index = 4
        Me.menuViewLimitLines.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewLimitLinesUpper, Me.menuViewLimitLinesLower})
        Me.menuViewLimitLines.Text = "View Limit Lines"
        '
        'menuViewLimitLinesUpper
        '
        Me.menuViewLimitLinesUpper.Index = 0
        Me.menuViewLimitLinesUpper.Text = "Show Upper Limit Line"
        '
        'menuViewLimitLinesLower
        '
        Me.menuViewLimitLinesLower.Index = 1
        Me.menuViewLimitLinesLower.Text = "Show Lower Limit Line"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 5
        Me.MenuItem2.Text = "-"
        '
        'MenuAnnotations
        '
        Me.MenuAnnotations.Index = 6
        Me.MenuAnnotations.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuNoteAdd, Me.MenuItem12, Me.MenuNoteEdit, Me.MenuNoteHide, Me.MenuNoteDelete, Me.MenuItem20, Me.MenuNoteShowAll})
        Me.MenuAnnotations.Text = "Annotations"
        '
        'MenuNoteAdd
        '
        Me.MenuNoteAdd.Index = 0
        Me.MenuNoteAdd.Text = "Add New Note"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 1
        Me.MenuItem12.Text = "-"
        '
        'MenuNoteEdit
        '
        Me.MenuNoteEdit.Index = 2
        Me.MenuNoteEdit.Text = "Edit Selected Note"
        '
        'MenuNoteHide
        '
        Me.MenuNoteHide.Index = 3
        Me.MenuNoteHide.Text = "Hide Selected Note"
        '
        'MenuNoteDelete
        '
        Me.MenuNoteDelete.Index = 4
        Me.MenuNoteDelete.Text = "Delete Selected  Note"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 5
        Me.MenuItem20.Text = "-"
        '
        'MenuNoteShowAll
        '
        Me.MenuNoteShowAll.Index = 6
        Me.MenuNoteShowAll.Text = "Show All Notes"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 7
        Me.MenuItem17.Text = "-"
        '
        'MenuMouseFunctions
        '
        Me.MenuMouseFunctions.Index = 8
        Me.MenuMouseFunctions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuMousePosition, Me.menuMouseDistance, Me.menuMouseZoom, Me.MenuItem1, Me.menuMouseDragOverlay})
        Me.MenuMouseFunctions.Text = "Mouse Function"
        '
        'menuMousePosition
        '
        Me.menuMousePosition.Index = 0
        Me.menuMousePosition.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.menuMousePosition.Text = "Position"
        '
        'menuMouseDistance
        '
        Me.menuMouseDistance.Index = 1
        Me.menuMouseDistance.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.menuMouseDistance.Text = "Distance"
        '
        'menuMouseZoom
        '
        Me.menuMouseZoom.Index = 2
        Me.menuMouseZoom.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.menuMouseZoom.Text = "Zoom"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "-"
        '
        'menuMouseDragOverlay
        '
        Me.menuMouseDragOverlay.Index = 4
        Me.menuMouseDragOverlay.Text = "Drag Overlay"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 9
        Me.MenuItem3.Text = "-"
        '
        'menuTextSize
        '
        Me.menuTextSize.Index = 10
        Me.menuTextSize.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuTextLargest, Me.menuTextLarger, Me.menuTextMedium, Me.menuTextSmaller, Me.menuTextSmallest})
        Me.menuTextSize.Text = "Text Size"
        '
        'menuTextLargest
        '
        Me.menuTextLargest.Index = 0
        Me.menuTextLargest.Text = "Largest"
        '
        'menuTextLarger
        '
        Me.menuTextLarger.Index = 1
        Me.menuTextLarger.Text = "Larger"
        '
        'menuTextMedium
        '
        Me.menuTextMedium.Index = 2
        Me.menuTextMedium.Text = "Medium"
        '
        'menuTextSmaller
        '
        Me.menuTextSmaller.Index = 3
        Me.menuTextSmaller.Text = "Smaller"
        '
        'menuTextSmallest
        '
        Me.menuTextSmallest.Index = 4
        Me.menuTextSmallest.Text = "Smallest"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 11
        Me.MenuItem8.Text = "-"
        '
        'menuClipboard
        '
        Me.menuClipboard.Index = 12
        Me.menuClipboard.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuCopyBitmap, Me.menuCopy2Clip})
        Me.menuClipboard.Text = "Clipboard"
        '
        'menuCopyBitmap
        '
        Me.menuCopyBitmap.Index = 0
        Me.menuCopyBitmap.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.menuCopyBitmap.Text = "Copy Measurement (Bitmap)"
        '
        'menuCopy2Clip
        '
        Me.menuCopy2Clip.Index = 1
        Me.menuCopy2Clip.Text = "Copy All Measurement Data (Text)"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 13
        Me.MenuItem11.Text = "-"
        '
        'menuFile
        '
        Me.menuFile.Index = 14
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuSaveFile, Me.menuSaveBitmap, Me.menuExport, Me.menuPrint, Me.MenuItem16, Me.menuFileTitle, Me.menuFileSubtitle, Me.menuFileOperatorName, Me.menuFileTowerName})
        Me.menuFile.Text = "File"
        '
        'menuSaveFile
        '
        Me.menuSaveFile.Index = 0
        Me.menuSaveFile.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.menuSaveFile.Text = "Save Data File"
        '
        'menuSaveBitmap
        '
        Me.menuSaveBitmap.Index = 1
        Me.menuSaveBitmap.Text = "Save JPEG"
        '
        'menuExport
        '
        Me.menuExport.Index = 2
        Me.menuExport.Text = "Export to CSV"
        '
        'menuPrint
        '
        Me.menuPrint.Index = 3
        Me.menuPrint.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.menuPrint.Text = "Print"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 4
        Me.MenuItem16.Text = "-"
        '
        'menuFileTitle
        '
        Me.menuFileTitle.Index = 5
        Me.menuFileTitle.Text = "Edit Main Title ..."
        '
        'menuFileSubtitle
        '
        Me.menuFileSubtitle.Index = 6
        Me.menuFileSubtitle.Text = "Edit Measurement Title ..."
        '
        'menuFileOperatorName
        '
        Me.menuFileOperatorName.Index = 7
        Me.menuFileOperatorName.Text = "Edit Operator Name"
        '
        'menuFileTowerName
        '
        Me.menuFileTowerName.Index = 8
        Me.menuFileTowerName.Text = "Edit Tower Name"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 15
        Me.MenuItem5.Text = "-"
        '
        'menuUndoZoom
        '
        Me.menuUndoZoom.Index = 16
        Me.menuUndoZoom.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        Me.menuUndoZoom.Text = "Undo Zoom"
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 17
        Me.MenuItem21.Text = "-"
        '
        'menuMarkerPreset
        '
        Me.menuMarkerPreset.Index = 18
        Me.menuMarkerPreset.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuSavePreset, Me.menuLoadPreset})
        Me.menuMarkerPreset.Text = "Marker Preset"
        '
        'menuSavePreset
        '
        Me.menuSavePreset.Index = 0
        Me.menuSavePreset.Text = "Save Preset"
        '
        'menuLoadPreset
        '
        Me.menuLoadPreset.Index = 1
        Me.menuLoadPreset.Text = "Load Preset"
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 19
        Me.MenuItem23.Text = "-"
        '
        'menuLimitLinePreset
        '
        Me.menuLimitLinePreset.Index = 20
        Me.menuLimitLinePreset.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuSaveLimitLines, Me.menuLoadLimitLines})
        Me.menuLimitLinePreset.Text = "Limit Line Preset"
        '
        'menuSaveLimitLines
        '
        Me.menuSaveLimitLines.Index = 0
        Me.menuSaveLimitLines.Text = "Save Preset"
        '
        'menuLoadLimitLines
        '
        Me.menuLoadLimitLines.Index = 1
        Me.menuLoadLimitLines.Text = "Load Preset"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 21
        Me.MenuItem13.Text = "-"
        '
        'menuTraceEditor
        '
        Me.menuTraceEditor.Index = 22
        Me.menuTraceEditor.Text = "Trace Editor"
        '
        'PopupLineMenu
        '
        Me.PopupLineMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuDeleteNode, Me.menuAddNode, Me.menuEditNode, Me.MenuItem10, Me.menuHorzLeft, Me.menuHorzRight, Me.MenuItem9, Me.menuVertLeft, Me.menuVertRight})
        '
        'menuDeleteNode
        '
        Me.menuDeleteNode.Index = 0
        Me.menuDeleteNode.Text = "Delete Node"
        '
        'menuAddNode
        '
        Me.menuAddNode.Index = 1
        Me.menuAddNode.Text = "Add Node"
        '
        'menuEditNode
        '
        Me.menuEditNode.Index = 2
        Me.menuEditNode.Text = "Edit Node"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 3
        Me.MenuItem10.Text = "-"
        '
        'menuHorzLeft
        '
        Me.menuHorzLeft.Index = 4
        Me.menuHorzLeft.Text = "Make Horizontal - Left"
        '
        'menuHorzRight
        '
        Me.menuHorzRight.Index = 5
        Me.menuHorzRight.Text = "Make Horizontal - Right"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 6
        Me.MenuItem9.Text = "-"
        '
        'menuVertLeft
        '
        Me.menuVertLeft.Index = 7
        Me.menuVertLeft.Text = "Make Veritical - Left"
        '
        'menuVertRight
        '
        Me.menuVertRight.Index = 8
        Me.menuVertRight.Text = "Make Vertical - Right"
        '
        'NodeTip
        '
        Me.NodeTip.Active = False
        Me.NodeTip.ShowAlways = True
        '
        'lblSmoothing
        '
        Me.lblSmoothing.AutoSize = True
        Me.lblSmoothing.Cursor = System.Windows.Forms.Cursors.SizeNS
        Me.lblSmoothing.Location = New System.Drawing.Point(16, 360)
        Me.lblSmoothing.Name = "lblSmoothing"
        Me.lblSmoothing.Size = New System.Drawing.Size(77, 13)
        Me.lblSmoothing.TabIndex = 6
        Me.lblSmoothing.Text = "Smoothing: 1%"
        Me.NodeTip.SetToolTip(Me.lblSmoothing, "Use mouse wheel to adjust.")
        Me.lblSmoothing.Visible = False
        '
        'PanelEntry
        '
        Me.PanelEntry.BackColor = System.Drawing.Color.White
        Me.PanelEntry.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelEntry.Controls.Add(Me.lblUnits)
        Me.PanelEntry.Controls.Add(Me.txtMarkerEntry)
        Me.PanelEntry.Location = New System.Drawing.Point(164, 126)
        Me.PanelEntry.Name = "PanelEntry"
        Me.PanelEntry.Size = New System.Drawing.Size(144, 24)
        Me.PanelEntry.TabIndex = 5
        Me.PanelEntry.Visible = False
        '
        'lblUnits
        '
        Me.lblUnits.AutoSize = True
        Me.lblUnits.BackColor = System.Drawing.Color.White
        Me.lblUnits.Location = New System.Drawing.Point(112, 0)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(29, 13)
        Me.lblUnits.TabIndex = 2
        Me.lblUnits.Text = "MHz"
        '
        'txtMarkerEntry
        '
        Me.txtMarkerEntry.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMarkerEntry.Location = New System.Drawing.Point(0, 0)
        Me.txtMarkerEntry.MaxLength = 12
        Me.txtMarkerEntry.Name = "txtMarkerEntry"
        Me.txtMarkerEntry.Size = New System.Drawing.Size(110, 13)
        Me.txtMarkerEntry.TabIndex = 0
        Me.txtMarkerEntry.TabStop = False
        '
        'txtFocusShift
        '
        Me.txtFocusShift.Location = New System.Drawing.Point(148, 238)
        Me.txtFocusShift.MaxLength = 10
        Me.txtFocusShift.Name = "txtFocusShift"
        Me.txtFocusShift.Size = New System.Drawing.Size(176, 20)
        Me.txtFocusShift.TabIndex = 4
        Me.txtFocusShift.TabStop = False
        Me.txtFocusShift.Visible = False
        '
        'markerModeMenu
        '
        Me.markerModeMenu.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.markerModeMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NormalToolStripMenuItem, Me.DeltaToolStripMenuItem, Me.FixedToolStripMenuItem, Me.OFFToolStripMenuItem})
        Me.markerModeMenu.Name = "markerModeMenu"
        Me.markerModeMenu.Size = New System.Drawing.Size(241, 165)
        '
        'NormalToolStripMenuItem
        '
        Me.NormalToolStripMenuItem.Name = "NormalToolStripMenuItem"
        Me.NormalToolStripMenuItem.Size = New System.Drawing.Size(240, 32)
        Me.NormalToolStripMenuItem.Text = "Normal"
        '
        'DeltaToolStripMenuItem
        '
        Me.DeltaToolStripMenuItem.Name = "DeltaToolStripMenuItem"
        Me.DeltaToolStripMenuItem.Size = New System.Drawing.Size(240, 32)
        Me.DeltaToolStripMenuItem.Text = "Delta"
        '
        'FixedToolStripMenuItem
        '
        Me.FixedToolStripMenuItem.Name = "FixedToolStripMenuItem"
        Me.FixedToolStripMenuItem.Size = New System.Drawing.Size(240, 32)
        Me.FixedToolStripMenuItem.Text = "Fixed"
        '
        'OFFToolStripMenuItem
        '
        Me.OFFToolStripMenuItem.Name = "OFFToolStripMenuItem"
        Me.OFFToolStripMenuItem.Size = New System.Drawing.Size(240, 32)
        Me.OFFToolStripMenuItem.Text = "Off"
        '
        'TraceMenu
        '
        Me.TraceMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.TraceItem1, Me.TraceItem2, Me.TraceItem3, Me.TraceItem4, Me.TraceItem5, Me.TraceItem6})
        '
        'MkrTraceMenu
        '
        Me.MkrTraceMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Active Marker Trace", New System.Windows.Forms.MenuItem() {Me.MkrItem1, Me.MkrItem2, Me.MkrItem3, Me.MkrItem4, Me.MkrItem5, Me.MkrItem6}))
        '
        'TraceToolBar
        '
        Me.TraceToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.refButton, Me.markerTraceButton})
        Me.TraceToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.TraceToolBar.Location = New System.Drawing.Point(0, 0)
        Me.TraceToolBar.Name = "TraceToolBar"
        Me.TraceToolBar.Size = New System.Drawing.Size(170, 28)
        Me.TraceToolBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'refButton
        '
        Me.refButton.DropDownMenu = Me.TraceMenu
        Me.refButton.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.refButton.Text = "Trace 1"
        '
        'markerTraceButton
        '
        Me.markerTraceButton.DropDownMenu = Me.MkrTraceMenu
        Me.markerTraceButton.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.markerTraceButton.Text = "Marker"
        '
        'IXREMEXView
        '
        Me.AllowDrop = True
        Me.Controls.Add(Me.lblSmoothing)
        Me.Controls.Add(Me.PanelEntry)
        Me.Controls.Add(Me.txtFocusShift)
        Me.Controls.Add(Me.TraceToolBar)
        Me.Name = "IXREMEXView"
        Me.Size = New System.Drawing.Size(472, 384)
        Me.NodeTip.SetToolTip(Me, "Drag to move or Right-click to edit")
        Me.PanelEntry.ResumeLayout(False)
        Me.PanelEntry.PerformLayout()
        Me.markerModeMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region "Public Properties"
    '======================================================================================================
    '
    '   Name            : CheckSumState 
    '   Purpose         : Report the state of the checksum comparison.
    '
    '======================================================================================================
    ReadOnly Property CheckSumState() As Boolean
        Get
            Return Not CheckSumFailed
        End Get
    End Property

    '======================================================================================================
    '
    '   Name            : InvertJPEGs 
    '   Purpose         : Determine if JPEG reports should invert the IXREMEX's color scheme.
    '
    '======================================================================================================
    WriteOnly Property InvertJPEGs() As Boolean
        Set(ByVal Value As Boolean)
            bInvertJPEG = Value
        End Set
    End Property

#End Region

End Class
