Module Program
    ''' <summary>Starts the viewer; a file named on the command line is opened at once.</summary>
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Dim form As New MainForm()
        If args.Length > 0 Then AddHandler form.Shown, Sub() form.OpenFile(args(0))
        Application.Run(form)
    End Sub
End Module
