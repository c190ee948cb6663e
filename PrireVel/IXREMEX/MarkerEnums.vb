Namespace IXREMEX

    ''' <summary>
    ''' Off is 0, so a marker mode read as Boolean is True for every shown marker.
    ''' </summary>
    Public Enum MarkerMode
        Off = 0
        Position = 1
        Delta = 2
        Fixed = 3
    End Enum

    ''' <summary>
    ''' None is 0; other functions are stored as the numbers the instrument gives them.
    ''' </summary>
    Public Enum MarkerFunction
        None = 0
    End Enum

End Namespace
