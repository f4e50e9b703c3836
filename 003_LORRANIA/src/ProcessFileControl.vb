''' <summary>
''' A wizard-step user control that lists the input files and lets the user pick an output folder.
''' Setting FilePathList rebuilds the list view with one row per file. Each row's output-path and
''' size columns start blank, and UpdateFileInfo fills them by row position once an output file
''' exists. The output folder lives only in the label text, which starts as the user's Documents
''' folder and is read back through OutputPath. Becoming visible raises both button-state events
''' with Enabled set to True.
''' </summary>
Public Class ProcessFileControl
    Implements IControl

    Public Event BackButtonStateChange(sender As Object, e As ButtonStatusArg)
    Public Event NextButtonStateChange(sender As Object, e As ButtonStatusArg)


    Private _fileInfo() As FileInfo


    Private Sub ProcessFileControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblOutput.Text = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

    End Sub

    Public ReadOnly Property BackEnabled As Boolean Implements IControl.BackEnabled
        Get
            Return True
        End Get

    End Property

    Public ReadOnly Property NextEnabled As Boolean Implements IControl.NextEnabled
        Get
            Return True
        End Get
    End Property

    Public Property ControlVisible As Boolean Implements IControl.ControlVisible
        Get
            Return Visible
        End Get
        Set(value As Boolean)
            Visible = value
        End Set
    End Property

    ''' <summary>
    ''' File list
    ''' </summary>
    Public Property FilePathList() As FileInfo()
        Get
            Return _fileInfo
        End Get
        Set
            ' Assigning Nothing leaves the list empty; otherwise row n matches array element n.
            _fileInfo = Value
            lvwFileList.Items.Clear()
            If _fileInfo IsNot Nothing Then
                For Each fInfo As FileInfo In _fileInfo
                    Dim item = lvwFileList.Items.Add(System.IO.Path.GetFileName(fInfo.FilePath))
                    ' These two blank subitems create columns 1 and 2, which UpdateFileInfo writes
                    ' into.
                    item.SubItems.Add("")
                    item.SubItems.Add("")
                    ' The row text shows only the file name, so Tag keeps the full path.
                    item.Tag = fInfo.FilePath
                Next
            End If

        End Set
    End Property

    Public Sub UpdateFileInfo(index As Integer, outputPath As String)
        ' The index is a row position, matching the array order given to FilePathList; an
        ' out-of-range index throws.
        Dim item = lvwFileList.Items(index)
        item.SubItems(1).Text = outputPath

        ' Open the output file
        Dim fOutput As System.IO.FileInfo
        ' Fully qualified so LORRANIA.FileInfo is not picked; Length throws if the file does not exist
        ' yet, so call this only after the file is written.
        fOutput = New System.IO.FileInfo(outputPath)


        ' Update output file size
        item.SubItems(2).Text = UIUtility.SizeSuffix(fOutput.Length)
    End Sub

    Private Sub btnChangeOutputPath_Click(sender As Object, e As EventArgs) Handles btnChangeOutputPath.Click
        Dim dialog = New FolderBrowserDialog
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A cancelled dialog keeps the previous folder.
            lblOutput.Text = dialog.SelectedPath
        End If
    End Sub

    Private Sub ProcessFileControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            Dim status = New ButtonStatusArg
            status.Enabled = True

            ' Both events receive the same status object, with the sender passed on from
            ' VisibleChanged.
            RaiseEvent NextButtonStateChange(sender, status)
            RaiseEvent BackButtonStateChange(sender, status)
        End If
    End Sub

    ''' <summary>
    ''' Getting output path
    ''' </summary>
    Public ReadOnly Property OutputPath As String
        Get
            Return lblOutput.Text
        End Get
    End Property

End Class
