''' <summary>
''' Loads an XML file into the RaptorCAA.Rendalor object graph and indexes its system and
''' application-mode settings by id. The constructor is private, so CreateFromFile is the only way
''' to get an instance. It deserializes the file, then fills both dictionaries before returning, so
''' lookups never see them empty. GetAppModeSetting reads from the application-mode index.
''' </summary>
Public Class DataModel

    Private dataRoot As RaptorCAA.Rendalor

    Private systemSettings As New Dictionary(Of String, Object)

    Private appModeSettings As New Dictionary(Of String, Object)

    Private sub new(rootNode As RaptorCAA.Rendalor)
        MyBase.New()
        dataRoot = rootNode
    end sub

    private sub ReadApplicationModeSettings()
        Dim appSetting = dataRoot.Application.Settings
        For Each curSetting In dataRoot.Application.Modes.Mode.Settings
            ' Writing through the indexer means a repeated id keeps the last setting seen instead
            ' of throwing.
            appModeSettings(curSetting.id) = curSetting
        Next
    End Sub

    Public Shared Function CreateFromFile(filename As String) As DataModel
        Using sr As New IO.StreamReader(filename)

            Dim theData As RaptorCAA.Rendalor
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(RaptorCAA.Rendalor))
            theData = serializer.Deserialize(sr)

            Dim dataModel As New DataModel(theData)
            dataModel.ReadSystemSettings()
            dataModel.ReadApplicationModeSettings()

            Return dataModel
        End Using
    End Function


    Public Function GetAppModeSetting(Of T)(settingId As String) As T
        ' An id that was never loaded makes the Dictionary indexer throw KeyNotFoundException.
        Dim data As RaptorCAA.RendalorApplicationModesModeSetting = appModeSettings(settingId)
        ' Convert.ChangeType turns the stored value into T, for example "5" with T = Integer gives
        ' 5; text that cannot convert throws.
        Return CType(Convert.ChangeType(data.value, GetType(T)), T)
    End Function

    private sub ReadSystemSettings()
        Dim curAppSettings = dataRoot.System.Settings
        For Each setting As RaptorCAA.RendalorSystemSetting In curAppSettings
            systemSettings(setting.id) = setting
        Next
    End sub
End Class
