''' <summary>
''' Holds one input file's path together with an integer Index.
''' </summary>
Public Class FileInfo
    Public Index As Integer
    Public FilePath As String

End Class
