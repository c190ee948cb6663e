''' <summary>
''' Edits a node's frequency and power through shared fields. The caller sets EditNodeFrequency,
''' EditNodePower, CenterFreqVal and RelativeStatus before showing the form, then reads the first
''' two back after it closes. On load, and in LoadGrid, a RelativeStatus of -1 shows the frequency
''' as an offset: CenterFreqVal minus EditNodeFrequency. OK reverses that subtraction, so with a
''' centre of 100, an entered 10 stores 90. OK parses both boxes with Val before closing, and letter
''' keys are discarded as they are typed. Esc or Cancel closes the form and leaves the shared fields
''' unchanged.
''' </summary>
Public Class frmNodeEdit
    Friend Shared EditNodeFrequency As Single
    Friend Shared EditNodePower As Single
    Friend Shared CenterFreqVal As Double
    Friend Shared RelativeStatus As Integer

    Dim myform As New PlotSetup

    Public Sub LoadGrid()
        If RelativeStatus = -1 Then
            txtFrequency.Text = Format((CenterFreqVal - EditNodeFrequency), "")
        Else
            txtFrequency.Text = Format(EditNodeFrequency, "")
        End If
        txtPower.Text = Format(EditNodePower, "")
    End Sub

    Private Sub txtFrequency_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFrequency.KeyPress

        Const KEY_ESC As Char = ChrW(27)
        Const KEY_RTN As Char = ChrW(13)

        If [Char].IsLetter(e.KeyChar) Then
            e.Handled = True
        ElseIf e.KeyChar.Equals(KEY_ESC) Then
            Me.Close()
        ElseIf e.KeyChar.Equals(KEY_RTN) Then
            ' Enter in either box commits both fields, as OK does.
            bttnOk_Click(sender, e)
        End If
    End Sub

    Private Sub txtPower_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPower.KeyPress
        Const KEY_ESC As Char = ChrW(27)
        Const KEY_RTN As Char = ChrW(13)

        If [Char].IsLetter(e.KeyChar) Then
            e.Handled = True
        ElseIf e.KeyChar.Equals(KEY_ESC) Then
            Me.Close()
        ElseIf e.KeyChar.Equals(KEY_RTN) Then
            bttnOk_Click(sender, e)
        End If
    End Sub

    Private Sub bttnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOk.Click
        If RelativeStatus = -1 Then
            EditNodeFrequency = CenterFreqVal - Val(txtFrequency.Text)
        Else
            EditNodeFrequency = Val(txtFrequency.Text)
        End If
        EditNodePower = Val(txtPower.Text)
        Me.Close()
    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        Me.Close()
    End Sub

    Private Sub txtFrequency_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFrequency.TextChanged

    End Sub

    Private Sub frmNodeEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If RelativeStatus = -1 Then
            txtFrequency.Text = Format((CenterFreqVal - EditNodeFrequency), "")
        Else
            txtFrequency.Text = Format(EditNodeFrequency, "")
        End If
        txtPower.Text = Format(EditNodePower, "")
    End Sub


End Class
