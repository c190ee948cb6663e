' Loads a trace file into the control and answers queries about the loaded trace. Both load
' methods clear the control, read the whole file into TraceData and branch on the file name: a
' name ending in "lim" goes to OpenIXREMEXLimit. Any other file is checksum-tested, has its line
' endings normalised and its "@" characters turned into commas, and is then passed to OpenIXREMEX.
' CurrentFile is set only when iPreviewMode is 0. Overlay loading first resolves a missing overlay
' file against the current file's folder, then fills the overlay's X/Y arrays from a separate data
' model.
Imports System.Drawing.Drawing2D
Imports System.Web.Script.Serialization
Imports System.Dynamic
Imports System.IO
Imports RsaParser
Imports System.Xml.Serialization

Partial Public Class IXREMEXView
    Inherits UserControl

#Region "Types"

#End Region

#Region "Members/Properties"


#End Region

    Public Function HaveIChanged() As Boolean
        HaveIChanged = bIHaveChanged
    End Function

    Public Function GPSAvailable() As Boolean
        ' Val gives 0 for text it cannot read as a number, so a blank or non-numeric GPS_FIX_AVAIL
        ' yields False.
        GPSAvailable = Val(ExtractParameter("GPS_FIX_AVAIL", -1, 1, "")) = 1
    End Function

    Public Function GPSInfo() As String
        ' With a fix, the result is three fields joined by "|" in the order time, longitude,
        ' latitude; without one it is an empty string.
        If (Val(ExtractParameter("GPS_FIX_AVAIL", -1, 1, "")) = 1) Then
            GPSInfo = ExtractParameter("GPS_FIX_TIME", -1, 1, "") & "|"
            GPSInfo = GPSInfo & ExtractParameter("GPS_FIX_LONGITUDE", -1, 1, "") & "|"
            GPSInfo = GPSInfo & ExtractParameter("GPS_FIX_LATITUDE", -1, 1, "")
        Else
            GPSInfo = ""
        End If
    End Function

#Region "Public Properties"
    Public Property MouseMode() As MouseModes
        Get
            MouseMode = iMouseMode
        End Get
        Set(value As MouseModes)
            If iMouseMode <> 0 Then
                iMouseMode = value
            End If
        End Set
    End Property

    Public Property AllowZoom() As Boolean
        Get
            AllowZoom = bCanZoom
        End Get
        Set(value As Boolean)
            bCanZoom = value
        End Set
    End Property

    Public Property JPEGSummary() As Boolean
        Get
            JPEGSummary = bJPEGSummary
        End Get
        Set(value As Boolean)
            bJPEGSummary = value
        End Set
    End Property

    Public Property JPEGDevice() As Boolean
        Get
            JPEGDevice = bJPEGDevice
        End Get
        Set(value As Boolean)
            bJPEGDevice = value
        End Set
    End Property
#End Region

