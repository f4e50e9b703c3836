Public Class UIUtility
    Private Shared ReadOnly SizeSuffixes As String() = _
       New String() {"bytes", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}

    Public Shared Function SizeSuffix(value As Long) As String
        If value < 0 Then
            Return System.Convert.ToString("-") + SizeSuffix(-value)
        End If
        If value = 0 Then
            Return "0.0 bytes"
        End If
        ' CInt rounds to the nearest whole number, so 1000 gives mag 1 and shows "1.0 KB".
        Dim mag As Integer = CInt(Math.Log(value, 1024))
        Dim adjustedSize As Decimal = (CDec(value) / CDec(1L << (mag * 10)))
        Return String.Format("{0:n1} {1}", adjustedSize, SizeSuffixes(mag))
    End Function
End Class
