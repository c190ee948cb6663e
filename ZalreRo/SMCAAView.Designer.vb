<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SMCAAView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupGraphMenu = New System.Windows.Forms.ContextMenu()
        Me.menuDataDisplayDialog = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuMarkersHead = New System.Windows.Forms.MenuItem()
        Me.menuViewMarkerTable = New System.Windows.Forms.MenuItem()
        Me.menuCompressMarkerTable = New System.Windows.Forms.MenuItem()
        Me.menuMarkerSnap2 = New System.Windows.Forms.MenuItem()
        Me.menuMarkersNumbers = New System.Windows.Forms.MenuItem()
        Me.menuMarkerLine = New System.Windows.Forms.MenuItem()
        Me.menuMarkerInverted = New System.Windows.Forms.MenuItem()
        Me.menuViewLimitLines = New System.Windows.Forms.MenuItem()
        Me.menuUpperLimit = New System.Windows.Forms.MenuItem()
        Me.menuLowerLimit = New System.Windows.Forms.MenuItem()
        Me.menuExpandPlot = New System.Windows.Forms.MenuItem()
        Me.MenuMouseFunctions = New System.Windows.Forms.MenuItem()
        Me.menuMousePosition = New System.Windows.Forms.MenuItem()
        Me.menuMouseDistance = New System.Windows.Forms.MenuItem()
        Me.menuMouseZoom = New System.Windows.Forms.MenuItem()
        Me.menuMouseDragOverlay = New System.Windows.Forms.MenuItem()
        Me.menuMouseSmithCoords = New System.Windows.Forms.MenuItem()
        Me.menuMouseRealImg = New System.Windows.Forms.MenuItem()
        Me.menuUndoZoom = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.menuTextLargest = New System.Windows.Forms.MenuItem()
        Me.menuTextLarger = New System.Windows.Forms.MenuItem()
        Me.menuTextMedium = New System.Windows.Forms.MenuItem()
        Me.menuTextSmaller = New System.Windows.Forms.MenuItem()
        Me.menuTextSmallest = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.menuCopyBitmap = New System.Windows.Forms.MenuItem()
        Me.menuCopy2Clip = New System.Windows.Forms.MenuItem()
        Me.menuSaveFile = New System.Windows.Forms.MenuItem()
        Me.menuSaveDataFile = New System.Windows.Forms.MenuItem()
        Me.menuSaveBitmap = New System.Windows.Forms.MenuItem()
        Me.menuExport = New System.Windows.Forms.MenuItem()
        Me.MenuExports2p = New System.Windows.Forms.MenuItem()
        Me.menuPrint = New System.Windows.Forms.MenuItem()
        Me.menuEditTowerName = New System.Windows.Forms.MenuItem()
        Me.menuEditOperatorName = New System.Windows.Forms.MenuItem()
        Me.MenuItem22 = New System.Windows.Forms.MenuItem()
        Me.menuMarkerPreset = New System.Windows.Forms.MenuItem()
        Me.menuSavePreset = New System.Windows.Forms.MenuItem()
        Me.menuLoadPreset = New System.Windows.Forms.MenuItem()
        Me.MenuItem23 = New System.Windows.Forms.MenuItem()
        Me.menuLimitLinePreset = New System.Windows.Forms.MenuItem()
        Me.menuSaveLimitLinePreset = New System.Windows.Forms.MenuItem()
        Me.menuLoadLimitLinePreset = New System.Windows.Forms.MenuItem()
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
        Me.lblAperture = New System.Windows.Forms.Label()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.txtMarkerEntry = New System.Windows.Forms.TextBox()
        Me.txtFocusShift = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'PopupGraphMenu
        '
        Me.PopupGraphMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuDataDisplayDialog, Me.MenuItem4, Me.MenuMarkersHead, Me.menuViewLimitLines, Me.menuExpandPlot, Me.MenuMouseFunctions, Me.menuUndoZoom, Me.MenuItem3, Me.menuTextLargest, Me.menuTextLarger, Me.menuTextMedium, Me.menuTextSmaller, Me.menuTextSmallest, Me.MenuItem5, Me.menuCopyBitmap, Me.menuCopy2Clip, Me.menuSaveFile, Me.menuSaveDataFile, Me.menuSaveBitmap, Me.menuExport, Me.MenuExports2p, Me.menuPrint, Me.menuEditTowerName, Me.menuEditOperatorName, Me.MenuItem22, Me.menuMarkerPreset, Me.MenuItem23, Me.menuLimitLinePreset})
        '
        'menuDataDisplayDialog
        '
        Me.menuDataDisplayDialog.Index = 0
        Me.menuDataDisplayDialog.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.menuDataDisplayDialog.Text = "Data Display Options ..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "-"
        '
        'MenuMarkersHead
        '
        Me.MenuMarkersHead.Index = 2
        Me.MenuMarkersHead.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewMarkerTable, Me.menuCompressMarkerTable, Me.menuMarkerSnap2, Me.menuMarkersNumbers, Me.menuMarkerLine, Me.menuMarkerInverted})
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
        'menuMarkerLine
        '
        Me.menuMarkerLine.Index = 4
        Me.menuMarkerLine.Text = "Vertical Line"
        '
        'menuMarkerInverted
        '
        Me.menuMarkerInverted.Index = 5
        Me.menuMarkerInverted.Text = "Inverted Triangle"
        '
        'menuViewLimitLines
        '
        Me.menuViewLimitLines.Index = 3
        Me.menuViewLimitLines.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuUpperLimit, Me.menuLowerLimit})
        Me.menuViewLimitLines.Text = "View Limit Lines"
        '
        'menuUpperLimit
        '
        Me.menuUpperLimit.Index = 0
        Me.menuUpperLimit.Text = "Show Upper Limit Line"
        '
        'menuLowerLimit
        '
        Me.menuLowerLimit.Index = 1
        Me.menuLowerLimit.Text = "Show Lower Limit Line"
        '
        'menuExpandPlot
        '
        Me.menuExpandPlot.Index = 4
        Me.menuExpandPlot.Text = "Expand Plot"
        '
        'MenuMouseFunctions
        '
        Me.MenuMouseFunctions.Index = 5
        Me.MenuMouseFunctions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuMousePosition, Me.menuMouseDistance, Me.menuMouseZoom, Me.menuMouseDragOverlay, Me.menuMouseSmithCoords, Me.menuMouseRealImg})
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
        'menuMouseDragOverlay
        '
        Me.menuMouseDragOverlay.Index = 3
        Me.menuMouseDragOverlay.Text = "Drag Overlay"
        '
        'menuMouseSmithCoords
        '
        Me.menuMouseSmithCoords.Index = 4
        Me.menuMouseSmithCoords.Text = "Smith Chart Coordinates"
        '
        'menuMouseRealImg
        '
        Me.menuMouseRealImg.Index = 5
        Me.menuMouseRealImg.Text = "Real / Imaginary"
        '
        'menuUndoZoom
        '
        Me.menuUndoZoom.Index = 6
        Me.menuUndoZoom.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        Me.menuUndoZoom.Text = "Undo Zoom"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 7
        Me.MenuItem3.Text = "-"
        '
        'menuTextLargest
        '
        Me.menuTextLargest.Index = 8
        Me.menuTextLargest.Text = "Largest Text"
        '
        'menuTextLarger
        '
        Me.menuTextLarger.Index = 9
        Me.menuTextLarger.Text = "Larger Text"
        '
        'menuTextMedium
        '
        Me.menuTextMedium.Index = 10
        Me.menuTextMedium.Text = "Medium Text"
        '
        'menuTextSmaller
        '
        Me.menuTextSmaller.Index = 11
        Me.menuTextSmaller.Text = "Smaller Text"
        '
        'menuTextSmallest
        '
        Me.menuTextSmallest.Index = 12
        Me.menuTextSmallest.Text = "Smallest Text"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 13
        Me.MenuItem5.Text = "-"
        '
        'menuCopyBitmap
        '
        Me.menuCopyBitmap.Index = 14
        Me.menuCopyBitmap.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.menuCopyBitmap.Text = "Copy Measurement (Bitmap)"
        '
        'menuCopy2Clip
        '
        Me.menuCopy2Clip.Index = 15
        Me.menuCopy2Clip.Text = "Copy All Measurement Data (Text)"
        '
        'menuSaveFile
        '
        Me.menuSaveFile.Index = 16
        Me.menuSaveFile.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.menuSaveFile.Text = "Save Data File As ..."
        '
        'menuSaveDataFile
        '
        Me.menuSaveDataFile.Index = 17
        Me.menuSaveDataFile.Text = "Save Data File"
        '
        'menuSaveBitmap
        '
        Me.menuSaveBitmap.Index = 18
        Me.menuSaveBitmap.Text = "Save JPEG"
        '
        'menuExport
        '
        Me.menuExport.Index = 19
        Me.menuExport.Text = "Export to CSV"
        '
        'MenuExports2p
        '
        Me.MenuExports2p.Index = 20
        Me.MenuExports2p.Text = "Export to Touchstone (s2p)"
        '
        'menuPrint
        '
        Me.menuPrint.Index = 21
        Me.menuPrint.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.menuPrint.Text = "Print"
        '
        'menuEditTowerName
        '
        Me.menuEditTowerName.Index = 22
        Me.menuEditTowerName.Text = "Edit Tower Name"
        '
        'menuEditOperatorName
        '
        Me.menuEditOperatorName.Index = 23
        Me.menuEditOperatorName.Text = "Edit Operator Name"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 24
        Me.MenuItem22.Text = "-"
        '
        'menuMarkerPreset
        '
        Me.menuMarkerPreset.Index = 25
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
        Me.MenuItem23.Index = 26
        Me.MenuItem23.Text = "-"
        '
        'menuLimitLinePreset
        '
        Me.menuLimitLinePreset.Index = 27
        Me.menuLimitLinePreset.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuSaveLimitLinePreset, Me.menuLoadLimitLinePreset})
        Me.menuLimitLinePreset.Text = "Limit Line Preset"
        '
        'menuSaveLimitLinePreset
        '
        Me.menuSaveLimitLinePreset.Index = 0
        Me.menuSaveLimitLinePreset.Text = "Save Preset"
        '
        'menuLoadLimitLinePreset
        '
        Me.menuLoadLimitLinePreset.Index = 1
        Me.menuLoadLimitLinePreset.Text = "Load Preset"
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
        Me.menuVertLeft.Text = "Make Vertical - Left"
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
        'lblAperture
        '
        Me.lblAperture.AutoSize = True
        Me.lblAperture.Cursor = System.Windows.Forms.Cursors.SizeNS
        Me.lblAperture.Location = New System.Drawing.Point(372, 360)
        Me.lblAperture.Name = "lblAperture"
        Me.lblAperture.Size = New System.Drawing.Size(84, 13)
        Me.lblAperture.TabIndex = 7
        Me.lblAperture.Text = "Aperture: 5.0%"
        Me.NodeTip.SetToolTip(Me.lblAperture, "Use mouse wheel to adjust.")
        Me.lblAperture.Visible = False
        '
        'lblUnits
        '
        Me.lblUnits.AutoSize = True
        Me.lblUnits.BackColor = System.Drawing.Color.White
        Me.lblUnits.Location = New System.Drawing.Point(276, 126)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(29, 13)
        Me.lblUnits.TabIndex = 2
        Me.lblUnits.Text = "MHz"
        Me.lblUnits.Visible = False
        '
        'txtMarkerEntry
        '
        Me.txtMarkerEntry.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMarkerEntry.Location = New System.Drawing.Point(164, 126)
        Me.txtMarkerEntry.MaxLength = 12
        Me.txtMarkerEntry.Name = "txtMarkerEntry"
        Me.txtMarkerEntry.Size = New System.Drawing.Size(110, 13)
        Me.txtMarkerEntry.TabIndex = 0
        Me.txtMarkerEntry.TabStop = False
        Me.txtMarkerEntry.Visible = False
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
        'SMCAAView
        '
        Me.AllowDrop = True
        Me.Controls.Add(Me.lblSmoothing)
        Me.Controls.Add(Me.lblAperture)
        Me.Controls.Add(Me.lblUnits)
        Me.Controls.Add(Me.txtMarkerEntry)
        Me.Controls.Add(Me.txtFocusShift)
        Me.Name = "SMCAAView"
        Me.Size = New System.Drawing.Size(472, 384)
        Me.NodeTip.SetToolTip(Me, "Drag to move or Right-click to edit")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents menuEditOperatorName As System.Windows.Forms.MenuItem
    Friend WithEvents MenuExports2p As System.Windows.Forms.MenuItem

End Class