#Region "Public_Methods"
    ''' <summary>
    ''' Acts as a single switch for all five overlays. If any overlay is shown, all are hidden; if
    ''' none is shown, each overlay whose Name sorts above " " is shown. For example, with overlays
    ''' 0 and 2 named and none visible, one call shows both and the next call hides both.
    ''' </summary>
    Public Sub ToggleOverlays()
        Dim i As Short
        Dim OverlayOn As Boolean

        OverlayOn = False
        For i = 0 To 4
            OverlayOn = OverlayOn Or Overlays(i).bShowOverlay
        Next
        For i = 0 To 4
            Overlays(i).bShowOverlay = (Overlays(i).Name > " ") And Not (OverlayOn)
        Next
        SetUpControl()

    End Sub
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Unlike LoadFromFile, this reads the file in binary mode, skips ReadMarkerLimitColors and
    ''' hides the marker table. On a checksum failure with no message shown (preview mode or
    ''' bShowMessages off), loading still continues with CheckSumFailed left True.
    ''' </summary>
    Public Sub LoadFromFileMarkersOff(Filename As String)

        Clear(False)
        TraceData = ""
        If iPreviewMode = 0 Then
            CurrentFile = Filename
        End If

        Try
            ' The string is pre-sized with Space(LOF(1)), so FileGet reads exactly the file's
            ' length. Errors here, including file number 1 already being in use, go to the Catch
            ' block.
            FileOpen(1, Filename, OpenMode.Binary)
            TraceData = Space(LOF(1))
            FileGet(1, TraceData)
            FileClose(1)

            ' Reversing the name and taking three characters tests the last three characters of
            ' the name against "lim".
            If Mid(StrReverse(Filename), 1, 3) = "mil" Then
                limitextension = True
                OpenIXREMEXLimit(Filename)
                SetUpControl()
            Else
                limitextension = False

                If Not (TestCheckSum(TraceData)) Then
                    CheckSumFailed = True
                    If (iPreviewMode = 0) And bShowMessages Then
                        MsgBox("Checksum is not valid.  File cannot be loaded." & vbCrLf & Filename, MsgBoxStyle.Critical, "File Open Error")
                        ' Holding Ctrl when the message is dismissed overrides the failure: the
                        ' flag is cleared and loading continues.
                        If Not (CBool(GetKeyState(Keys.ControlKey) < 0)) Then
                            Exit Sub
                        Else
                            CheckSumFailed = False
                        End If
                    End If
                Else
                    CheckSumFailed = False
                End If

                ' Substitute all @'s with commas
                Dim tWork As String = Replace(TraceData, vbCrLf, Chr(10))
                ' Turning CRLF into LF and then every LF into CRLF makes bare LF endings CRLF
                ' without doubling existing ones, e.g. "a" LF "b" CRLF "c" becomes "a" CRLF "b"
                ' CRLF "c".
                tWork = Replace(tWork, Chr(10), vbCrLf)
                TraceData = Replace(tWork, "@", ",")
                Clear(False)
                OpenIXREMEX(Filename)
            End If
            ' This line is skipped when the Ctrl override is not used and the method exits early.
            bShowMarkerTable = False
        Catch e As Exception
            If bShowMessages Then
                MsgBox("Error loading requested file." & vbCrLf & e.Message, MsgBoxStyle.Critical, "File Error")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' File.ReadAllText decodes the file as text. Limit files exit right after setup, so the
    ''' checksum and the "@" substitution apply only to trace files.
    ''' </summary>
    Public Sub LoadFromFile(Filename As String)

        Clear(False)
        TraceData = ""
        If iPreviewMode = 0 Then
            CurrentFile = Filename
        End If

        Try
            TraceData = File.ReadAllText(Filename)

            ReadMarkerLimitColors()
            If Mid(StrReverse(Filename), 1, 3) = "mil" Then
                limitextension = True
                OpenIXREMEXLimit(Filename)
                SetUpControl()
                Exit Sub
            Else
                limitextension = False

                ' The checksum is tested for this file before the flag is used.
                CheckSumFailed = Not (TestCheckSum(TraceData))
                ' Without messages or in preview mode, a failed checksum does not stop the load;
                ' only CheckSumFailed records it.
                If CheckSumFailed Then
                    If (iPreviewMode = 0) And bShowMessages Then
                        MsgBox("Checksum is not valid.  File cannot be loaded." & vbCrLf & Filename, MsgBoxStyle.Critical Or CType(&H40000, MsgBoxStyle), "File Open Error")
                        If Not (CBool(GetKeyState(Keys.ControlKey) < 0)) Then
                            Exit Sub
                        End If
                    End If
                End If

                ' Substitute all @'s with commas
                Dim tWork As String = Replace(TraceData, vbCrLf, Chr(10))
                tWork = Replace(tWork, Chr(10), vbCrLf)
                TraceData = Replace(tWork, "@", ",")
                Clear(False)
                OpenIXREMEX(Filename)
            End If
        Catch e As Exception
            If bShowMessages Then
                MsgBox("Error loading requested file." & vbCrLf & e.Message, MsgBoxStyle.Critical, "File Error")
            End If
        End Try
    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Returns False for an empty or unresolved name. The point count comes from the overlay model,
    ''' but the frequency range and reference offset come from ixremexModel, so the overlay is
    ''' placed on the main trace's axis.
    ''' </summary>
    Private Function LoadOverlayData(ByRef Overlay As OverlayStructure) As Boolean
        Dim iIndex As Integer
        Dim Value As String
        Dim Points As Integer
        Dim RefOffset As Double
        Dim iFrequency As Integer
        Dim unitSelect As Integer
        Dim StartF, EndF As Double

        iIndex = 0
        Overlay.Name = ResolveOverlayName(Overlay.Name)
        LoadOverlayData = False
        If Overlay.Name <> "" Then
            ' ResolveOverlayName has already tried the directory of the current file. If the
            ' file is still missing the result is False and HaveData is left untouched.
            If Dir(Overlay.Name) = "" Then Exit Function
            overlayModel = RaptorDataModel.CreateInstance(Overlay.Name)

            ' Points is the highest index, so each array holds DisplayPointCount entries.
            Points = overlayModel.GetSpectrumSetting("DisplayPointCount").value - 1
            unitSelect = 0
            RefOffset = ixremexModel.GetSpectrumSetting("DisplayReferenceLevelOffset").value
            ReDim Overlay.X(Points)
            ReDim Overlay.Y(Points)
            iFrequency = 0
            StartF = ixremexModel.GetSpectrumSetting("StartFrequency").value / 1000000
            EndF = ixremexModel.GetSpectrumSetting("StopFrequency").value / 1000000
            ' X is spaced linearly from StartF to EndF: start 0, stop 10,000,000 and 11 points
            ' give X = 0, 1, ..., 10 after dividing by 1,000,000.
            Do
                Value = overlayModel.GetTrace.GetValue(iFrequency).value
                ' Values are converted from unit 0 into the current iUnits and then shifted down
                ' by the reference offset.
                Overlay.Y(iIndex) = Convert2Units(Val(Value), unitSelect, iUnits, 50)
                Overlay.Y(iIndex) -= RefOffset
                Overlay.X(iIndex) = StartF + (iFrequency * (EndF - StartF) / (Points))
                iIndex = iIndex + 1
                iFrequency = iFrequency + 1
            Loop While iIndex <= Points
            LoadOverlayData = True
            ' HaveData is only ever set to True here; a failed load leaves its earlier value in
            ' place.
            Overlay.HaveData = LoadOverlayData
        End If
    End Function

    Private Sub ExtractZeroSpanSweepTime()
        ZeroSpanSweepTime = ixremexModel.GetSpectrumSetting("SweepTime").value / 1000000
    End Sub

    Private Function ResolveOverlayName(Name As String) As String
        ' The fallback is the text of CurrentFileName up to its last "\" followed by Name, e.g.
        ' "C:\data\run.x" with "ov.x" gives "C:\data\ov.x". With no "\" present, the left part is
        ' empty and Name is tried unchanged.
        If Name <> "" AndAlso Dir(Name) = "" Then
            Dim iLoc As Short = InStrRev(CurrentFileName, "\")
            Dim Temp As String = Strings.Left(CurrentFileName, iLoc) + Name
            If Dir(Temp) <> "" Then
                Return Temp
            End If
        End If
        ' If neither path exists, the original name is returned, and the caller's Dir check then
        ' rejects it.
        Return Name
    End Function
#End Region

End Class
