''' <summary>
''' Marker presets (.xml) and limit-line presets (.lim) of the cable/antenna view. A file is
''' built by CreatePresetXML and the Add calls, each of which writes the file at once, and read
''' back after SetFileName by the Get calls:
''' &lt;Preset&gt;
'''   &lt;ApplicationPreset&gt;&lt;ApplicationType&gt;VNA&lt;/ApplicationType&gt;&lt;ApplicationDomain&gt;Frequency&lt;/ApplicationDomain&gt;&lt;/ApplicationPreset&gt;
'''   &lt;GraphLimitsPreset&gt;&lt;GraphLimits MinX=".." MaxX=".."/&gt;&lt;/GraphLimitsPreset&gt;
'''   &lt;MarkerPreset&gt;&lt;Marker Name="0" Value=".." Point=".." Power=".." State=".."/&gt;&lt;DeltaMarker .../&gt;&lt;/MarkerPreset&gt;
'''   &lt;LimitLinePreset&gt;&lt;LimitLine Name="UpperLimitLine" Visible="True" Count="2"&gt;&lt;Node X=".." Y=".."/&gt;...&lt;/LimitLine&gt;&lt;/LimitLinePreset&gt;
''' &lt;/Preset&gt;
''' Limit lines are the views' LimitLines(line, plane, node) arrays: plane 0 is X, plane 1 is Y.
''' </summary>
Public Class Preset

    ''' <summary>
    ''' Every Add call saves this whole document to fileName, so the file on disk matches it after
    ''' each call; CreatePresetXML or SetFileName sets it up.
    ''' </summary>
    Protected doc As XmlDocument
    Protected fileName As String
    ''' <summary>
    ''' New elements go into this element, or into the root when it is Nothing. Each Add...Preset
    ''' call must come before its elements, or the elements land under the root or the previous
    ''' section, where the reading paths such as /Preset/MarkerPreset/... will not find them.
    ''' </summary>
    Private section As XmlElement
    ''' <summary>
    ''' Writing and reading both use the invariant culture, so numbers always use "." whatever the
    ''' user's locale is.
    ''' </summary>
    Private Shared ReadOnly inv As CultureInfo = CultureInfo.InvariantCulture

#Region "Writing"
    ''' <summary>
    ''' Starts a document that holds only the declaration and an empty Preset root, and overwrites
    ''' presetFileName at once.
    ''' </summary>
    Public Sub CreatePresetXML(ByVal presetFileName As String)
        fileName = presetFileName
        doc = New XmlDocument()
        doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        doc.AppendChild(doc.CreateElement("Preset"))
        ' Until the next Add...Preset call, elements go under the root.
        section = Nothing
        Save()
    End Sub

    Public Sub AddApplicationPreset()
        AddSection("ApplicationPreset")
    End Sub

    Public Sub AddApplicationTypeElement(ByVal applicationType As String)
        AddText("ApplicationType", applicationType)
    End Sub

    Public Sub AddApplicationDomainElement(ByVal applicationDomain As String)
        AddText("ApplicationDomain", applicationDomain)
    End Sub

    Public Sub AddGraphLimitsPreset()
        AddSection("GraphLimitsPreset")
    End Sub

    ''' <summary>
    ''' GetGraphLimits reads only /Preset/GraphLimitsPreset/GraphLimits, so AddGraphLimitsPreset
    ''' must be the current section.
    ''' </summary>
    Public Sub AddGraphLimitsElement(ByVal minX As Double, ByVal maxX As Double)
        Dim e As XmlElement = NewElement("GraphLimits")
        SetNumber(e, "MinX", minX)
        SetNumber(e, "MaxX", maxX)
        Save()
    End Sub

    Public Sub AddMarkerPreset()
        AddSection("MarkerPreset")
    End Sub

    Public Sub AddMarkerElement(ByVal markerName As String, ByVal value As Double, ByVal point As Single, ByVal power As Double, ByVal state As Integer)
        ' Passing Nothing as ref leaves out the Ref attribute.
        AddMarker("Marker", markerName, value, point, power, state, Nothing)
    End Sub

    Public Sub AddDeltaMarkerElement(ByVal markerName As String, ByVal value As Double, ByVal point As Single, ByVal power As Double, ByVal state As Integer)
        AddMarker("DeltaMarker", markerName, value, point, power, state, Nothing)
    End Sub

    Public Sub AddLimitLinePreset()
        AddSection("LimitLinePreset")
    End Sub

    ''' <summary>Writes the first nodeCount nodes of line lineIndex of limitLines.</summary>
    Public Sub AddLimitLineElement(ByVal lineName As String, ByVal visible As Boolean, ByVal nodeCount As Integer, ByVal limitLines As Single(,,), ByVal limitNodeCount As Short(), ByVal lineIndex As Integer)
        Dim e As XmlElement = NewElement("LimitLine")
        e.SetAttribute("Name", lineName)
        e.SetAttribute("Visible", visible.ToString())
        ' Count stores nodeCount as given, but GetLimitLineCount counts the Node children instead.
        e.SetAttribute("Count", nodeCount.ToString(inv))
        ' Node i takes X from plane 0 and Y from plane 1, so nodeCount must not exceed
        ' limitLines.GetLength(2).
        For i As Integer = 0 To nodeCount - 1
            Dim node As XmlElement = doc.CreateElement("Node")
            SetNumber(node, "X", limitLines(lineIndex, 0, i))
            SetNumber(node, "Y", limitLines(lineIndex, 1, i))
            e.AppendChild(node)
        Next
        Save()
    End Sub

    ''' <summary>
    ''' ref is an Object so that Nothing can mean no Ref attribute; a boxed 0 still writes Ref="0".
    ''' </summary>
    Protected Sub AddMarker(ByVal tag As String, ByVal markerName As String, ByVal value As Double, ByVal point As Single, ByVal power As Double, ByVal state As Integer, ByVal ref As Object)
        Dim e As XmlElement = NewElement(tag)
        e.SetAttribute("Name", markerName)
        SetNumber(e, "Value", value)
        SetNumber(e, "Point", point)
        SetNumber(e, "Power", power)
        e.SetAttribute("State", state.ToString(inv))
        If ref IsNot Nothing Then e.SetAttribute("Ref", CInt(ref).ToString(inv))
        Save()
    End Sub

    Private Sub AddSection(ByVal tag As String)
        section = doc.CreateElement(tag)
        doc.DocumentElement.AppendChild(section)
        Save()
    End Sub

    Private Sub AddText(ByVal tag As String, ByVal text As String)
        NewElement(tag).InnerText = text
        Save()
    End Sub

    Private Function NewElement(ByVal tag As String) As XmlElement
        Dim e As XmlElement = doc.CreateElement(tag)
        If section Is Nothing Then doc.DocumentElement.AppendChild(e) Else section.AppendChild(e)
        Return e
    End Function

    Private Shared Sub SetNumber(ByVal e As XmlElement, ByVal name As String, ByVal value As Double)
        ' The "R" format writes enough digits for Number to parse back the same Double; a Single
        ' widened to Double comes back through CSng as the same Single.
        e.SetAttribute(name, value.ToString("R", inv))
    End Sub

    ''' <summary>
    ''' Writes the whole file on every call, so building a preset rewrites it once per Add call.
    ''' </summary>
    Private Sub Save()
        doc.Save(fileName)
    End Sub
