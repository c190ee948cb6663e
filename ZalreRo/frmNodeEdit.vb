''' <summary>
''' Edits one node's frequency and power through two shared fields. The caller sets
''' EditNodeFrequency and EditNodePower, then calls LoadGrid before showing the form. Enter in
''' either box, or OK, parses both boxes back into the shared fields and closes. Escape or Cancel
''' closes and leaves the fields as they were.
''' </summary>
Public Class frmNodeEdit

    Friend Shared EditNodeFrequency As Single
    Friend Shared EditNodePower As Single

    Public Sub LoadGrid()
      ' InvariantCulture writes a period as the decimal separator, which is the only separator Val
      ' reads, so 2.5 round-trips as "2.5".
      txtFrequency.Text = EditNodeFrequency.ToString(System.Globalization.CultureInfo.InvariantCulture)
      txtPower.Text = EditNodePower.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    Private Sub txtFrequency_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFrequency.KeyPress

      Const KEY_ESCAPE = Chr(27)
      Const KEY_ENTER = Chr(13)

      ' Only letters are blocked, so digits, signs, periods and control keys like Enter and Escape
      ' still arrive here.
      If Char.IsLetter(e.KeyChar) Then
        e.Handled = True
      ElseIf e.KeyChar.Equals(KEY_ESCAPE) Then
        Close()
      ElseIf e.KeyChar.Equals(KEY_ENTER) Then
        ' Val gives 0 for an empty box and stops at the first character it cannot read, so "1.5.2"
        ' becomes 1.5.
        EditNodeFrequency = Val(txtFrequency.Text)
        EditNodePower = Val(txtPower.Text)
        Close()
      End If
    End Sub

    Private Sub txtPower_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPower.KeyPress

      Const KEY_ESCAPE = Chr(27)
      Const KEY_ENTER = Chr(13)

      If Char.IsLetter(e.KeyChar) Then
        e.Handled = True
      ElseIf e.KeyChar.Equals(KEY_ESCAPE) Then
        Close()
      ElseIf e.KeyChar.Equals(KEY_ENTER) Then
        EditNodeFrequency = Val(txtFrequency.Text)
        EditNodePower = Val(txtPower.Text)
        Close()
      End If
    End Sub

    Private Sub bttnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOk.Click

        EditNodeFrequency = Val(txtFrequency.Text)
        EditNodePower = Val(txtPower.Text)

        Close()

    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        Close()
    End Sub

    Private Sub frmNodeEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
