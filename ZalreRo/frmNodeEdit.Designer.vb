<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNodeEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtFrequency As System.Windows.Forms.TextBox
    Friend WithEvents txtPower As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents bttnOk As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtFrequency = New System.Windows.Forms.TextBox()
        Me.txtPower = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.bttnCancel = New System.Windows.Forms.Button()
        Me.bttnOk = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtFrequency
        '
        Me.txtFrequency.Location = New System.Drawing.Point(90, 8)
        Me.txtFrequency.Name = "txtFrequency"
        Me.txtFrequency.Size = New System.Drawing.Size(86, 20)
        Me.txtFrequency.TabIndex = 1
        '
        'txtPower
        '
        Me.txtPower.Location = New System.Drawing.Point(90, 32)
        Me.txtPower.Name = "txtPower"
        Me.txtPower.Size = New System.Drawing.Size(86, 20)
        Me.txtPower.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Freq/Dist:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Amplitude:"
        '
        'bttnCancel
        '
        Me.bttnCancel.Location = New System.Drawing.Point(98, 60)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(62, 24)
        Me.bttnCancel.TabIndex = 5
        Me.bttnCancel.Text = "Cancel"
        '
        'bttnOk
        '
        Me.bttnOk.Location = New System.Drawing.Point(26, 60)
        Me.bttnOk.Name = "bttnOk"
        Me.bttnOk.Size = New System.Drawing.Size(62, 24)
        Me.bttnOk.TabIndex = 4
        Me.bttnOk.Text = "Ok"
        '
        'frmNodeEdit
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(186, 94)
        Me.Controls.Add(Me.bttnCancel)
        Me.Controls.Add(Me.bttnOk)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPower)
        Me.Controls.Add(Me.txtFrequency)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmNodeEdit"
        Me.Text = " Edit Limit Line Node "
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
