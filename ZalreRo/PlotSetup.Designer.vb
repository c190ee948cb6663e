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
    Friend WithEvents chkMilliRho As System.Windows.Forms.CheckBox
    Friend WithEvents tempPanel As System.Windows.Forms.Panel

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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PlotTabControl = New System.Windows.Forms.TabControl()
        Me.DataTabPage = New System.Windows.Forms.TabPage()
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkDTFSWR = New System.Windows.Forms.CheckBox()
        Me.chkPhase = New System.Windows.Forms.CheckBox()
        Me.chkCL = New System.Windows.Forms.CheckBox()
        Me.chkVSWR = New System.Windows.Forms.CheckBox()
        Me.chkDTFRL = New System.Windows.Forms.CheckBox()
        Me.chkRL = New System.Windows.Forms.CheckBox()
        Me.chkSmith = New System.Windows.Forms.CheckBox()
        Me.GridTabPage = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RadioTime = New System.Windows.Forms.RadioButton()
        Me.RadioFeet = New System.Windows.Forms.RadioButton()
        Me.RadioMeters = New System.Windows.Forms.RadioButton()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lblGroupDelay = New System.Windows.Forms.Label()
        Me.txtGDBottom = New System.Windows.Forms.TextBox()
        Me.txtGDTop = New System.Windows.Forms.TextBox()
        Me.lbl2GroupDelay = New System.Windows.Forms.Label()
        Me.txt2GDBottom = New System.Windows.Forms.TextBox()
        Me.txt2GDTop = New System.Windows.Forms.TextBox()
        Me.lblDTFRL = New System.Windows.Forms.Label()
        Me.lblDTFSWR = New System.Windows.Forms.Label()
        Me.lbl2Phase = New System.Windows.Forms.Label()
        Me.txtVSWRBottom = New System.Windows.Forms.TextBox()
        Me.txtDTFRLBottom = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtDTFSWRBottom = New System.Windows.Forms.TextBox()
        Me.txt2GainTop = New System.Windows.Forms.TextBox()
        Me.txtDTFSWRTop = New System.Windows.Forms.TextBox()
        Me.txt2PhaseBottom = New System.Windows.Forms.TextBox()
        Me.txtDTFRLTop = New System.Windows.Forms.TextBox()
        Me.txt2PhaseTop = New System.Windows.Forms.TextBox()
        Me.txtPhaseTop = New System.Windows.Forms.TextBox()
        Me.txtRLTop = New System.Windows.Forms.TextBox()
        Me.txtVSWRTop = New System.Windows.Forms.TextBox()
        Me.txtCLTop = New System.Windows.Forms.TextBox()
        Me.lblCL = New System.Windows.Forms.Label()
        Me.txt2GainBottom = New System.Windows.Forms.TextBox()
        Me.lblPhase = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.lblRL = New System.Windows.Forms.Label()
        Me.lblVSWR = New System.Windows.Forms.Label()
        Me.txtCLBottom = New System.Windows.Forms.TextBox()
        Me.txtPhaseBottom = New System.Windows.Forms.TextBox()
        Me.txtRLBottom = New System.Windows.Forms.TextBox()
        Me.lbl2Gain = New System.Windows.Forms.Label()
        Me.OverlayTabPage = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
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
        Me.ExportTabPage = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chkXports2pDB = New System.Windows.Forms.RadioButton()
        Me.chkXports2pMA = New System.Windows.Forms.RadioButton()
        Me.chkXports2pRI = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Radio50Ohms = New System.Windows.Forms.RadioButton()
        Me.Radio75Ohms = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkXportS21MP = New System.Windows.Forms.CheckBox()
        Me.chkXportS21RI = New System.Windows.Forms.CheckBox()
        Me.chkXportS11MP = New System.Windows.Forms.CheckBox()
        Me.chkXportS11RI = New System.Windows.Forms.CheckBox()
        Me.chkXportMarkers = New System.Windows.Forms.CheckBox()
        Me.chkXportData = New System.Windows.Forms.CheckBox()
        Me.chkXportSetup = New System.Windows.Forms.CheckBox()
        Me.chkXportLimits = New System.Windows.Forms.CheckBox()
        Me.chkXportDeviceInfo = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.ApertureUpDown = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkMilliRho = New System.Windows.Forms.CheckBox()
        Me.chk2GroupDelay = New System.Windows.Forms.CheckBox()
        Me.chkGroupDelay = New System.Windows.Forms.CheckBox()
        Me.chk2Mag = New System.Windows.Forms.CheckBox()
        Me.chkMag = New System.Windows.Forms.CheckBox()
        Me.chk2Gain = New System.Windows.Forms.CheckBox()
        Me.chk2Phase = New System.Windows.Forms.CheckBox()
        Me.tempPanel = New System.Windows.Forms.Panel()
        Me.PlotTabControl.SuspendLayout()
        Me.DataTabPage.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GridTabPage.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.OverlayTabPage.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.ExportTabPage.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.ApertureUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tempPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'bttnCancel
        '
        Me.bttnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bttnCancel.Location = New System.Drawing.Point(531, 433)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(122, 43)
        Me.bttnCancel.TabIndex = 2
        Me.bttnCancel.Text = "Cancel"
        '
        'bttnOk
        '
        Me.bttnOk.Location = New System.Drawing.Point(387, 433)
        Me.bttnOk.Name = "bttnOk"
        Me.bttnOk.Size = New System.Drawing.Size(122, 43)
        Me.bttnOk.TabIndex = 1
        Me.bttnOk.Text = "Ok"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(410, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 20)
        Me.Label2.TabIndex = 2
        '
        'PlotTabControl
        '
        Me.PlotTabControl.Controls.Add(Me.DataTabPage)
        Me.PlotTabControl.Controls.Add(Me.GridTabPage)
        Me.PlotTabControl.Controls.Add(Me.OverlayTabPage)
        Me.PlotTabControl.Controls.Add(Me.ExportTabPage)
        Me.PlotTabControl.Location = New System.Drawing.Point(10, 12)
        Me.PlotTabControl.Name = "PlotTabControl"
        Me.PlotTabControl.SelectedIndex = 0
        Me.PlotTabControl.Size = New System.Drawing.Size(647, 415)
        Me.PlotTabControl.TabIndex = 0
        '
        'DataTabPage
        '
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
        Me.DataTabPage.Controls.Add(Me.Label1)
        Me.DataTabPage.Controls.Add(Me.GroupBox2)
        Me.DataTabPage.Location = New System.Drawing.Point(4, 29)
        Me.DataTabPage.Name = "DataTabPage"
        Me.DataTabPage.Size = New System.Drawing.Size(639, 382)
        Me.DataTabPage.TabIndex = 0
        Me.DataTabPage.Text = "Data Display Options"
        '
        'RadioMarkerLine
        '
        Me.RadioMarkerLine.Location = New System.Drawing.Point(390, 247)
        Me.RadioMarkerLine.Name = "RadioMarkerLine"
        Me.RadioMarkerLine.Size = New System.Drawing.Size(79, 27)
        Me.RadioMarkerLine.TabIndex = 4
        Me.RadioMarkerLine.Text = "Line"
        '
        'RadioMarkerTriangle
        '
        Me.RadioMarkerTriangle.Location = New System.Drawing.Point(267, 247)
        Me.RadioMarkerTriangle.Name = "RadioMarkerTriangle"
        Me.RadioMarkerTriangle.Size = New System.Drawing.Size(115, 28)
        Me.RadioMarkerTriangle.TabIndex = 3
        Me.RadioMarkerTriangle.Text = "Triangle"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(145, 248)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(103, 20)
        Me.Label22.TabIndex = 2
        Me.Label22.Text = "----> Markers:"
        '
        'txtLowerLimit
        '
        Me.txtLowerLimit.Location = New System.Drawing.Point(288, 330)
        Me.txtLowerLimit.MaxLength = 8
        Me.txtLowerLimit.Name = "txtLowerLimit"
        Me.txtLowerLimit.Size = New System.Drawing.Size(102, 26)
        Me.txtLowerLimit.TabIndex = 11
        '
        'txtUpperLimit
        '
        Me.txtUpperLimit.Location = New System.Drawing.Point(288, 295)
        Me.txtUpperLimit.MaxLength = 8
        Me.txtUpperLimit.Name = "txtUpperLimit"
        Me.txtUpperLimit.Size = New System.Drawing.Size(102, 26)
        Me.txtUpperLimit.TabIndex = 7
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(184, 298)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(98, 20)
        Me.Label21.TabIndex = 6
        Me.Label21.Text = "----> Default:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(184, 335)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(98, 20)
        Me.Label20.TabIndex = 10
        Me.Label20.Text = "----> Default:"
        '
        'Label19
        '
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label19.Location = New System.Drawing.Point(488, 244)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(5, 117)
        Me.Label19.TabIndex = 13
        '
        'bttnResetLowerLimit
        '
        Me.bttnResetLowerLimit.Location = New System.Drawing.Point(395, 326)
        Me.bttnResetLowerLimit.Name = "bttnResetLowerLimit"
        Me.bttnResetLowerLimit.Size = New System.Drawing.Size(77, 34)
        Me.bttnResetLowerLimit.TabIndex = 12
        Me.bttnResetLowerLimit.Text = "Reset"
        '
        'bttnResetUpperLimit
        '
        Me.bttnResetUpperLimit.Location = New System.Drawing.Point(395, 293)
        Me.bttnResetUpperLimit.Name = "bttnResetUpperLimit"
        Me.bttnResetUpperLimit.Size = New System.Drawing.Size(77, 30)
        Me.bttnResetUpperLimit.TabIndex = 8
        Me.bttnResetUpperLimit.Text = "Reset"
        '
        'chkLowerLimit
        '
        Me.chkLowerLimit.Location = New System.Drawing.Point(11, 330)
        Me.chkLowerLimit.Name = "chkLowerLimit"
        Me.chkLowerLimit.Size = New System.Drawing.Size(170, 25)
        Me.chkLowerLimit.TabIndex = 9
        Me.chkLowerLimit.Text = "Lower Limit Line"
        '
        'chkUpperLimit
        '
        Me.chkUpperLimit.Location = New System.Drawing.Point(11, 295)
        Me.chkUpperLimit.Name = "chkUpperLimit"
        Me.chkUpperLimit.Size = New System.Drawing.Size(171, 26)
        Me.chkUpperLimit.TabIndex = 5
        Me.chkUpperLimit.Text = "Upper Limit Line"
        '
        'cmboTextSize
        '
        Me.cmboTextSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboTextSize.Items.AddRange(New Object() {"Largest", "Larger", "Medium", "Smaller", "Smallest"})
        Me.cmboTextSize.Location = New System.Drawing.Point(518, 272)
        Me.cmboTextSize.Name = "cmboTextSize"
        Me.cmboTextSize.Size = New System.Drawing.Size(104, 28)
        Me.cmboTextSize.TabIndex = 15
        '
        'chkMarkerTable
        '
        Me.chkMarkerTable.Location = New System.Drawing.Point(11, 248)
        Me.chkMarkerTable.Name = "chkMarkerTable"
        Me.chkMarkerTable.Size = New System.Drawing.Size(144, 28)
        Me.chkMarkerTable.TabIndex = 1
        Me.chkMarkerTable.Text = "Marker Table"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(524, 247)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 20)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Text Size:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkDTFSWR)
        Me.GroupBox2.Controls.Add(Me.chkPhase)
        Me.GroupBox2.Controls.Add(Me.chkCL)
        Me.GroupBox2.Controls.Add(Me.chkVSWR)
        Me.GroupBox2.Controls.Add(Me.chkDTFRL)
        Me.GroupBox2.Controls.Add(Me.chkRL)
        Me.GroupBox2.Controls.Add(Me.chkSmith)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(6, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(621, 224)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Data Display Mode"
        '
        'chkDTFSWR
        '
        Me.chkDTFSWR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDTFSWR.Location = New System.Drawing.Point(282, 78)
        Me.chkDTFSWR.Name = "chkDTFSWR"
        Me.chkDTFSWR.Size = New System.Drawing.Size(301, 24)
        Me.chkDTFSWR.TabIndex = 6
        Me.chkDTFSWR.Text = "Distance-to-Fault - VSWR"
        '
        'chkPhase
        '
        Me.chkPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPhase.Location = New System.Drawing.Point(31, 137)
        Me.chkPhase.Name = "chkPhase"
        Me.chkPhase.Size = New System.Drawing.Size(211, 25)
        Me.chkPhase.TabIndex = 3
        Me.chkPhase.Text = "1-Port Phase"
        '
        'chkCL
        '
        Me.chkCL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCL.Location = New System.Drawing.Point(31, 165)
        Me.chkCL.Name = "chkCL"
        Me.chkCL.Size = New System.Drawing.Size(211, 28)
        Me.chkCL.TabIndex = 4
        Me.chkCL.Text = "Cable Loss"
        '
        'chkVSWR
        '
        Me.chkVSWR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkVSWR.Location = New System.Drawing.Point(31, 44)
        Me.chkVSWR.Name = "chkVSWR"
        Me.chkVSWR.Size = New System.Drawing.Size(196, 26)
        Me.chkVSWR.TabIndex = 0
        Me.chkVSWR.Text = "VSWR"
        '
        'chkDTFRL
        '
        Me.chkDTFRL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDTFRL.Location = New System.Drawing.Point(282, 47)
        Me.chkDTFRL.Name = "chkDTFRL"
        Me.chkDTFRL.Size = New System.Drawing.Size(301, 25)
        Me.chkDTFRL.TabIndex = 5
        Me.chkDTFRL.Text = "Distance-to-Fault - Return Loss"
        '
        'chkRL
        '
        Me.chkRL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRL.Location = New System.Drawing.Point(31, 75)
        Me.chkRL.Name = "chkRL"
        Me.chkRL.Size = New System.Drawing.Size(211, 24)
        Me.chkRL.TabIndex = 1
        Me.chkRL.Text = "Return Loss"
        '
        'chkSmith
        '
        Me.chkSmith.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSmith.Location = New System.Drawing.Point(31, 105)
        Me.chkSmith.Name = "chkSmith"
        Me.chkSmith.Size = New System.Drawing.Size(211, 26)
        Me.chkSmith.TabIndex = 2
        Me.chkSmith.Text = "Smith Chart"
        '
        'GridTabPage
        '
        Me.GridTabPage.Controls.Add(Me.GroupBox3)
        Me.GridTabPage.Controls.Add(Me.Label27)
        Me.GridTabPage.Controls.Add(Me.Label2)
        Me.GridTabPage.Controls.Add(Me.GroupBox4)
        Me.GridTabPage.Location = New System.Drawing.Point(4, 29)
        Me.GridTabPage.Name = "GridTabPage"
        Me.GridTabPage.Size = New System.Drawing.Size(639, 382)
        Me.GridTabPage.TabIndex = 2
        Me.GridTabPage.Text = "Plot Properties"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.RadioTime)
        Me.GroupBox3.Controls.Add(Me.RadioFeet)
        Me.GroupBox3.Controls.Add(Me.RadioMeters)
        Me.GroupBox3.Location = New System.Drawing.Point(475, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(155, 351)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Distance Units"
        '
        'RadioTime
        '
        Me.RadioTime.Location = New System.Drawing.Point(18, 96)
        Me.RadioTime.Name = "RadioTime"
        Me.RadioTime.Size = New System.Drawing.Size(115, 24)
        Me.RadioTime.TabIndex = 2
        Me.RadioTime.Text = "Time (ns)"
        '
        'RadioFeet
        '
        Me.RadioFeet.Location = New System.Drawing.Point(18, 66)
        Me.RadioFeet.Name = "RadioFeet"
        Me.RadioFeet.Size = New System.Drawing.Size(115, 23)
        Me.RadioFeet.TabIndex = 1
        Me.RadioFeet.Text = "Feet"
        '
        'RadioMeters
        '
        Me.RadioMeters.Checked = True
        Me.RadioMeters.Location = New System.Drawing.Point(18, 35)
        Me.RadioMeters.Name = "RadioMeters"
        Me.RadioMeters.Size = New System.Drawing.Size(115, 23)
        Me.RadioMeters.TabIndex = 0
        Me.RadioMeters.TabStop = True
        Me.RadioMeters.Text = "Meters"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(576, 35)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(0, 20)
        Me.Label27.TabIndex = 3
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.lblGroupDelay)
        Me.GroupBox4.Controls.Add(Me.txtGDBottom)
        Me.GroupBox4.Controls.Add(Me.txtGDTop)
        Me.GroupBox4.Controls.Add(Me.lbl2GroupDelay)
        Me.GroupBox4.Controls.Add(Me.txt2GDBottom)
        Me.GroupBox4.Controls.Add(Me.txt2GDTop)
        Me.GroupBox4.Controls.Add(Me.lblDTFRL)
        Me.GroupBox4.Controls.Add(Me.lblDTFSWR)
        Me.GroupBox4.Controls.Add(Me.lbl2Phase)
        Me.GroupBox4.Controls.Add(Me.txtVSWRBottom)
        Me.GroupBox4.Controls.Add(Me.txtDTFRLBottom)
        Me.GroupBox4.Controls.Add(Me.Label24)
        Me.GroupBox4.Controls.Add(Me.txtDTFSWRBottom)
        Me.GroupBox4.Controls.Add(Me.txt2GainTop)
        Me.GroupBox4.Controls.Add(Me.txtDTFSWRTop)
        Me.GroupBox4.Controls.Add(Me.txt2PhaseBottom)
        Me.GroupBox4.Controls.Add(Me.txtDTFRLTop)
        Me.GroupBox4.Controls.Add(Me.txt2PhaseTop)
        Me.GroupBox4.Controls.Add(Me.txtPhaseTop)
        Me.GroupBox4.Controls.Add(Me.txtRLTop)
        Me.GroupBox4.Controls.Add(Me.txtVSWRTop)
        Me.GroupBox4.Controls.Add(Me.txtCLTop)
        Me.GroupBox4.Controls.Add(Me.lblCL)
        Me.GroupBox4.Controls.Add(Me.txt2GainBottom)
        Me.GroupBox4.Controls.Add(Me.lblPhase)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.lblRL)
        Me.GroupBox4.Controls.Add(Me.lblVSWR)
        Me.GroupBox4.Controls.Add(Me.txtCLBottom)
        Me.GroupBox4.Controls.Add(Me.txtPhaseBottom)
        Me.GroupBox4.Controls.Add(Me.txtRLBottom)
        Me.GroupBox4.Controls.Add(Me.lbl2Gain)
        Me.GroupBox4.Location = New System.Drawing.Point(7, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(458, 351)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Graph Boundaries"
        '
        'lblGroupDelay
        '
        Me.lblGroupDelay.Location = New System.Drawing.Point(6, 231)
        Me.lblGroupDelay.Name = "lblGroupDelay"
        Me.lblGroupDelay.Size = New System.Drawing.Size(237, 23)
        Me.lblGroupDelay.TabIndex = 29
        Me.lblGroupDelay.Text = "Group Delay:"
        Me.lblGroupDelay.Visible = False
        '
        'txtGDBottom
        '
        Me.txtGDBottom.Location = New System.Drawing.Point(342, 225)
        Me.txtGDBottom.Name = "txtGDBottom"
        Me.txtGDBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtGDBottom.TabIndex = 31
        Me.txtGDBottom.Text = "0.00"
        Me.txtGDBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtGDBottom.Visible = False
        '
        'txtGDTop
        '
        Me.txtGDTop.Location = New System.Drawing.Point(250, 225)
        Me.txtGDTop.Name = "txtGDTop"
        Me.txtGDTop.Size = New System.Drawing.Size(86, 26)
        Me.txtGDTop.TabIndex = 30
        Me.txtGDTop.Text = "0.00"
        Me.txtGDTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtGDTop.Visible = False
        '
        'lbl2GroupDelay
        '
        Me.lbl2GroupDelay.Location = New System.Drawing.Point(6, 327)
        Me.lbl2GroupDelay.Name = "lbl2GroupDelay"
        Me.lbl2GroupDelay.Size = New System.Drawing.Size(237, 24)
        Me.lbl2GroupDelay.TabIndex = 26
        Me.lbl2GroupDelay.Text = "2-Port Group Delay:"
        Me.lbl2GroupDelay.Visible = False
        '
        'txt2GDBottom
        '
        Me.txt2GDBottom.Location = New System.Drawing.Point(342, 322)
        Me.txt2GDBottom.Name = "txt2GDBottom"
        Me.txt2GDBottom.Size = New System.Drawing.Size(87, 26)
        Me.txt2GDBottom.TabIndex = 28
        Me.txt2GDBottom.Text = "0.00"
        Me.txt2GDBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt2GDBottom.Visible = False
        '
        'txt2GDTop
        '
        Me.txt2GDTop.Location = New System.Drawing.Point(250, 322)
        Me.txt2GDTop.Name = "txt2GDTop"
        Me.txt2GDTop.Size = New System.Drawing.Size(86, 26)
        Me.txt2GDTop.TabIndex = 27
        Me.txt2GDTop.Text = "0.00"
        Me.txt2GDTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt2GDTop.Visible = False
        '
        'lblDTFRL
        '
        Me.lblDTFRL.Location = New System.Drawing.Point(14, 162)
        Me.lblDTFRL.Name = "lblDTFRL"
        Me.lblDTFRL.Size = New System.Drawing.Size(237, 23)
        Me.lblDTFRL.TabIndex = 14
        Me.lblDTFRL.Text = "DTF - Return Loss:"
        '
        'lblDTFSWR
        '
        Me.lblDTFSWR.Location = New System.Drawing.Point(14, 194)
        Me.lblDTFSWR.Name = "lblDTFSWR"
        Me.lblDTFSWR.Size = New System.Drawing.Size(237, 23)
        Me.lblDTFSWR.TabIndex = 17
        Me.lblDTFSWR.Text = "DTF - VSWR:"
        '
        'lbl2Phase
        '
        Me.lbl2Phase.Location = New System.Drawing.Point(6, 295)
        Me.lbl2Phase.Name = "lbl2Phase"
        Me.lbl2Phase.Size = New System.Drawing.Size(237, 24)
        Me.lbl2Phase.TabIndex = 23
        Me.lbl2Phase.Text = "2-Port Phase:"
        Me.lbl2Phase.Visible = False
        '
        'txtVSWRBottom
        '
        Me.txtVSWRBottom.Location = New System.Drawing.Point(342, 32)
        Me.txtVSWRBottom.Name = "txtVSWRBottom"
        Me.txtVSWRBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtVSWRBottom.TabIndex = 4
        Me.txtVSWRBottom.Text = "0.00"
        Me.txtVSWRBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDTFRLBottom
        '
        Me.txtDTFRLBottom.Location = New System.Drawing.Point(342, 161)
        Me.txtDTFRLBottom.Name = "txtDTFRLBottom"
        Me.txtDTFRLBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtDTFRLBottom.TabIndex = 16
        Me.txtDTFRLBottom.Text = "0.00"
        Me.txtDTFRLBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(355, 12)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(61, 20)
        Me.Label24.TabIndex = 1
        Me.Label24.Text = "Bottom"
        '
        'txtDTFSWRBottom
        '
        Me.txtDTFSWRBottom.Location = New System.Drawing.Point(342, 193)
        Me.txtDTFSWRBottom.Name = "txtDTFSWRBottom"
        Me.txtDTFSWRBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtDTFSWRBottom.TabIndex = 19
        Me.txtDTFSWRBottom.Text = "0.00"
        Me.txtDTFSWRBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt2GainTop
        '
        Me.txt2GainTop.Location = New System.Drawing.Point(250, 257)
        Me.txt2GainTop.Name = "txt2GainTop"
        Me.txt2GainTop.Size = New System.Drawing.Size(86, 26)
        Me.txt2GainTop.TabIndex = 21
        Me.txt2GainTop.Text = "0.00"
        Me.txt2GainTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt2GainTop.Visible = False
        '
        'txtDTFSWRTop
        '
        Me.txtDTFSWRTop.Location = New System.Drawing.Point(250, 193)
        Me.txtDTFSWRTop.Name = "txtDTFSWRTop"
        Me.txtDTFSWRTop.Size = New System.Drawing.Size(86, 26)
        Me.txtDTFSWRTop.TabIndex = 18
        Me.txtDTFSWRTop.Text = "0.00"
        Me.txtDTFSWRTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt2PhaseBottom
        '
        Me.txt2PhaseBottom.Location = New System.Drawing.Point(342, 289)
        Me.txt2PhaseBottom.Name = "txt2PhaseBottom"
        Me.txt2PhaseBottom.Size = New System.Drawing.Size(87, 26)
        Me.txt2PhaseBottom.TabIndex = 25
        Me.txt2PhaseBottom.Text = "0.00"
        Me.txt2PhaseBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt2PhaseBottom.Visible = False
        '
        'txtDTFRLTop
        '
        Me.txtDTFRLTop.Location = New System.Drawing.Point(250, 161)
        Me.txtDTFRLTop.Name = "txtDTFRLTop"
        Me.txtDTFRLTop.Size = New System.Drawing.Size(86, 26)
        Me.txtDTFRLTop.TabIndex = 15
        Me.txtDTFRLTop.Text = "0.00"
        Me.txtDTFRLTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt2PhaseTop
        '
        Me.txt2PhaseTop.Location = New System.Drawing.Point(250, 289)
        Me.txt2PhaseTop.Name = "txt2PhaseTop"
        Me.txt2PhaseTop.Size = New System.Drawing.Size(86, 26)
        Me.txt2PhaseTop.TabIndex = 24
        Me.txt2PhaseTop.Text = "0.00"
        Me.txt2PhaseTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt2PhaseTop.Visible = False
        '
        'txtPhaseTop
        '
        Me.txtPhaseTop.Location = New System.Drawing.Point(250, 96)
        Me.txtPhaseTop.Name = "txtPhaseTop"
        Me.txtPhaseTop.Size = New System.Drawing.Size(86, 26)
        Me.txtPhaseTop.TabIndex = 9
        Me.txtPhaseTop.Text = "0.00"
        Me.txtPhaseTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtRLTop
        '
        Me.txtRLTop.Location = New System.Drawing.Point(250, 64)
        Me.txtRLTop.Name = "txtRLTop"
        Me.txtRLTop.Size = New System.Drawing.Size(86, 26)
        Me.txtRLTop.TabIndex = 6
        Me.txtRLTop.Text = "0.00"
        Me.txtRLTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVSWRTop
        '
        Me.txtVSWRTop.Location = New System.Drawing.Point(250, 32)
        Me.txtVSWRTop.Name = "txtVSWRTop"
        Me.txtVSWRTop.Size = New System.Drawing.Size(86, 26)
        Me.txtVSWRTop.TabIndex = 3
        Me.txtVSWRTop.Text = "0.00"
        Me.txtVSWRTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCLTop
        '
        Me.txtCLTop.Location = New System.Drawing.Point(250, 129)
        Me.txtCLTop.Name = "txtCLTop"
        Me.txtCLTop.Size = New System.Drawing.Size(86, 26)
        Me.txtCLTop.TabIndex = 12
        Me.txtCLTop.Text = "0.00"
        Me.txtCLTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCL
        '
        Me.lblCL.Location = New System.Drawing.Point(14, 129)
        Me.lblCL.Name = "lblCL"
        Me.lblCL.Size = New System.Drawing.Size(237, 24)
        Me.lblCL.TabIndex = 11
        Me.lblCL.Text = "Cable Loss:"
        '
        'txt2GainBottom
        '
        Me.txt2GainBottom.Location = New System.Drawing.Point(342, 257)
        Me.txt2GainBottom.Name = "txt2GainBottom"
        Me.txt2GainBottom.Size = New System.Drawing.Size(87, 26)
        Me.txt2GainBottom.TabIndex = 22
        Me.txt2GainBottom.Text = "0.00"
        Me.txt2GainBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt2GainBottom.Visible = False
        '
        'lblPhase
        '
        Me.lblPhase.Location = New System.Drawing.Point(14, 97)
        Me.lblPhase.Name = "lblPhase"
        Me.lblPhase.Size = New System.Drawing.Size(237, 24)
        Me.lblPhase.TabIndex = 8
        Me.lblPhase.Text = "1-Port Phase:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(272, 12)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(36, 20)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Top"
        '
        'lblRL
        '
        Me.lblRL.Location = New System.Drawing.Point(14, 65)
        Me.lblRL.Name = "lblRL"
        Me.lblRL.Size = New System.Drawing.Size(237, 24)
        Me.lblRL.TabIndex = 5
        Me.lblRL.Text = "Return Loss:"
        '
        'lblVSWR
        '
        Me.lblVSWR.Location = New System.Drawing.Point(14, 33)
        Me.lblVSWR.Name = "lblVSWR"
        Me.lblVSWR.Size = New System.Drawing.Size(237, 23)
        Me.lblVSWR.TabIndex = 2
        Me.lblVSWR.Text = "VSWR:"
        '
        'txtCLBottom
        '
        Me.txtCLBottom.Location = New System.Drawing.Point(342, 129)
        Me.txtCLBottom.Name = "txtCLBottom"
        Me.txtCLBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtCLBottom.TabIndex = 13
        Me.txtCLBottom.Text = "0.00"
        Me.txtCLBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPhaseBottom
        '
        Me.txtPhaseBottom.Location = New System.Drawing.Point(342, 96)
        Me.txtPhaseBottom.Name = "txtPhaseBottom"
        Me.txtPhaseBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtPhaseBottom.TabIndex = 10
        Me.txtPhaseBottom.Text = "0.00"
        Me.txtPhaseBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtRLBottom
        '
        Me.txtRLBottom.Location = New System.Drawing.Point(342, 64)
        Me.txtRLBottom.Name = "txtRLBottom"
        Me.txtRLBottom.Size = New System.Drawing.Size(87, 26)
        Me.txtRLBottom.TabIndex = 7
        Me.txtRLBottom.Text = "0.00"
        Me.txtRLBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl2Gain
        '
        Me.lbl2Gain.Location = New System.Drawing.Point(6, 263)
        Me.lbl2Gain.Name = "lbl2Gain"
        Me.lbl2Gain.Size = New System.Drawing.Size(237, 23)
        Me.lbl2Gain.TabIndex = 20
        Me.lbl2Gain.Text = "2-Port Gain:"
        Me.lbl2Gain.Visible = False
        '
        'OverlayTabPage
        '
        Me.OverlayTabPage.Controls.Add(Me.GroupBox1)
        Me.OverlayTabPage.Controls.Add(Me.GroupBox5)
        Me.OverlayTabPage.Controls.Add(Me.GroupBox6)
        Me.OverlayTabPage.Location = New System.Drawing.Point(4, 29)
        Me.OverlayTabPage.Name = "OverlayTabPage"
        Me.OverlayTabPage.Size = New System.Drawing.Size(639, 382)
        Me.OverlayTabPage.TabIndex = 1
        Me.OverlayTabPage.Text = "Trace Math && Overlays"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.bttnUpOverlay)
        Me.GroupBox1.Controls.Add(Me.bttnDownOverlay)
        Me.GroupBox1.Controls.Add(Me.listOverlays)
        Me.GroupBox1.Controls.Add(Me.bttnAddOverlay)
        Me.GroupBox1.Controls.Add(Me.bttnRemoveOverlay)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(5, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(629, 199)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Overlay Traces"
        '
        'bttnUpOverlay
        '
        Me.bttnUpOverlay.Enabled = False
        Me.bttnUpOverlay.Font = New System.Drawing.Font("Wingdings", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.bttnUpOverlay.Location = New System.Drawing.Point(521, 154)
        Me.bttnUpOverlay.Name = "bttnUpOverlay"
        Me.bttnUpOverlay.Size = New System.Drawing.Size(48, 38)
        Me.bttnUpOverlay.TabIndex = 3
        Me.bttnUpOverlay.Text = "é"
        '
        'bttnDownOverlay
        '
        Me.bttnDownOverlay.Enabled = False
        Me.bttnDownOverlay.Font = New System.Drawing.Font("Wingdings", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.bttnDownOverlay.Location = New System.Drawing.Point(575, 154)
        Me.bttnDownOverlay.Name = "bttnDownOverlay"
        Me.bttnDownOverlay.Size = New System.Drawing.Size(48, 38)
        Me.bttnDownOverlay.TabIndex = 4
        Me.bttnDownOverlay.Text = "ê"
        '
        'listOverlays
        '
        Me.listOverlays.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listOverlays.IntegralHeight = False
        Me.listOverlays.Location = New System.Drawing.Point(8, 29)
        Me.listOverlays.MaximumSize = New System.Drawing.Size(615, 125)
        Me.listOverlays.Name = "listOverlays"
        Me.listOverlays.Size = New System.Drawing.Size(615, 119)
        Me.listOverlays.TabIndex = 0
        '
        'bttnAddOverlay
        '
        Me.bttnAddOverlay.Location = New System.Drawing.Point(6, 154)
        Me.bttnAddOverlay.Name = "bttnAddOverlay"
        Me.bttnAddOverlay.Size = New System.Drawing.Size(128, 38)
        Me.bttnAddOverlay.TabIndex = 1
        Me.bttnAddOverlay.Text = "Add"
        '
        'bttnRemoveOverlay
        '
        Me.bttnRemoveOverlay.Enabled = False
        Me.bttnRemoveOverlay.Location = New System.Drawing.Point(140, 154)
        Me.bttnRemoveOverlay.Name = "bttnRemoveOverlay"
        Me.bttnRemoveOverlay.Size = New System.Drawing.Size(128, 38)
        Me.bttnRemoveOverlay.TabIndex = 2
        Me.bttnRemoveOverlay.Text = "Remove"
        '
        'GroupBox5
        '
        Me.GroupBox5.AutoSize = True
        Me.GroupBox5.Controls.Add(Me.chkTraceMath)
        Me.GroupBox5.Controls.Add(Me.cmboTraceMath)
        Me.GroupBox5.Location = New System.Drawing.Point(5, 214)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(277, 162)
        Me.GroupBox5.TabIndex = 3
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Trace Math"
        '
        'chkTraceMath
        '
        Me.chkTraceMath.AutoSize = True
        Me.chkTraceMath.Location = New System.Drawing.Point(22, 55)
        Me.chkTraceMath.Name = "chkTraceMath"
        Me.chkTraceMath.Size = New System.Drawing.Size(119, 24)
        Me.chkTraceMath.TabIndex = 1
        Me.chkTraceMath.Text = "Trace Math:"
        '
        'cmboTraceMath
        '
        Me.cmboTraceMath.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboTraceMath.Items.AddRange(New Object() {"Trace + Overlay 1", "Trace - Overlay 1", "Overlay 1 - Trace "})
        Me.cmboTraceMath.Location = New System.Drawing.Point(51, 82)
        Me.cmboTraceMath.Name = "cmboTraceMath"
        Me.cmboTraceMath.Size = New System.Drawing.Size(199, 28)
        Me.cmboTraceMath.TabIndex = 2
        '
        'GroupBox6
        '
        Me.GroupBox6.AutoSize = True
        Me.GroupBox6.Controls.Add(Me.chkWeightAverage)
        Me.GroupBox6.Controls.Add(Me.chkGhostTrace)
        Me.GroupBox6.Controls.Add(Me.txtSmoothing)
        Me.GroupBox6.Controls.Add(Me.VScrollSmoothing)
        Me.GroupBox6.Controls.Add(Me.chkSmoothing)
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Location = New System.Drawing.Point(288, 214)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(346, 162)
        Me.GroupBox6.TabIndex = 3
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Smoothing"
        '
        'chkWeightAverage
        '
        Me.chkWeightAverage.AutoSize = True
        Me.chkWeightAverage.Enabled = False
        Me.chkWeightAverage.Location = New System.Drawing.Point(191, 85)
        Me.chkWeightAverage.Name = "chkWeightAverage"
        Me.chkWeightAverage.Size = New System.Drawing.Size(138, 24)
        Me.chkWeightAverage.TabIndex = 8
        Me.chkWeightAverage.Text = "Weighted Avg."
        '
        'chkGhostTrace
        '
        Me.chkGhostTrace.AutoSize = True
        Me.chkGhostTrace.Enabled = False
        Me.chkGhostTrace.Location = New System.Drawing.Point(191, 55)
        Me.chkGhostTrace.Name = "chkGhostTrace"
        Me.chkGhostTrace.Size = New System.Drawing.Size(119, 24)
        Me.chkGhostTrace.TabIndex = 9
        Me.chkGhostTrace.Text = "Show Trace"
        '
        'txtSmoothing
        '
        Me.txtSmoothing.Location = New System.Drawing.Point(85, 81)
        Me.txtSmoothing.MaxLength = 3
        Me.txtSmoothing.Name = "txtSmoothing"
        Me.txtSmoothing.ReadOnly = True
        Me.txtSmoothing.Size = New System.Drawing.Size(59, 26)
        Me.txtSmoothing.TabIndex = 4
        Me.txtSmoothing.Text = "5%"
        Me.txtSmoothing.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'VScrollSmoothing
        '
        Me.VScrollSmoothing.LargeChange = 1
        Me.VScrollSmoothing.Location = New System.Drawing.Point(136, 69)
        Me.VScrollSmoothing.Maximum = 1
        Me.VScrollSmoothing.Minimum = -1
        Me.VScrollSmoothing.Name = "VScrollSmoothing"
        Me.VScrollSmoothing.Size = New System.Drawing.Size(32, 29)
        Me.VScrollSmoothing.TabIndex = 5
        '
        'chkSmoothing
        '
        Me.chkSmoothing.AutoSize = True
        Me.chkSmoothing.Location = New System.Drawing.Point(30, 53)
        Me.chkSmoothing.Name = "chkSmoothing"
        Me.chkSmoothing.Size = New System.Drawing.Size(135, 24)
        Me.chkSmoothing.TabIndex = 3
        Me.chkSmoothing.Text = "Smooth Trace"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(54, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 20)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "by:"
        '
        'ExportTabPage
        '
        Me.ExportTabPage.Controls.Add(Me.Panel2)
        Me.ExportTabPage.Controls.Add(Me.Panel1)
        Me.ExportTabPage.Controls.Add(Me.Label5)
        Me.ExportTabPage.Controls.Add(Me.Label4)
        Me.ExportTabPage.Controls.Add(Me.chkXportS21MP)
        Me.ExportTabPage.Controls.Add(Me.chkXportS21RI)
        Me.ExportTabPage.Controls.Add(Me.chkXportS11MP)
        Me.ExportTabPage.Controls.Add(Me.chkXportS11RI)
        Me.ExportTabPage.Controls.Add(Me.chkXportMarkers)
        Me.ExportTabPage.Controls.Add(Me.chkXportData)
        Me.ExportTabPage.Controls.Add(Me.chkXportSetup)
        Me.ExportTabPage.Controls.Add(Me.chkXportLimits)
        Me.ExportTabPage.Controls.Add(Me.chkXportDeviceInfo)
        Me.ExportTabPage.Location = New System.Drawing.Point(4, 29)
        Me.ExportTabPage.Name = "ExportTabPage"
        Me.ExportTabPage.Size = New System.Drawing.Size(639, 382)
        Me.ExportTabPage.TabIndex = 3
        Me.ExportTabPage.Text = "Exporting"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chkXports2pDB)
        Me.Panel2.Controls.Add(Me.chkXports2pMA)
        Me.Panel2.Controls.Add(Me.chkXports2pRI)
        Me.Panel2.Location = New System.Drawing.Point(26, 257)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(588, 35)
        Me.Panel2.TabIndex = 22
        '
        'chkXports2pDB
        '
        Me.chkXports2pDB.AutoSize = True
        Me.chkXports2pDB.Location = New System.Drawing.Point(422, 6)
        Me.chkXports2pDB.Name = "chkXports2pDB"
        Me.chkXports2pDB.Size = New System.Drawing.Size(118, 24)
        Me.chkXports2pDB.TabIndex = 16
        Me.chkXports2pDB.Text = "dB && Phase"
        '
        'chkXports2pMA
        '
        Me.chkXports2pMA.AutoSize = True
        Me.chkXports2pMA.Location = New System.Drawing.Point(205, 6)
        Me.chkXports2pMA.Name = "chkXports2pMA"
        Me.chkXports2pMA.Size = New System.Drawing.Size(173, 24)
        Me.chkXports2pMA.TabIndex = 15
        Me.chkXports2pMA.Text = "Magnitude && Phase"
        '
        'chkXports2pRI
        '
        Me.chkXports2pRI.AutoSize = True
        Me.chkXports2pRI.Location = New System.Drawing.Point(13, 6)
        Me.chkXports2pRI.Name = "chkXports2pRI"
        Me.chkXports2pRI.Size = New System.Drawing.Size(155, 24)
        Me.chkXports2pRI.TabIndex = 14
        Me.chkXports2pRI.Text = "Real && Imaginary"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Radio50Ohms)
        Me.Panel1.Controls.Add(Me.Radio75Ohms)
        Me.Panel1.Location = New System.Drawing.Point(26, 292)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(588, 35)
        Me.Panel1.TabIndex = 21
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(13, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(239, 20)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Reference Impedance (Ohms):"
        '
        'Radio50Ohms
        '
        Me.Radio50Ohms.Checked = True
        Me.Radio50Ohms.Location = New System.Drawing.Point(282, 7)
        Me.Radio50Ohms.Name = "Radio50Ohms"
        Me.Radio50Ohms.Size = New System.Drawing.Size(64, 24)
        Me.Radio50Ohms.TabIndex = 17
        Me.Radio50Ohms.TabStop = True
        Me.Radio50Ohms.Text = "50"
        '
        'Radio75Ohms
        '
        Me.Radio75Ohms.Location = New System.Drawing.Point(371, 7)
        Me.Radio75Ohms.Name = "Radio75Ohms"
        Me.Radio75Ohms.Size = New System.Drawing.Size(64, 24)
        Me.Radio75Ohms.TabIndex = 18
        Me.Radio75Ohms.Text = "75"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(26, 229)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(342, 20)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Select output options for s2p file export"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(26, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(349, 20)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Select output options for CSV file export"
        '
        'chkXportS21MP
        '
        Me.chkXportS21MP.AutoSize = True
        Me.chkXportS21MP.Enabled = False
        Me.chkXportS21MP.Location = New System.Drawing.Point(294, 175)
        Me.chkXportS21MP.Name = "chkXportS21MP"
        Me.chkXportS21MP.Size = New System.Drawing.Size(207, 24)
        Me.chkXportS21MP.TabIndex = 8
        Me.chkXportS21MP.Text = "S21 Magnitude && Phase"
        '
        'chkXportS21RI
        '
        Me.chkXportS21RI.AutoSize = True
        Me.chkXportS21RI.Enabled = False
        Me.chkXportS21RI.Location = New System.Drawing.Point(51, 175)
        Me.chkXportS21RI.Name = "chkXportS21RI"
        Me.chkXportS21RI.Size = New System.Drawing.Size(189, 24)
        Me.chkXportS21RI.TabIndex = 7
        Me.chkXportS21RI.Text = "S21 Real && Imaginary"
        '
        'chkXportS11MP
        '
        Me.chkXportS11MP.AutoSize = True
        Me.chkXportS11MP.Enabled = False
        Me.chkXportS11MP.Location = New System.Drawing.Point(294, 143)
        Me.chkXportS11MP.Name = "chkXportS11MP"
        Me.chkXportS11MP.Size = New System.Drawing.Size(207, 24)
        Me.chkXportS11MP.TabIndex = 6
        Me.chkXportS11MP.Text = "S11 Magnitude && Phase"
        '
        'chkXportS11RI
        '
        Me.chkXportS11RI.AutoSize = True
        Me.chkXportS11RI.Enabled = False
        Me.chkXportS11RI.Location = New System.Drawing.Point(51, 143)
        Me.chkXportS11RI.Name = "chkXportS11RI"
        Me.chkXportS11RI.Size = New System.Drawing.Size(189, 24)
        Me.chkXportS11RI.TabIndex = 5
        Me.chkXportS11RI.Text = "S11 Real && Imaginary"
        '
        'chkXportMarkers
        '
        Me.chkXportMarkers.AutoSize = True
        Me.chkXportMarkers.Location = New System.Drawing.Point(333, 47)
        Me.chkXportMarkers.Name = "chkXportMarkers"
        Me.chkXportMarkers.Size = New System.Drawing.Size(131, 24)
        Me.chkXportMarkers.TabIndex = 4
        Me.chkXportMarkers.Text = "Data Markers"
        '
        'chkXportData
        '
        Me.chkXportData.AutoSize = True
        Me.chkXportData.Location = New System.Drawing.Point(26, 111)
        Me.chkXportData.Name = "chkXportData"
        Me.chkXportData.Size = New System.Drawing.Size(172, 24)
        Me.chkXportData.TabIndex = 3
        Me.chkXportData.Text = "Measurement Data"
        '
        'chkXportSetup
        '
        Me.chkXportSetup.AutoSize = True
        Me.chkXportSetup.Location = New System.Drawing.Point(26, 79)
        Me.chkXportSetup.Name = "chkXportSetup"
        Me.chkXportSetup.Size = New System.Drawing.Size(164, 24)
        Me.chkXportSetup.TabIndex = 2
        Me.chkXportSetup.Text = "Setup Parameters"
        '
        'chkXportLimits
        '
        Me.chkXportLimits.AutoSize = True
        Me.chkXportLimits.Location = New System.Drawing.Point(333, 79)
        Me.chkXportLimits.Name = "chkXportLimits"
        Me.chkXportLimits.Size = New System.Drawing.Size(110, 24)
        Me.chkXportLimits.TabIndex = 1
        Me.chkXportLimits.Text = "Limit Lines"
        '
        'chkXportDeviceInfo
        '
        Me.chkXportDeviceInfo.AutoSize = True
        Me.chkXportDeviceInfo.Location = New System.Drawing.Point(26, 47)
        Me.chkXportDeviceInfo.Name = "chkXportDeviceInfo"
        Me.chkXportDeviceInfo.Size = New System.Drawing.Size(168, 24)
        Me.chkXportDeviceInfo.TabIndex = 0
        Me.chkXportDeviceInfo.Text = "Device Information"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.ApertureUpDown)
        Me.GroupBox7.Controls.Add(Me.Label7)
        Me.GroupBox7.Location = New System.Drawing.Point(714, 324)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(366, 146)
        Me.GroupBox7.TabIndex = 4
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Group Delay"
        '
        'ApertureUpDown
        '
        Me.ApertureUpDown.DecimalPlaces = 1
        Me.ApertureUpDown.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.ApertureUpDown.Location = New System.Drawing.Point(185, 53)
        Me.ApertureUpDown.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.ApertureUpDown.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.ApertureUpDown.Name = "ApertureUpDown"
        Me.ApertureUpDown.Size = New System.Drawing.Size(72, 26)
        Me.ApertureUpDown.TabIndex = 2
        Me.ApertureUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ApertureUpDown.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(107, 57)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(75, 20)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Aperture:"
        '
        'chkMilliRho
        '
        Me.chkMilliRho.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMilliRho.Location = New System.Drawing.Point(18, 23)
        Me.chkMilliRho.Name = "chkMilliRho"
        Me.chkMilliRho.Size = New System.Drawing.Size(266, 25)
        Me.chkMilliRho.TabIndex = 13
        Me.chkMilliRho.Text = "milliRho"
        Me.chkMilliRho.Visible = False
        '
        'chk2GroupDelay
        '
        Me.chk2GroupDelay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk2GroupDelay.Location = New System.Drawing.Point(18, 139)
        Me.chk2GroupDelay.Name = "chk2GroupDelay"
        Me.chk2GroupDelay.Size = New System.Drawing.Size(265, 25)
        Me.chk2GroupDelay.TabIndex = 12
        Me.chk2GroupDelay.Text = "2-Port Group Delay"
        Me.chk2GroupDelay.Visible = False
        '
        'chkGroupDelay
        '
        Me.chkGroupDelay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGroupDelay.Location = New System.Drawing.Point(15, 199)
        Me.chkGroupDelay.Name = "chkGroupDelay"
        Me.chkGroupDelay.Size = New System.Drawing.Size(266, 25)
        Me.chkGroupDelay.TabIndex = 11
        Me.chkGroupDelay.Text = "Group Delay"
        Me.chkGroupDelay.Visible = False
        '
        'chk2Mag
        '
        Me.chk2Mag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk2Mag.Location = New System.Drawing.Point(18, 109)
        Me.chk2Mag.Name = "chk2Mag"
        Me.chk2Mag.Size = New System.Drawing.Size(265, 25)
        Me.chk2Mag.TabIndex = 10
        Me.chk2Mag.Text = "2-Port Magnitude (Rho)"
        Me.chk2Mag.Visible = False
        '
        'chkMag
        '
        Me.chkMag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMag.Location = New System.Drawing.Point(15, 168)
        Me.chkMag.Name = "chkMag"
        Me.chkMag.Size = New System.Drawing.Size(266, 25)
        Me.chkMag.TabIndex = 9
        Me.chkMag.Text = "1-Port Magnitude (Rho)"
        Me.chkMag.Visible = False
        '
        'chk2Gain
        '
        Me.chk2Gain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk2Gain.Location = New System.Drawing.Point(18, 51)
        Me.chk2Gain.Name = "chk2Gain"
        Me.chk2Gain.Size = New System.Drawing.Size(310, 25)
        Me.chk2Gain.TabIndex = 7
        Me.chk2Gain.Text = "2-Port Gain"
        Me.chk2Gain.Visible = False
        '
        'chk2Phase
        '
        Me.chk2Phase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk2Phase.Location = New System.Drawing.Point(18, 80)
        Me.chk2Phase.Name = "chk2Phase"
        Me.chk2Phase.Size = New System.Drawing.Size(310, 25)
        Me.chk2Phase.TabIndex = 8
        Me.chk2Phase.Text = "2-Port Phase"
        Me.chk2Phase.Visible = False
        '
        'tempPanel
        '
        Me.tempPanel.Controls.Add(Me.chk2Gain)
        Me.tempPanel.Controls.Add(Me.chkMilliRho)
        Me.tempPanel.Controls.Add(Me.chk2Phase)
        Me.tempPanel.Controls.Add(Me.chk2GroupDelay)
        Me.tempPanel.Controls.Add(Me.chkMag)
        Me.tempPanel.Controls.Add(Me.chkGroupDelay)
        Me.tempPanel.Controls.Add(Me.chk2Mag)
        Me.tempPanel.Location = New System.Drawing.Point(838, 45)
        Me.tempPanel.Name = "tempPanel"
        Me.tempPanel.Size = New System.Drawing.Size(230, 245)
        Me.tempPanel.TabIndex = 14
        Me.tempPanel.Visible = False
        '
        'PlotSetup
        '
        Me.AcceptButton = Me.bttnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.bttnCancel
        Me.ClientSize = New System.Drawing.Size(668, 502)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.tempPanel)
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
        Me.GroupBox2.ResumeLayout(False)
        Me.GridTabPage.ResumeLayout(False)
        Me.GridTabPage.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.OverlayTabPage.ResumeLayout(False)
        Me.OverlayTabPage.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.ExportTabPage.ResumeLayout(False)
        Me.ExportTabPage.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.ApertureUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tempPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents bttnOk As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PlotTabControl As System.Windows.Forms.TabControl
    Friend WithEvents DataTabPage As System.Windows.Forms.TabPage
    Friend WithEvents OverlayTabPage As System.Windows.Forms.TabPage
    Friend WithEvents GridTabPage As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSmoothing As System.Windows.Forms.TextBox
    Friend WithEvents VScrollSmoothing As System.Windows.Forms.VScrollBar
    Friend WithEvents cmboTraceMath As System.Windows.Forms.ComboBox
    Friend WithEvents chkSmoothing As System.Windows.Forms.CheckBox
    Friend WithEvents chkTraceMath As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkDTFSWR As System.Windows.Forms.CheckBox
    Friend WithEvents chk2Gain As System.Windows.Forms.CheckBox
    Friend WithEvents chk2Phase As System.Windows.Forms.CheckBox
    Friend WithEvents chkPhase As System.Windows.Forms.CheckBox
    Friend WithEvents chkCL As System.Windows.Forms.CheckBox
    Friend WithEvents chkVSWR As System.Windows.Forms.CheckBox
    Friend WithEvents chkDTFRL As System.Windows.Forms.CheckBox
    Friend WithEvents chkRL As System.Windows.Forms.CheckBox
    Friend WithEvents chkSmith As System.Windows.Forms.CheckBox
    Friend WithEvents chkLowerLimit As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpperLimit As System.Windows.Forms.CheckBox
    Friend WithEvents cmboTextSize As System.Windows.Forms.ComboBox
    Friend WithEvents chkMarkerTable As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents listOverlays As System.Windows.Forms.CheckedListBox
    Friend WithEvents bttnAddOverlay As System.Windows.Forms.Button
    Friend WithEvents bttnRemoveOverlay As System.Windows.Forms.Button
    Friend WithEvents bttnUpOverlay As System.Windows.Forms.Button
    Friend WithEvents bttnDownOverlay As System.Windows.Forms.Button
    Friend WithEvents txtUpperLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents RadioMarkerLine As System.Windows.Forms.RadioButton
    Friend WithEvents RadioMarkerTriangle As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDTFRL As System.Windows.Forms.Label
    Friend WithEvents lblDTFSWR As System.Windows.Forms.Label
    Friend WithEvents lbl2Phase As System.Windows.Forms.Label
    Friend WithEvents txtVSWRBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtDTFRLBottom As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtDTFSWRBottom As System.Windows.Forms.TextBox
    Friend WithEvents txt2GainTop As System.Windows.Forms.TextBox
    Friend WithEvents txtDTFSWRTop As System.Windows.Forms.TextBox
    Friend WithEvents txt2PhaseBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtDTFRLTop As System.Windows.Forms.TextBox
    Friend WithEvents txt2PhaseTop As System.Windows.Forms.TextBox
    Friend WithEvents txtPhaseTop As System.Windows.Forms.TextBox
    Friend WithEvents txtRLTop As System.Windows.Forms.TextBox
    Friend WithEvents txtVSWRTop As System.Windows.Forms.TextBox
    Friend WithEvents txtCLTop As System.Windows.Forms.TextBox
    Friend WithEvents lblCL As System.Windows.Forms.Label
    Friend WithEvents txt2GainBottom As System.Windows.Forms.TextBox
    Friend WithEvents lblPhase As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents lblRL As System.Windows.Forms.Label
    Friend WithEvents lblVSWR As System.Windows.Forms.Label
    Friend WithEvents txtCLBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtPhaseBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtRLBottom As System.Windows.Forms.TextBox
    Friend WithEvents lbl2Gain As System.Windows.Forms.Label
    Friend WithEvents RadioMeters As System.Windows.Forms.RadioButton
    Friend WithEvents RadioFeet As System.Windows.Forms.RadioButton
    Friend WithEvents RadioTime As System.Windows.Forms.RadioButton
    Friend WithEvents txtLowerLimit As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWeightAverage As System.Windows.Forms.CheckBox
    Friend WithEvents chkGhostTrace As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bttnResetLowerLimit As System.Windows.Forms.Button
    Friend WithEvents bttnResetUpperLimit As System.Windows.Forms.Button
    Friend WithEvents chkMag As System.Windows.Forms.CheckBox
    Friend WithEvents chk2Mag As System.Windows.Forms.CheckBox
    Friend WithEvents ExportTabPage As System.Windows.Forms.TabPage
    Friend WithEvents chkXportMarkers As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportS11RI As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportS11MP As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportS21RI As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportS21MP As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkXportDeviceInfo As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportLimits As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportSetup As System.Windows.Forms.CheckBox
    Friend WithEvents chkXportData As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkXports2pRI As System.Windows.Forms.RadioButton
    Friend WithEvents chkXports2pMA As System.Windows.Forms.RadioButton
    Friend WithEvents chkXports2pDB As System.Windows.Forms.RadioButton
    Friend WithEvents Radio75Ohms As System.Windows.Forms.RadioButton
    Friend WithEvents Radio50Ohms As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lbl2GroupDelay As System.Windows.Forms.Label
    Friend WithEvents txt2GDBottom As System.Windows.Forms.TextBox
    Friend WithEvents txt2GDTop As System.Windows.Forms.TextBox
    Friend WithEvents lblGroupDelay As System.Windows.Forms.Label
    Friend WithEvents txtGDBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtGDTop As System.Windows.Forms.TextBox
    Friend WithEvents chkGroupDelay As System.Windows.Forms.CheckBox
    Friend WithEvents chk2GroupDelay As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ApertureUpDown As System.Windows.Forms.NumericUpDown

End Class
