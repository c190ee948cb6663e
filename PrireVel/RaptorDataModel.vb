''' <summary>
''' Opens a spectrum file (root &lt;Rendalor&gt;) as the data model its content calls for: the
''' Application &gt; Port layout is an MS2710xA file (root namespace classes); the Application &gt;
''' Modes layout is an MS20x0A file (FMSpa classes) when it carries a Checksum element or an MS20
''' model, and an MS276xA file (Model6xA classes) otherwise.
''' </summary>
Public Class RaptorDataModel

    ''' <summary>
    ''' Reads fileName and runs the model's read steps, the checksum check last, so IsValid and
    ''' IsChecksumValid tell the result. A file that is not such XML throws.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal fileName As String) As BaseDataModel
        Dim root As XElement = XDocument.Load(fileName).Root
        Dim model As BaseDataModel
        If root.Element("Application")?.Element("Port") IsNot Nothing Then
            model = New MS2710xADataModel(Deserialize(GetType(Rendalor), fileName))
        ElseIf root.Element("Checksum") IsNot Nothing OrElse
            If(root.Element("Header")?.Element("Model")?.Attribute("value")?.Value, "").StartsWith("MS20") Then
            model = New MS20x0ADataModel(Deserialize(GetType(FMSpa.Rendalor), fileName))
        Else
            model = New MS276xADataModel(Deserialize(GetType(Model6xA.Rendalor), fileName))
        End If
        model.ReadSpectrumSettings()
        model.BuildMarkerIndex()
        model.ReadApplicationSettings()
        model.ReadExtraData()
        model.ValidateChecksum(fileName)
        Return model
    End Function

    Private Shared Function Deserialize(ByVal documentType As Type, ByVal fileName As String) As Object
        Using reader As New IO.StreamReader(fileName)
            Return New XmlSerializer(documentType).Deserialize(reader)
        End Using
    End Function

End Class
