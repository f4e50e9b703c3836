''' <summary>
''' Drives the real main form as a user would: its controls are found by name, and the modal
''' dialogs that it opens (Mono's own message box, file and folder dialogs) are answered in turn.
''' </summary>
Public Module Wizard
    ''' <summary>The text of each message box answered, in order.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Answers that a failed test left waiting, dropped when the next test starts.</summary>
    Private pendingTimer As Timer

    Public Function Start() As LORRANIAMainForm
        ' The test store must be in place before the program first reads a store.
        If TestCertificates.Signer Is Nothing Then Throw New InvalidOperationException("No test store")
        Messages.Clear()
        pendingTimer?.Dispose()
        Dim form As New LORRANIAMainForm
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Function Find(Of T As Control)(parent As Control, ParamArray path() As String) As T
        Dim found As Control = parent
        For Each name As String In path
            found = found.Controls.Find(name, True)(0)
        Next
        Return DirectCast(found, T)
    End Function

    Public Sub Click(parent As Control, ParamArray path() As String)
        Find(Of Button)(parent, path).PerformClick()
    End Sub

    ''' <summary>Raises Click as a mouse click would, also on a control that PerformClick skips.</summary>
    Public Sub RaiseClick(control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Answers the next modal dialogs that open, one answer each, in order.</summary>
    Public Sub Answer(ParamArray answers() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim answered As Form = Nothing
        Dim timer As New Timer With {.Interval = 50}
        pendingTimer = timer
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                If dialog Is Nothing OrElse dialog Is answered Then Return
                answered = dialog
                pending.Dequeue()(dialog)
                If pending.Count = 0 Then timer.Dispose()
            End Sub
        timer.Start()
    End Sub

    Public Function Press(buttonText As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                   If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(dialog)))
                   dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = buttonText).PerformClick()
               End Sub
    End Function

    Public Function PickFiles(ParamArray paths() As String) As Action(Of Form)
        Return Sub(dialog)
                   dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = """" & String.Join(""" """, paths) & """"
                   dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
               End Sub
    End Function

    Public Function PickFolder(folder As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim tree As TreeView = dialog.Controls.OfType(Of TreeView)().First()
                   tree.SelectedNode = FindFolder(tree.Nodes, folder)
                   dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>Opens the folder tree down to the node whose real path is the folder.</summary>
    Private Function FindFolder(nodes As TreeNodeCollection, folder As String) As TreeNode
        For Each node As TreeNode In nodes
            Dim realPath As String = CStr(node.GetType().GetProperty("RealPath", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(node))
            If realPath = folder Then Return node
            If node.Level = 0 OrElse realPath.Contains("://") OrElse folder.StartsWith(realPath.TrimEnd("/"c) & "/") Then
                node.Expand()
                Dim found As TreeNode = FindFolder(node.Nodes, folder)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lorrania-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
