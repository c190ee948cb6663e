''' <summary>
''' Requires any adapter to expose four read-write Double settings: start and stop frequency, step
''' size and bandwidth.
''' </summary>
Public Interface IDataAdapter

    Property StartFrequency As Double
    Property StopFrequency As Double
    Property StepSize As Double
    Property Bandwidth As Double

End Interface
