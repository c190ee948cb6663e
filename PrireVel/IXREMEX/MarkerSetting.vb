' Holds the data behind one marker row and one table column header. MarkerInfo takes every value
' through its single constructor, and the shared factories NormalMarker, Create and CreateEmpty
' fill in fixed reference, function and state values for common cases. MarkerModeText turns the
' stored mode into display text through a private lookup table. HeaderField pairs a column caption
' with a width given as a percentage.
Namespace IXREMEX

    Public Class MarkerInfo
        Private _mkrFunc As MarkerFunction = MarkerFunction.None

        ''' <summary>
        ''' Gives the display text for each mode, which MarkerModeText reads. Position shows as
        ''' "Normal" and Off shows as "-".
        ''' </summary>
        Private _markerModeNames As System.Collections.Generic.Dictionary(Of MarkerMode, String) = _
            New System.Collections.Generic.Dictionary(Of MarkerMode, String) From _
            {
            {MarkerMode.Delta, "Delta"}, _
            {MarkerMode.Fixed, "Fixed"}, _
            {MarkerMode.Position, "Normal"}, _
            {MarkerMode.Off, "-"}
            }

        ''' <summary>
        ''' Copies each argument into its property exactly as given, with no checks. Trace, function
        ''' and state default to 1, None and 1.
        ''' </summary>
        Public Sub New(ByVal mkrNum As Integer, ByVal mode As MarkerMode, ByVal refMkrNum As Integer,
                                    ByVal xVal As Double, ByVal yVal As Double,
                                    Optional ByVal mkrTraceNum As Integer = 1,
                                    Optional ByVal mkrFunction As MarkerFunction = MarkerFunction.None,
                                    Optional ByVal state As Integer = 1)
            MyClass.MarkerNumber = mkrNum
            MyClass.MarkerMode = mode
            MyClass.MarkerFunction = mkrFunction
            MyClass.TraceNumber = mkrTraceNum
            MyClass.MarkerReference = refMkrNum
            MyClass.XValue = xVal
            MyClass.YValue = yVal
            MyClass.MarkerState = state

        End Sub

        Public Property MarkerNumber() As Integer
        Public Property MarkerMode() As MarkerMode
        Public ReadOnly Property MarkerModeText() As String
            Get
                ' Looks up the current mode in _markerModeNames. A mode with no entry in that
                ' table raises KeyNotFoundException.
                Return _markerModeNames(MarkerMode)
            End Get
        End Property

        Public Property MarkerFunction As MarkerFunction
            Get
                Return _mkrFunc
            End Get
            Set(value As MarkerFunction)
                _mkrFunc = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a Position-mode marker with reference 0 and state 1. Create and CreateEmpty use
        ''' reference -1 instead.
        ''' </summary>
        Public Shared Function NormalMarker(ByVal mkrNum As Integer, ByVal xVal As Double,
                                              ByVal yVal As Double, Optional ByVal traceNum As Integer = 1) As MarkerInfo
            Return New MarkerInfo(mkrNum, MarkerMode.Position, 0, xVal, yVal, traceNum, CType(65537, MarkerFunction), 1)
        End Function

        Public Shared Function Create(ByVal mkrNum As Integer,
                                              ByVal mode As MarkerMode, ByVal xVal As Double,
                                              ByVal yVal As Double,
                                              Optional ByVal traceNum As Integer = 1) As MarkerInfo
            ' The caller chooses the mode, but the function is always None and the state is always
            ' 1.
            Return New MarkerInfo(mkrNum, mode, -1, xVal, yVal, traceNum, MarkerFunction.None, 1)
        End Function

        Public Shared Function CreateEmpty(ByVal mkrNum As Integer) As MarkerInfo
            ' Makes an Off marker at 0,0 on trace 1, so its MarkerModeText reads "-".
            Return New MarkerInfo(mkrNum, MarkerMode.Off, -1, 0, 0, 1, MarkerFunction.None, 1)
        End Function

        Public Property TraceNumber() As Integer
        Public Property XValue() As Double
        Public Property YValue() As Double
        Public Property MarkerReference() As Integer
        Public Property MarkerState() As Integer

    End Class

    Public Class HeaderField
        ''' <summary>
        ''' Stores the width as given, with no check of its range.
        ''' </summary>
        Public Sub New(ByVal caption As String, ByVal widthPercent As Single)
            MyClass.Caption = caption
            MyClass.WidthPercent = widthPercent
        End Sub
        Public Property Caption() As String
        Public Property WidthPercent() As Single
    End Class

End Namespace
