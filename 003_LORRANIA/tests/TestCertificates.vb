''' <summary>
''' The test certificates, as Base64 DER. The first use points Mono's CurrentUser stores at a new
''' temporary folder and puts the signer and the recipient there, each with its key.
''' </summary>
Public NotInheritable Class TestCertificates
    Public Shared ReadOnly Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "certificates")
    Public Shared ReadOnly Signer As String
    Public Shared ReadOnly Recipient As String

    Shared Sub New()
        Dim home As String = Path.Combine(Path.GetTempPath(), "security-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)

        Signer = Install("signer")
        Recipient = Install("recipient")
    End Sub

    Private Shared Function Install(name As String) As String
        CertMgr("-importKey -c -p test My " & name & ".pfx")
        CertMgr("-add -c My " & name & ".cer")
        Return Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Folder, name & ".cer")))
    End Function

    Private Shared Sub CertMgr(arguments As String)
        Dim start As New ProcessStartInfo("certmgr", arguments)
        start.WorkingDirectory = Folder
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using certmgrProcess As Process = Process.Start(start)
            certmgrProcess.StandardOutput.ReadToEnd()
            certmgrProcess.WaitForExit()
            If certmgrProcess.ExitCode <> 0 Then Throw New InvalidOperationException("certmgr " & arguments & " failed")
        End Using
    End Sub
End Class
