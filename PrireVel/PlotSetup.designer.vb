<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlotSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtFreqCenter As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtSpan As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.bttnCancel = New System.Windows.Forms.Button()
        Me.bttnOk = New System.Windows.Forms.Button()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.PlotTabControl = New System.Windows.Forms.TabControl()
        Me.DataTabPage = New System.Windows.Forms.TabPage()
        Me.PlotScalingGroupBox = New System.Windows.Forms.GroupBox()
        Me.txtSpan = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtFreqCenter = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmboScaleMode = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtFreqMax = New System.Windows.Forms.TextBox()
        Me.txtFreqMin = New System.Windows.Forms.TextBox()
        Me.txtAmpMax = New System.Windows.Forms.TextBox()
        Me.txtAmpMin = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.RadioMarkerLine = New System.Windows.Forms.RadioButton()
        Me.RadioMarkerTriangle = New System.Windows.Forms.RadioButton()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtLowerLimit = New System.Windows.Forms.TextBox()
        Me.txtUpperLimit = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.bttnResetLowerLimit = New System.Windows.Forms.Button()
        Me.bttnResetUpperLimit = New System.Windows.Forms.Button()
        Me.chkLowerLimit = New System.Windows.Forms.CheckBox()
        Me.chkUpperLimit = New System.Windows.Forms.CheckBox()
        Me.cmboTextSize = New System.Windows.Forms.ComboBox()
        Me.chkMarkerTable = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OverlayTabPage = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.bttnUpOverlay = New System.Windows.Forms.Button()
        Me.bttnDownOverlay = New System.Windows.Forms.Button()
        Me.listOverlays = New System.Windows.Forms.CheckedListBox()
        Me.bttnAddOverlay = New System.Windows.Forms.Button()
        Me.bttnRemoveOverlay = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chkTraceMath = New System.Windows.Forms.CheckBox()
        Me.cmboTraceMath = New System.Windows.Forms.ComboBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.chkWeightAverage = New System.Windows.Forms.CheckBox()
        Me.chkGhostTrace = New System.Windows.Forms.CheckBox()
        Me.txtSmoothing = New System.Windows.Forms.TextBox()
        Me.VScrollSmoothing = New System.Windows.Forms.VScrollBar()
        Me.chkSmoothing = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PlotTabControl.SuspendLayout()
        Me.DataTabPage.SuspendLayout()
        Me.PlotScalingGroupBox.SuspendLayout()
        Me.OverlayTabPage.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.SuspendLayout()
        '
        'bttnCancel
        '
        Me.bttnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bttnCancel.Location = New System.Drawing.Point(489, 466)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(126, 43)
        Me.bttnCancel.TabIndex = 2
        Me.bttnCancel.Text = "Cancel"
        '
        'bttnOk
        '
        Me.bttnOk.Location = New System.Drawing.Point(352, 466)
        Me.bttnOk.Name = "bttnOk"
        Me.bttnOk.Size = New System.Drawing.Size(125, 43)
        Me.bttnOk.TabIndex = 1
        Me.bttnOk.Text = "Ok"
        '
        'PlotTabControl
        '
        Me.PlotTabControl.Controls.Add(Me.DataTabPage)
        Me.PlotTabControl.Controls.Add(Me.OverlayTabPage)
        Me.PlotTabControl.Location = New System.Drawing.Point(7, 9)
        Me.PlotTabControl.Name = "PlotTabControl"
        Me.PlotTabControl.SelectedIndex = 0
        Me.PlotTabControl.Size = New System.Drawing.Size(642, 448)
        Me.PlotTabControl.TabIndex = 0
        '
        'DataTabPage
        '
        Me.DataTabPage.Controls.Add(Me.PlotScalingGroupBox)
        Me.DataTabPage.Controls.Add(Me.RadioMarkerLine)
        Me.DataTabPage.Controls.Add(Me.RadioMarkerTriangle)
        Me.DataTabPage.Controls.Add(Me.Label22)
        Me.DataTabPage.Controls.Add(Me.txtLowerLimit)
        Me.DataTabPage.Controls.Add(Me.txtUpperLimit)
        Me.DataTabPage.Controls.Add(Me.Label21)
        Me.DataTabPage.Controls.Add(Me.Label20)
        Me.DataTabPage.Controls.Add(Me.Label19)
        Me.DataTabPage.Controls.Add(Me.bttnResetLowerLimit)
        Me.DataTabPage.Controls.Add(Me.bttnResetUpperLimit)
        Me.DataTabPage.Controls.Add(Me.chkLowerLimit)
        Me.DataTabPage.Controls.Add(Me.chkUpperLimit)
        Me.DataTabPage.Controls.Add(Me.cmboTextSize)
        Me.DataTabPage.Controls.Add(Me.chkMarkerTable)
        Me.DataTabPage.Controls.Add(Me.Label2)
        Me.DataTabPage.Location = New System.Drawing.Point(4, 29)
        Me.DataTabPage.Name = "DataTabPage"
        Me.DataTabPage.Size = New System.Drawing.Size(634, 415)
        Me.DataTabPage.TabIndex = 0
        Me.DataTabPage.Text = "Data Display Options"
        '
        'PlotScalingGroupBox
        '
        Me.PlotScalingGroupBox.Controls.Add(Me.txtSpan)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label12)
        Me.PlotScalingGroupBox.Controls.Add(Me.txtFreqCenter)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label11)
        Me.PlotScalingGroupBox.Controls.Add(Me.cmboScaleMode)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label10)
        Me.PlotScalingGroupBox.Controls.Add(Me.txtFreqMax)
        Me.PlotScalingGroupBox.Controls.Add(Me.txtFreqMin)
        Me.PlotScalingGroupBox.Controls.Add(Me.txtAmpMax)
        Me.PlotScalingGroupBox.Controls.Add(Me.txtAmpMin)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label7)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label8)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label6)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label5)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label4)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label1)
        Me.PlotScalingGroupBox.Controls.Add(Me.Label9)
        Me.PlotScalingGroupBox.Location = New System.Drawing.Point(13, 6)
        Me.PlotScalingGroupBox.Name = "PlotScalingGroupBox"
        Me.PlotScalingGroupBox.Size = New System.Drawing.Size(602, 257)
        Me.PlotScalingGroupBox.TabIndex = 0
        Me.PlotScalingGroupBox.TabStop = False
        Me.PlotScalingGroupBox.Text = "Plot Scaling"
        '
        'txtSpan
        '
        Me.txtSpan.Location = New System.Drawing.Point(120, 205)
        Me.txtSpan.MaxLength = 12
        Me.txtSpan.Name = "txtSpan"
        Me.txtSpan.Size = New System.Drawing.Size(121, 26)
        Me.txtSpan.TabIndex = 16
        Me.txtSpan.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(9, 205)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(98, 20)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "Span (MHz):"
        '
        'txtFreqCenter
        '
        Me.txtFreqCenter.Location = New System.Drawing.Point(120, 172)
        Me.txtFreqCenter.MaxLength = 12
        Me.txtFreqCenter.Name = "txtFreqCenter"
        Me.txtFreqCenter.Size = New System.Drawing.Size(121, 26)
        Me.txtFreqCenter.TabIndex = 14
        Me.txtFreqCenter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(9, 172)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 20)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "Center (MHz):"
        '
        'cmboScaleMode
        '
        Me.cmboScaleMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboScaleMode.Items.AddRange(New Object() {"dBm", "dBV", "dBmV", "dBuV", "V", "W", "dBW", "A", "dBA"})
        Me.cmboScaleMode.Location = New System.Drawing.Point(484, 124)
        Me.cmboScaleMode.Name = "cmboScaleMode"
        Me.cmboScaleMode.Size = New System.Drawing.Size(100, 28)
        Me.cmboScaleMode.TabIndex = 12
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(482, 100)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(97, 20)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Scale Mode:"
        '
        'txtFreqMax
        '
        Me.txtFreqMax.Location = New System.Drawing.Point(120, 129)
        Me.txtFreqMax.MaxLength = 12
        Me.txtFreqMax.Name = "txtFreqMax"
        Me.txtFreqMax.Size = New System.Drawing.Size(121, 26)
        Me.txtFreqMax.TabIndex = 2
        Me.txtFreqMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFreqMin
        '
        Me.txtFreqMin.Location = New System.Drawing.Point(120, 96)
        Me.txtFreqMin.MaxLength = 12
        Me.txtFreqMin.Name = "txtFreqMin"
        Me.txtFreqMin.Size = New System.Drawing.Size(121, 26)
        Me.txtFreqMin.TabIndex = 4
        Me.txtFreqMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAmpMax
        '
        Me.txtAmpMax.Location = New System.Drawing.Point(322, 94)
        Me.txtAmpMax.MaxLength = 10
        Me.txtAmpMax.Name = "txtAmpMax"
        Me.txtAmpMax.Size = New System.Drawing.Size(146, 26)
        Me.txtAmpMax.TabIndex = 8
        Me.txtAmpMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAmpMin
        '
        Me.txtAmpMin.Location = New System.Drawing.Point(322, 129)
        Me.txtAmpMin.MaxLength = 10
        Me.txtAmpMin.Name = "txtAmpMin"
        Me.txtAmpMin.Size = New System.Drawing.Size(146, 26)
        Me.txtAmpMin.TabIndex = 10
        Me.txtAmpMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(268, 96)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(38, 20)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Max"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(268, 132)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(34, 20)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Min"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 132)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 20)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Stop (MHz):"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 99)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(95, 20)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Start (MHz):"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(261, 29)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Amplitude"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Frequency:"
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label9.Location = New System.Drawing.Point(251, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(5, 230)
        Me.Label9.TabIndex = 5
        '
        'RadioMarkerLine
        '
        Me.RadioMarkerLine.Location = New System.Drawing.Point(393, 274)
        Me.RadioMarkerLine.Name = "RadioMarkerLine"
        Me.RadioMarkerLine.Size = New System.Drawing.Size(78, 24)
        Me.RadioMarkerLine.TabIndex = 4
        Me.RadioMarkerLine.Text = "Line"
        '
        'RadioMarkerTriangle
        '
        Me.RadioMarkerTriangle.Location = New System.Drawing.Point(280, 274)
        Me.RadioMarkerTriangle.Name = "RadioMarkerTriangle"
        Me.RadioMarkerTriangle.Size = New System.Drawing.Size(103, 24)
        Me.RadioMarkerTriangle.TabIndex = 3
        Me.RadioMarkerTriangle.Text = "Triangle"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(155, 274)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(103, 20)
        Me.Label22.TabIndex = 2
        Me.Label22.Text = "----> Markers:"
        '
        'txtLowerLimit
        '
        Me.txtLowerLimit.Location = New System.Drawing.Point(279, 364)
        Me.txtLowerLimit.MaxLength = 8
        Me.txtLowerLimit.Name = "txtLowerLimit"
        Me.txtLowerLimit.Size = New System.Drawing.Size(102, 26)
        Me.txtLowerLimit.TabIndex = 11
        '
        'txtUpperLimit
        '
        Me.txtUpperLimit.Location = New System.Drawing.Point(279, 324)
        Me.txtUpperLimit.MaxLength = 8
        Me.txtUpperLimit.Name = "txtUpperLimit"
        Me.txtUpperLimit.Size = New System.Drawing.Size(102, 26)
        Me.txtUpperLimit.TabIndex = 7
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(175, 327)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(98, 20)
        Me.Label21.TabIndex = 6
        Me.Label21.Text = "----> Default:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(175, 367)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(98, 20)
        Me.Label20.TabIndex = 10
        Me.Label20.Text = "----> Default:"
        '
        'Label19
        '
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label19.Location = New System.Drawing.Point(483, 274)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(5, 128)
        Me.Label19.TabIndex = 13
        '
        'bttnResetLowerLimit
        '
        Me.bttnResetLowerLimit.Location = New System.Drawing.Point(383, 362)
        Me.bttnResetLowerLimit.Name = "bttnResetLowerLimit"
        Me.bttnResetLowerLimit.Size = New System.Drawing.Size(76, 33)
        Me.bttnResetLowerLimit.TabIndex = 12
        Me.bttnResetLowerLimit.Text = "Reset"
        '
        'bttnResetUpperLimit
        '
        Me.bttnResetUpperLimit.Location = New System.Drawing.Point(383, 323)
        Me.bttnResetUpperLimit.Name = "bttnResetUpperLimit"
        Me.bttnResetUpperLimit.Size = New System.Drawing.Size(76, 32)
        Me.bttnResetUpperLimit.TabIndex = 8
        Me.bttnResetUpperLimit.Text = "Reset"
        '
        'chkLowerLimit
        '
        Me.chkLowerLimit.Location = New System.Drawing.Point(13, 365)
        Me.chkLowerLimit.Name = "chkLowerLimit"
        Me.chkLowerLimit.Size = New System.Drawing.Size(170, 26)
        Me.chkLowerLimit.TabIndex = 9
        Me.chkLowerLimit.Text = "Lower Limit Line"
        '
        'chkUpperLimit
        '
        Me.chkUpperLimit.Location = New System.Drawing.Point(13, 327)
        Me.chkUpperLimit.Name = "chkUpperLimit"
        Me.chkUpperLimit.Size = New System.Drawing.Size(172, 26)
        Me.chkUpperLimit.TabIndex = 5
        Me.chkUpperLimit.Text = "Upper Limit Line"
        '
        'cmboTextSize
        '
        Me.cmboTextSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboTextSize.Items.AddRange(New Object() {"Largest", "Larger", "Medium", "Smaller", "Smallest"})
        Me.cmboTextSize.Location = New System.Drawing.Point(497, 293)
        Me.cmboTextSize.Name = "cmboTextSize"
        Me.cmboTextSize.Size = New System.Drawing.Size(103, 28)
        Me.cmboTextSize.TabIndex = 15
        '
        'chkMarkerTable
        '
        Me.chkMarkerTable.Location = New System.Drawing.Point(13, 272)
        Me.chkMarkerTable.Name = "chkMarkerTable"
        Me.chkMarkerTable.Size = New System.Drawing.Size(144, 26)
        Me.chkMarkerTable.TabIndex = 1
        Me.chkMarkerTable.Text = "Marker Table"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(503, 269)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 20)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Text Size:"
        '
        'OverlayTabPage
        '
        Me.OverlayTabPage.Controls.Add(Me.GroupBox3)
        Me.OverlayTabPage.Controls.Add(Me.GroupBox5)
        Me.OverlayTabPage.Controls.Add(Me.GroupBox6)
        Me.OverlayTabPage.Location = New System.Drawing.Point(4, 29)
        Me.OverlayTabPage.Name = "OverlayTabPage"
        Me.OverlayTabPage.Size = New System.Drawing.Size(634, 415)
        Me.OverlayTabPage.TabIndex = 1
        Me.OverlayTabPage.Text = "Trace Math && Overlays"
        Me.OverlayTabPage.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.bttnUpOverlay)
        Me.GroupBox3.Controls.Add(Me.bttnDownOverlay)
        Me.GroupBox3.Controls.Add(Me.listOverlays)
        Me.GroupBox3.Controls.Add(Me.bttnAddOverlay)
        Me.GroupBox3.Controls.Add(Me.bttnRemoveOverlay)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(5, 9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(616, 199)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Overlay Traces"
        '
        'bttnUpOverlay
        '
        Me.bttnUpOverlay.Enabled = False
        Me.bttnUpOverlay.Font = New System.Drawing.Font("Wingdings", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.bttnUpOverlay.Location = New System.Drawing.Point(503, 151)
        Me.bttnUpOverlay.Name = "bttnUpOverlay"
        Me.bttnUpOverlay.Size = New System.Drawing.Size(48, 38)
        Me.bttnUpOverlay.TabIndex = 3
        Me.bttnUpOverlay.Text = "é"
        '
        'bttnDownOverlay
        '
        Me.bttnDownOverlay.Enabled = False
        Me.bttnDownOverlay.Font = New System.Drawing.Font("Wingdings", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.bttnDownOverlay.Location = New System.Drawing.Point(553, 151)
        Me.bttnDownOverlay.Name = "bttnDownOverlay"
        Me.bttnDownOverlay.Size = New System.Drawing.Size(48, 38)
        Me.bttnDownOverlay.TabIndex = 4
        Me.bttnDownOverlay.Text = "ê"
        '
        'listOverlays
        '
        Me.listOverlays.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listOverlays.Location = New System.Drawing.Point(8, 29)
        Me.listOverlays.Name = "listOverlays"
        Me.listOverlays.Size = New System.Drawing.Size(595, 73)
        Me.listOverlays.TabIndex = 0
        '
        'bttnAddOverlay
        '
        Me.bttnAddOverlay.Location = New System.Drawing.Point(13, 151)
        Me.bttnAddOverlay.Name = "bttnAddOverlay"
        Me.bttnAddOverlay.Size = New System.Drawing.Size(128, 38)
        Me.bttnAddOverlay.TabIndex = 1
        Me.bttnAddOverlay.Text = "Add"
        '
        'bttnRemoveOverlay
        '
        Me.bttnRemoveOverlay.Enabled = False
        Me.bttnRemoveOverlay.Location = New System.Drawing.Point(141, 151)
        Me.bttnRemoveOverlay.Name = "bttnRemoveOverlay"
        Me.bttnRemoveOverlay.Size = New System.Drawing.Size(128, 38)
        Me.bttnRemoveOverlay.TabIndex = 2
        Me.bttnRemoveOverlay.Text = "Remove"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chkTraceMath)
        Me.GroupBox5.Controls.Add(Me.cmboTraceMath)
        Me.GroupBox5.Location = New System.Drawing.Point(5, 217)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(276, 88)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Trace Math"
        '
        'chkTraceMath
        '
        Me.chkTraceMath.Location = New System.Drawing.Point(16, 27)
        Me.chkTraceMath.Name = "chkTraceMath"
        Me.chkTraceMath.Size = New System.Drawing.Size(137, 22)
        Me.chkTraceMath.TabIndex = 0
        Me.chkTraceMath.Text = "Trace Math:"
        '
        'cmboTraceMath
        '
        Me.cmboTraceMath.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboTraceMath.Items.AddRange(New Object() {"Trace + Overlay 1", "Trace - Overlay 1", "Overlay 1 - Trace "})
        Me.cmboTraceMath.Location = New System.Drawing.Point(45, 53)
        Me.cmboTraceMath.Name = "cmboTraceMath"
        Me.cmboTraceMath.Size = New System.Drawing.Size(218, 28)
        Me.cmboTraceMath.TabIndex = 1
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.chkWeightAverage)
        Me.GroupBox6.Controls.Add(Me.chkGhostTrace)
        Me.GroupBox6.Controls.Add(Me.txtSmoothing)
        Me.GroupBox6.Controls.Add(Me.VScrollSmoothing)
        Me.GroupBox6.Controls.Add(Me.chkSmoothing)
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Location = New System.Drawing.Point(288, 217)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(333, 88)
        Me.GroupBox6.TabIndex = 2
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Smoothing"
        '
        'chkWeightAverage
        '
        Me.chkWeightAverage.Enabled = False
        Me.chkWeightAverage.Location = New System.Drawing.Point(177, 56)
        Me.chkWeightAverage.Name = "chkWeightAverage"
        Me.chkWeightAverage.Size = New System.Drawing.Size(152, 23)
        Me.chkWeightAverage.TabIndex = 5
        Me.chkWeightAverage.Text = "Weighted Avg."
        '
        'chkGhostTrace
        '
        Me.chkGhostTrace.Enabled = False
        Me.chkGhostTrace.Location = New System.Drawing.Point(177, 27)
        Me.chkGhostTrace.Name = "chkGhostTrace"
        Me.chkGhostTrace.Size = New System.Drawing.Size(138, 22)
        Me.chkGhostTrace.TabIndex = 4
        Me.chkGhostTrace.Text = "Show Trace"
        '
        'txtSmoothing
        '
        Me.txtSmoothing.Location = New System.Drawing.Point(61, 53)
        Me.txtSmoothing.MaxLength = 3
        Me.txtSmoothing.Name = "txtSmoothing"
        Me.txtSmoothing.ReadOnly = True
        Me.txtSmoothing.Size = New System.Drawing.Size(59, 26)
        Me.txtSmoothing.TabIndex = 2
        Me.txtSmoothing.Text = "5%"
        Me.txtSmoothing.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'VScrollSmoothing
        '
        Me.VScrollSmoothing.LargeChange = 1
        Me.VScrollSmoothing.Location = New System.Drawing.Point(121, 53)
        Me.VScrollSmoothing.Maximum = 1
        Me.VScrollSmoothing.Minimum = -1
        Me.VScrollSmoothing.Name = "VScrollSmoothing"
        Me.VScrollSmoothing.Size = New System.Drawing.Size(32, 29)
        Me.VScrollSmoothing.TabIndex = 3
        '
        'chkSmoothing
        '
        Me.chkSmoothing.Location = New System.Drawing.Point(16, 27)
        Me.chkSmoothing.Name = "chkSmoothing"
        Me.chkSmoothing.Size = New System.Drawing.Size(167, 22)
        Me.chkSmoothing.TabIndex = 0
        Me.chkSmoothing.Text = "Smooth Trace"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(31, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 20)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "by:"
        '
        'PlotSetup
        '
        Me.AcceptButton = Me.bttnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.bttnCancel
        Me.ClientSize = New System.Drawing.Size(654, 554)
        Me.Controls.Add(Me.PlotTabControl)
        Me.Controls.Add(Me.bttnOk)
        Me.Controls.Add(Me.bttnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlotSetup"
        Me.ShowInTaskbar = False
        Me.Text = "Plot Setup"
        Me.PlotTabControl.ResumeLayout(False)
        Me.DataTabPage.ResumeLayout(False)
        Me.DataTabPage.PerformLayout()
        Me.PlotScalingGroupBox.ResumeLayout(False)
        Me.PlotScalingGroupBox.PerformLayout()
        Me.OverlayTabPage.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents bttnOk As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PlotTabControl As System.Windows.Forms.TabControl
    Friend WithEvents DataTabPage As System.Windows.Forms.TabPage
    Friend WithEvents RadioMarkerLine As System.Windows.Forms.RadioButton
    Friend WithEvents RadioMarkerTriangle As System.Windows.Forms.RadioButton
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtLowerLimit As System.Windows.Forms.TextBox
    Friend WithEvents txtUpperLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents bttnResetLowerLimit As System.Windows.Forms.Button
    Friend WithEvents bttnResetUpperLimit As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OverlayTabPage As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents bttnUpOverlay As System.Windows.Forms.Button
    Friend WithEvents bttnDownOverlay As System.Windows.Forms.Button
    Friend WithEvents listOverlays As System.Windows.Forms.CheckedListBox
    Friend WithEvents bttnAddOverlay As System.Windows.Forms.Button
    Friend WithEvents bttnRemoveOverlay As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents chkTraceMath As System.Windows.Forms.CheckBox
    Friend WithEvents cmboTraceMath As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWeightAverage As System.Windows.Forms.CheckBox
    Friend WithEvents chkGhostTrace As System.Windows.Forms.CheckBox
    Friend WithEvents txtSmoothing As System.Windows.Forms.TextBox
    Friend WithEvents VScrollSmoothing As System.Windows.Forms.VScrollBar
    Friend WithEvents chkSmoothing As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkMarkerTable As System.Windows.Forms.CheckBox
    Friend WithEvents chkLowerLimit As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpperLimit As System.Windows.Forms.CheckBox
    Friend WithEvents cmboTextSize As System.Windows.Forms.ComboBox
    Friend WithEvents PlotScalingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtFreqMin As System.Windows.Forms.TextBox
    Friend WithEvents txtFreqMax As System.Windows.Forms.TextBox
    Friend WithEvents txtAmpMax As System.Windows.Forms.TextBox
    Friend WithEvents txtAmpMin As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmboScaleMode As System.Windows.Forms.ComboBox
End Class
