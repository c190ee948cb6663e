''' <summary>
''' Declarations the view's files import as ZalreRo.modDeclares.
''' </summary>
Public Module modDeclares
    ''' <summary>
    ''' Values of SMCAAView.iPreviewMode: 0 draws on the control, 1 renders the 220 x 180 preview
    ''' bitmap (GetPreview), 2 renders for the printer.
    ''' </summary>
    Public Enum drPrevType
        drPreview = 0
        drRealTime = 1
        drPrint = 2
    End Enum

    ''' <summary>
    ''' Types of SMCAAView's DisplayInfo and InputTraces fields, which no code reads.
    ''' </summary>
    Public Class DeviceInfo
    End Class

    Public Class TraceData
    End Class
End Module
