Imports PrireVel
Imports ZalreRo

''' <summary>
''' The main window: opens a measurement file into the view that fits it and answers the view's
''' events.
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents menuOpen As New MenuItem("&Open...")
    Private WithEvents cableView As SMCAAView
    Private WithEvents spectrumView As IXREMEXView
    Private ReadOnly openDialog As New OpenFileDialog()

    ' The JPEG options handed to a view when it asks for its options.
    Private ReadOnly jpegSummary As Boolean = True
    Private ReadOnly jpegDevice As Boolean = True

    Public Sub New()
        Text = "Measurement Viewer"
        ClientSize = New Drawing.Size(900, 650)
        Dim menuMarker As New MenuItem("&Marker")
        ' The views' marker searches take the clicked item, whose Tag names the marker or the
        ' two markers ("A;B") and whose Name the view's method.
        For Each search As String In {"Peak", "Valley"}
            Dim menuTo As New MenuItem("Marker to " & search)
            For i = 1 To 6
                menuTo.MenuItems.Add(New MenuItem("Marker " & i, AddressOf MarkerSearch_Click) With {.Tag = i, .Name = "MarkerTo" & search})
            Next
            menuMarker.MenuItems.Add(menuTo)
            menuMarker.MenuItems.Add(New MenuItem(search & " Between Markers 1 and 2", AddressOf MarkerSearch_Click) With {.Tag = "1;2", .Name = search & "BetweenMarkerAMarkerB"})
        Next
        Menu = New MainMenu(New MenuItem() {New MenuItem("&File", New MenuItem() {menuOpen}), menuMarker})
        openDialog.Filter = "Measurement files|*.smcaa;*.fmcaausb;*.vna;*.txt;*.ixremex;*.fmspa;*.lim|All files|*.*"
    End Sub

    Friend ReadOnly Property CurrentView As Control
        Get
            Return If(Controls.Count > 0, Controls(0), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Shows the file in the view that fits it. The view loads it before it is shown, and is not
    ''' kept when the file was refused: it then holds no data.
    ''' </summary>
    Public Function OpenFile(ByVal fileName As String) As Boolean
        Select Case IO.Path.GetExtension(fileName).ToLower()
            Case ".smcaa", ".fmcaausb", ".vna", ".txt"
                Dim view As New SMCAAView()
                If Not view.LoadFromFile(fileName) OrElse Not view.HaveData Then Return False
                cableView = view
                spectrumView = Nothing
                ShowView(view, fileName)
            Case Else
                Dim view As New IXREMEXView()
                view.LoadFromFile(fileName)
                If Not view.HaveData Then Return False
                spectrumView = view
                cableView = Nothing
                ShowView(view, fileName)
        End Select
        Return True
    End Function

    Private Sub ShowView(ByVal view As Control, ByVal fileName As String)
        view.Dock = DockStyle.Fill
        Controls.Clear()
        Controls.Add(view)
        Text = "Measurement Viewer - " & IO.Path.GetFileName(fileName)
    End Sub

    Private Sub menuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuOpen.Click
        If openDialog.ShowDialog(Me) = DialogResult.OK Then OpenFile(openDialog.FileName)
    End Sub

    Private Sub MarkerSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
        If CurrentView IsNot Nothing Then CallByName(CurrentView, sender.Name, CallType.Method, sender)
    End Sub

    Private Sub View_GetOptions(ByVal sender As Object, ByVal e As EventArgs) Handles cableView.GetOptions, spectrumView.GetOptions
        sender.JPEGSummary = jpegSummary
        sender.JPEGDevice = jpegDevice
    End Sub

    ' A file dropped on the spectrum view comes as the sender.
    Private Sub spectrumView_OpenThisFile(ByVal sender As Object, ByVal e As EventArgs) Handles spectrumView.OpenThisFile
        OpenFile(sender)
    End Sub

    Private Sub View_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles cableView.SavedDataFile, cableView.TitleChanged, spectrumView.SavedDataFile, spectrumView.TitleChanged, spectrumView.MouseModeChange
        Text = "Measurement Viewer - " & IO.Path.GetFileName(sender.CurrentFileName) & If(TypeOf sender Is IXREMEXView, " [" & spectrumView.MouseMode.ToString() & "]", "")
    End Sub
End Class
