''' <summary>
''' A wizard page that lets the user collect XML, spreadsheet or text files in a list view and tells
''' the host, through events, whether its Back and Next buttons should be enabled. The list view is
''' the only store: each row's Tag holds the full path that SelectedFileList reads back. Adding
''' files, removing them, and the control becoming visible all raise NextButtonStateChange, enabled
''' only while at least one file is listed.
''' </summary>
Public Class SelectFileControl
    Implements IControl

    Public Event BackButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg)
    Public Event NextButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg)
    Public Event FileChange(ByVal sender As Object, ByVal e As ButtonStatusArg)

    Private Sub SelectFileControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub btnAddFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFile.Click
        ofdOpenFile.FileName = "*.xml"
        ofdOpenFile.Filter = "XML File(*.xml)|*.xml|Excel(*.xls, *.xlsx, *.xlsm, *.csv)|*.xls;*.xlsx;*.xlsm;*.csv|Text File(*.txt)|*.txt"
        ofdOpenFile.Multiselect = True
        If ofdOpenFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Paths are not checked against the list, so choosing a file that is already listed
            ' adds a second row with the same path.
            For Each fileName As String In ofdOpenFile.FileNames
                Dim fileInfo As New System.IO.FileInfo(fileName)
                With lvwFileList.Items.Add(System.IO.Path.GetFileName(fileInfo.FullName))
                    .SubItems.Add(UIUtility.SizeSuffix(fileInfo.Length))
                    .SubItems.Add(fileInfo.FullName)
                    ' GetFileList reads the Tag, not the first column, because that column shows
                    ' only the bare file name.
                    .Tag = fileInfo.FullName
                End With
            Next
            Dim btnStatusArg As New ButtonStatusArg
            btnStatusArg.Enabled = CheckNextButtonEnable()
            RaiseEvent NextButtonStateChange(sender, btnStatusArg)
        End If
    End Sub

    Private Function GetFileList() As String()
        Dim result As New List(Of String)
        For Each lvwItem As ListViewItem In lvwFileList.Items
            result.Add(CStr(lvwItem.Tag))
        Next
        Return result.ToArray
    End Function

    Public ReadOnly Property SelectedFileList() As String()
        Get
            Return GetFileList()
        End Get
    End Property

    Private Sub mnuRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
        ' This guard makes the click do nothing when no row is selected, such as when the context
        ' menu is opened over an empty list.
        If lvwFileList.Items.Count > 0 AndAlso lvwFileList.SelectedItems.Count > 0 Then
            ' Only the first selected row is removed on each click, so with two rows selected one
            ' click leaves the second in place.
            lvwFileList.SelectedItems.Item(0).Remove()
            Dim btnStatusArg As New ButtonStatusArg
            btnStatusArg.Enabled = CheckNextButtonEnable()
            RaiseEvent NextButtonStateChange(sender, btnStatusArg)
        End If
    End Sub

    Private Function CheckNextButtonEnable() As Boolean
        Return (lvwFileList.Items.Count > 0)
    End Function

    Private Sub mnuRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveAll.Click
        lvwFileList.Items.Clear()
        Dim btnStatusArg As New ButtonStatusArg
        ' The list was just cleared, so this is the same false that CheckNextButtonEnable would
        ' return.
        btnStatusArg.Enabled = False
        RaiseEvent NextButtonStateChange(sender, btnStatusArg)
    End Sub

    Public ReadOnly Property BackEnabled() As Boolean Implements IControl.BackEnabled
        Get
            ' Back is never enabled from this page.
            Return False
        End Get
    End Property

    Public ReadOnly Property NextEnabled() As Boolean Implements IControl.NextEnabled
        Get
            Return CheckNextButtonEnable()
        End Get
    End Property

    Public Property ControlVisible() As Boolean Implements IControl.ControlVisible
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Private Sub SelectFileControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' Only becoming visible raises events; hiding the control leaves the host's buttons as
        ' they were.
        If Me.Visible Then
            Dim btnStatusArg As New ButtonStatusArg
            btnStatusArg.Enabled = False
            RaiseEvent BackButtonStateChange(sender, btnStatusArg)
            ' A new argument object is made so the one already passed with the Back event is not
            ' changed afterwards.
            btnStatusArg = New ButtonStatusArg
            btnStatusArg.Enabled = CheckNextButtonEnable()
            RaiseEvent NextButtonStateChange(sender, btnStatusArg)
        End If
    End Sub

End Class
