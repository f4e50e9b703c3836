Public Class UIUtility
    Private Shared ReadOnly SizeSuffixes As String() = _
       New String() {"bytes", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}

    Public Shared Function SizeSuffix(value As Long) As String
        If value < 0 Then
            Return "-" + SizeSuffix(-value)
        End If
        If value = 0 Then
            Return "0.0 bytes"
        End If
        ' The unit is the largest power of 1024 not above the value, so 1000 shows "1,000.0 bytes".
        Dim mag As Integer = CInt(Math.Floor(Math.Log(value, 1024)))
        Dim adjustedSize As Decimal = (CDec(value) / CDec(1L << (mag * 10)))
        Return String.Format("{0:n1} {1}", adjustedSize, SizeSuffixes(mag))
    End Function
End Class
