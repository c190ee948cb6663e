' Holds adjustable top and bottom bounds for two sets of graph axes as public instance fields, so
' each GraphScales object carries its own editable copy.
Namespace SuperH
Public Class GraphScales

    ' Info Graph Scaling...
    Public IG_PHASE_TOP As Double = 180000.0
    Public IG_PHASE_BOTTOM As Double = -180000.0
    Public IG_MAG_TOP As Double = 100.0
    Public IG_MAG_BOTTOM As Double = -120.0

    ' Graph Discrete Scaling...
    Public GD_S11_MAG_TOP As Double = 10000000.0
    Public GD_S11_MAG_BOTTOM As Double = -10000000.0
    Public GD_S21_MAG_TOP As Double = 10000000.0
    Public GD_S21_MAG_BOTTOM As Double = -10000000.0
End Class
End Namespace
