''' <summary>
''' Contract a hosting wizard reads to set its Back/Next buttons and show or hide each step.
''' </summary>
Public Interface IControl
    ReadOnly Property BackEnabled As Boolean
    ReadOnly Property NextEnabled As Boolean
    Property ControlVisible As Boolean
End Interface
