' Runs a four-step wizard: choose input files, pick a signer certificate, pick a recipient
' certificate, then prepare each file into a ".bot" output in a chosen folder. The step controls
' share the uc array and currentControlIndex. Next and Back show only the step at that index and
' copy its button states onto the form's buttons. While a step is in use, it raises events that
' enable or disable those buttons. When the file step enables Next, its paths are numbered and
' handed to the last step, whose rows FinishProcess later updates by the same numbers.
Imports System.Windows.Forms
Imports System.IO
Imports System.Diagnostics

Public Class LORRANIAMainForm

    ''' <summary>
    ''' The upper bound of 3 gives four slots, filled in order in Load. Index 3 is the last step,
    ''' where Next turns into Finish.
    ''' </summary>
    Dim uc(3) As IControl
    ''' <summary>
    ''' Index into uc of the step on screen. Next and Back move it by one without bounds checks, so
    ''' the steps' enabled states decide how far it can go.
    ''' </summary>
    Dim currentControlIndex As Integer = 0
    Private Sub LORRANIAMainForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        uc(0) = ucSelectFile
        uc(1) = ucSelectCert
        uc(2) = ucSelectRecipientCert
        uc(3) = ucProcessFile

        ' Only the first step starts visible.
        For i = 0 To uc.Length - 1
            If i = 0 Then
                uc(i).ControlVisible = True

            Else
                uc(i).ControlVisible = False
            End If

        Next

        ' CurrentDeployment throws when the app is not running as a ClickOnce deployment, and a
        ' runtime without ApplicationDeployment (Mono) fails on the type itself. It is read in a
        ' lambda, so both failures come inside this Try. The title then keeps its designer text.
        Try
            Me.Text = Text & " Version " & DirectCast(Function() System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.Major & "." & System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.Minor & "." & System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.Build & "." & System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.Revision, Func(Of String))()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ucSelectFile_BackButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucSelectFile.BackButtonStateChange
        btnBack.Enabled = e.Enabled
    End Sub

    Private Sub ucSelectFile_NextButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucSelectFile.NextButtonStateChange
        btnNext.Enabled = e.Enabled

        ' The list is rebuilt each time Next becomes enabled, so each FileInfo index matches its
        ' path's position in SelectedFileList. FinishProcess walks that list in the same order.
        ' For example, paths a and b get indices 0 and 1.
        If e.Enabled Then
            Dim fileInfoList As New List(Of FileInfo)
            Dim fileIndex As Integer = 0
            For Each filePath As String In ucSelectFile.SelectedFileList
                Dim fileInfo As New FileInfo
                fileInfo.Index = fileIndex
                fileInfo.FilePath = filePath
                fileIndex += 1
                fileInfoList.Add(fileInfo)
            Next
            ucProcessFile.FilePathList = fileInfoList.ToArray
        End If

    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click


        ' The caption doubles as the mode flag: "Next >" advances, and any other text runs the
        ' processing. Changing the caption string would break this test, and btnBack_Click
        ' restores it.
        If btnNext.Text = "Next >" Then
            currentControlIndex = currentControlIndex + 1
            For i = 0 To uc.Length - 1
                If i = currentControlIndex Then
                    uc(i).ControlVisible = True
                Else
                    uc(i).ControlVisible = False
                End If
            Next

            btnNext.Enabled = uc(currentControlIndex).NextEnabled
            btnBack.Enabled = uc(currentControlIndex).BackEnabled

            ' Example: from step 2, Next makes the index 3, which equals uc.Length - 1, so the
            ' caption becomes Finish.
            If currentControlIndex = uc.Length - 1 Then
                btnNext.Text = "Finish"
            End If
        Else
            FinishProcess()
        End If

    End Sub

    ''' <summary>
    ''' Disables both buttons and shows the wait cursor for the run. Cancel and failure restore them
    ''' before leaving.
    ''' </summary>
    Private Sub FinishProcess()
        Me.Cursor = Cursors.WaitCursor
        btnNext.Enabled = False
        btnBack.Enabled = False

        Dim filePathList() As String = ucSelectFile.SelectedFileList
        Dim signerCertificate As String = ucSelectCert.SelectedCertificate
        Dim recipientCertificate As String = ucSelectRecipientCert.SelectedCertificate
        Dim outputPath As String = ucProcessFile.OutputPath
        ' The index advances for skipped files too, so the row being updated stays matched. If
        ' file 0 is skipped with No, file 1 still updates row 1.
        Dim index As Integer = 0

        For Each filePath As String In filePathList
            ' Example: input C:\in\report.pdf with output folder D:\out gives
            ' D:\out\report.pdf.bot.
            Dim outFilePath As String = Path.Combine(outputPath, Path.GetFileName(filePath) & ".bot")
            If File.Exists(outFilePath) Then
                Dim dialogResult As System.Windows.Forms.DialogResult = MsgBox("File " & outFilePath & " already exists, do you want to override", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel)
                If dialogResult = Windows.Forms.DialogResult.No Then
                    index += 1
                    Continue For
                End If
                If dialogResult = Windows.Forms.DialogResult.Yes Then
                    ' Deleting here means the prepare call starts with no file at that path.
                    File.Delete(outFilePath)
                ElseIf dialogResult = Windows.Forms.DialogResult.Cancel Then
                    btnNext.Enabled = True
                    btnBack.Enabled = True
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
            Try
                ' The rdbV2 option selects the Pkcs7 PrepareData path. Otherwise the cryptographic
                ' engine prepares the file as XML. Both paths receive the same signer and
                ' recipient certificates.
                If ucProcessFile.rdbV2.Checked Then
                    SelviLin.Cryptography.Pkcs7.PrepareData(filePath, outFilePath, signerCertificate, recipientCertificate)
                Else
                    Dim cryptographicEngine As New SelviLin.Utilities.Cryptographic.CryptographicEngine
                    cryptographicEngine.PrepareBinaryFileAsXMLFile(filePath, outFilePath, True, True, True, signerCertificate, recipientCertificate)
                End If
            Catch ex As Exception
                ' A file that cannot be prepared stops the run as Cancel does, and says why.
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                btnNext.Enabled = True
                btnBack.Enabled = True
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try

            ucProcessFile.UpdateFileInfo(index, outFilePath)
            index += 1
            ' The loop runs on the UI thread, so DoEvents lets the form repaint the updated row
            ' between files. It also lets other clicks be handled during the run.
            Windows.Forms.Application.DoEvents()
        Next

        ' Reached only when no prompt was cancelled and no file failed. Files skipped with No do
        ' not stop the run.
        MsgBox("File preparation process finish", MsgBoxStyle.Information)

        ' Opens the output folder through the shell. A failure to launch it is ignored, and the
        ' cursor is still reset.
        Try
            Process.Start(ucProcessFile.OutputPath)
        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirrors Next but steps back one. It always resets the caption to "Next &gt;", so leaving the
    ''' last step turns Finish back into advancing.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
        currentControlIndex = currentControlIndex - 1
        For i = 0 To uc.Length - 1
            If i = currentControlIndex Then
                uc(i).ControlVisible = True
            Else
                uc(i).ControlVisible = False
            End If

        Next

        btnNext.Enabled = uc(currentControlIndex).NextEnabled
        btnBack.Enabled = uc(currentControlIndex).BackEnabled
        btnNext.Text = "Next >"


    End Sub

    ''' <summary>
    ''' Like the other step handlers, this copies the requested state straight onto the form's
    ''' button without checking which step is visible.
    ''' </summary>
    Private Sub ucSelectCert_BackButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucSelectCert.BackButtonStateChange
        btnBack.Enabled = e.Enabled
    End Sub

    Private Sub ucSelectCert_NextButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucSelectCert.NextButtonStateChange
        btnNext.Enabled = e.Enabled
    End Sub

    Private Sub ucSelectRecipientCert_BackButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucSelectRecipientCert.BackButtonStateChange
        btnBack.Enabled = e.Enabled
    End Sub

    Private Sub ucSelectRecipientCert_NextButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucSelectRecipientCert.NextButtonStateChange
        btnNext.Enabled = e.Enabled
    End Sub

    Private Sub ucProcessFile_BackButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucProcessFile.BackButtonStateChange
        btnBack.Enabled = e.Enabled
    End Sub

    Private Sub ucProcessFile_NextButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg) Handles ucProcessFile.NextButtonStateChange
        btnNext.Enabled = e.Enabled
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
