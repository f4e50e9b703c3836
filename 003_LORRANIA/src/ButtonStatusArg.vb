''' <summary>
''' Carries the state that a wizard step asks for its Back or Next button.
''' </summary>
Public Class ButtonStatusArg
    Inherits EventArgs

    Public Property Enabled As Boolean

End Class