#End Region

#Region "Reading"
    ''' <summary>
    ''' Loads an existing file and resets section, so a later Add call would append under the root
    ''' and save over the loaded file.
    ''' </summary>
    Public Sub SetFileName(ByVal presetFileName As String)
        fileName = presetFileName
        doc = New XmlDocument()
        doc.Load(presetFileName)
        section = Nothing
    End Sub

    ''' <summary>Leaves applicationType as it is when the file names none.</summary>
    Public Sub GetApplicationType(ByRef applicationType As String)
        Dim e As XmlNode = doc.SelectSingleNode("/Preset/ApplicationPreset/ApplicationType")
        If e IsNot Nothing Then applicationType = e.InnerText
    End Sub

    Public Sub GetApplicationDomain(ByRef applicationDomain As String)
        Dim e As XmlNode = doc.SelectSingleNode("/Preset/ApplicationPreset/ApplicationDomain")
        If e IsNot Nothing Then applicationDomain = e.InnerText
    End Sub

    ''' <summary>
    ''' maxX comes first here, the opposite of AddGraphLimitsElement's order.
    ''' </summary>
    Public Sub GetGraphLimits(ByRef maxX As Double, ByRef minX As Double)
        ' When the element is missing this throws FormatException, while GetApplicationType leaves
        ' its argument unchanged.
        Dim e As XmlElement = Required("/Preset/GraphLimitsPreset/GraphLimits")
        maxX = Number(e, "MaxX")
        minX = Number(e, "MinX")
    End Sub

    Public Sub GetMarkerValues(ByVal markerName As String, ByRef value As Double, ByRef point As Single, ByRef power As Single, ByRef state As Integer)
        GetMarker("Marker", markerName, value, point, power, state, Nothing)
    End Sub

    Public Sub GetDeltaMarkerValues(ByVal markerName As String, ByRef value As Double, ByRef point As Single, ByRef power As Single, ByRef state As Integer)
        GetMarker("DeltaMarker", markerName, value, point, power, state, Nothing)
    End Sub

    Protected Sub GetMarker(ByVal tag As String, ByVal markerName As String, ByRef value As Double, ByRef point As Single, ByRef power As Single, ByRef state As Integer, ByRef ref As Integer)
        ' Takes the first element under MarkerPreset whose Name matches; a missing State attribute
        ' makes Integer.Parse throw.
        Dim e As XmlElement = Required("/Preset/MarkerPreset/" & tag & "[@Name='" & markerName & "']")
        value = Number(e, "Value")
        point = CSng(Number(e, "Point"))
        power = CSng(Number(e, "Power"))
        state = Integer.Parse(e.GetAttribute("State"), inv)
        ' ref changes only when Ref is present, so callers set a default first, as IXREMEXPreset
        ' does with 0.
        If e.HasAttribute("Ref") Then ref = Integer.Parse(e.GetAttribute("Ref"), inv)
    End Sub

    ''' <summary>False when the file holds no such line.</summary>
    Public Sub GetLimitLineVisibility(ByVal lineName As String, ByRef visible As Boolean)
        Dim e As XmlElement = LimitLine(lineName)
        ' Boolean.Parse accepts "True"/"False" in any case, as Boolean.ToString writes them.
        visible = e IsNot Nothing AndAlso Boolean.Parse(e.GetAttribute("Visible"))
    End Sub

    Public Sub GetLimitLineCount(ByVal lineName As String, ByRef count As Integer)
        Dim e As XmlElement = LimitLine(lineName)
        ' Counts the Node children, not the Count attribute.
        count = If(e Is Nothing, 0, e.SelectNodes("Node").Count)
    End Sub

    ''' <summary>The extent of the first count nodes of the line.</summary>
    Public Sub CheckGraphLimits(ByVal lineName As String, ByVal count As Integer, ByRef minX As Double, ByRef maxX As Double, ByRef maxY As Double, ByRef minY As Double)
        Dim nodes As XmlNodeList = LimitLine(lineName).SelectNodes("Node")
        ' At i = 0 all four bounds take the first node's values; with count 0 or no nodes the
        ' arguments stay as passed. Example: nodes (1,5), (3,2), (2,7) with count 3 give minX 1,
        ' maxX 3, minY 2, maxY 7.
        For i As Integer = 0 To Math.Min(count, nodes.Count) - 1
            Dim x As Double = Number(CType(nodes(i), XmlElement), "X")
            Dim y As Double = Number(CType(nodes(i), XmlElement), "Y")
            If i = 0 OrElse x < minX Then minX = x
            If i = 0 OrElse x > maxX Then maxX = x
            If i = 0 OrElse y < minY Then minY = y
            If i = 0 OrElse y > maxY Then maxY = y
        Next
    End Sub

    ''' <summary>Copies the first count nodes into line lineIndex of limitLines.</summary>
    Public Sub GetLimitLineValues(ByVal lineName As String, ByVal limitNodeCount As Short(), ByVal lineIndex As Integer, ByVal count As Integer, ByVal limitLines As Single(,,))
        Dim nodes As XmlNodeList = LimitLine(lineName).SelectNodes("Node")
        ' Clamps to count, to the nodes present and to the array's node size. Example: count 10, 6
        ' nodes and room for 4 copy 4 nodes and set limitNodeCount(lineIndex) to 4; slots past n
        ' keep their old values.
        Dim n As Integer = Math.Min(Math.Min(count, nodes.Count), limitLines.GetLength(2))
        For i As Integer = 0 To n - 1
            limitLines(lineIndex, 0, i) = CSng(Number(CType(nodes(i), XmlElement), "X"))
            limitLines(lineIndex, 1, i) = CSng(Number(CType(nodes(i), XmlElement), "Y"))
        Next
        limitNodeCount(lineIndex) = CShort(n)
    End Sub

    Private Function LimitLine(ByVal lineName As String) As XmlElement
        ' Returns the first LimitLine with that Name, or Nothing.
        Return CType(doc.SelectSingleNode("/Preset/LimitLinePreset/LimitLine[@Name='" & lineName & "']"), XmlElement)
    End Function

    Private Function Required(ByVal path As String) As XmlElement
        Dim e As XmlElement = CType(doc.SelectSingleNode(path), XmlElement)
        If e Is Nothing Then Throw New FormatException("The preset file " & fileName & " has no " & path & ".")
        Return e
    End Function

    Private Shared Function Number(ByVal e As XmlElement, ByVal name As String) As Double
        ' NumberStyles.Float allows a sign, a decimal point, an exponent and surrounding
        ' whitespace, but no thousands separators.
        Return Double.Parse(e.GetAttribute(name), NumberStyles.Float, inv)
    End Function
#End Region

End Class
