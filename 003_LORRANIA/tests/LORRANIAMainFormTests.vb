''' <summary>
''' Drives the main form's four-page wizard end to end through the Wizard helpers: each test starts
''' a fresh form, queues answers for the modal dialogs that a click will open, presses buttons found
''' by control name, and then checks the visible page, the button states, the message texts and the
''' files written. Answer must always come before the click that opens a dialog, because that click
''' blocks until the dialog closes and only the queued timer closes it. The helpers build on each
''' other: StartWithFiles lists files, ChooseSigner reaches the signer page and picks the test
''' signer, and GoToProcessPage goes on to the process page with a chosen output folder. Most tests
''' close the form in Finally, so a failed assertion leaves no form open.
''' </summary>
Public Class LORRANIAMainFormTests

    ''' <summary>
    ''' Path.Combine gives the full path that the file list shows in its path column, so tests can
    ''' compare rows against this return value.
    ''' </summary>
    Private Shared Function NewFile(folder As String, name As String, content As String) As String
        Dim filePath As String = Path.Combine(folder, name)
        File.WriteAllText(filePath, content)
        Return filePath
    End Function

    ''' <summary>Starts the wizard and lists these files through Browse.</summary>
    Private Shared Function StartWithFiles(ParamArray paths() As String) As LORRANIAMainForm
        ' The Browse click opens a modal file dialog and waits, so the file answer is queued first
        ' and the dialog's timer fills in the names while Click is still blocked.
        Dim form As LORRANIAMainForm = Start()
        Answer(PickFiles(paths))
        Click(form, "btnAddFile")
        Return form
    End Function

    ''' <summary>From the file page to the signer page, where it clicks the test signer.</summary>
    Private Shared Sub ChooseSigner(form As Form)
        Click(form, "btnNext")
        Dim certificates As ListView = Find(Of ListView)(form, "ucSelectCert", "lvwCertList")
        ' Each row's Tag is compared with the signer's Base64 DER text; Single fails the test if
        ' the signer is missing or listed twice.
        certificates.Items.Cast(Of ListViewItem)().Single(Function(item) CStr(item.Tag) = TestCertificates.Signer).Selected = True
        ' Setting Selected does not raise Click, so OnClick is invoked directly to run the page's
        ' click handler, which is what turns Next on.
        RaiseClick(certificates)
    End Sub

    ''' <summary>From the file page to the process page, whose output folder it changes.</summary>
    Private Shared Function GoToProcessPage(form As Form, output As String) As ListView
        ChooseSigner(form)
        ' The first Next reaches the recipient page, where the configured certificate is already
        ' selected and Next is on; the second Next reaches the process page.
        Click(form, "btnNext")
        Click(form, "btnNext")
        Answer(PickFolder(output))
        Click(form, "ucProcessFile", "btnChangeOutputPath")
        Return Find(Of ListView)(form, "ucProcessFile", "lvwFileList")
    End Function

    Private Shared Function Cells(item As ListViewItem) As String()
        ' The first cell is the item's own text, so the array holds every column in display order.
        Return item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(cell) cell.Text).ToArray()
    End Function

    <Fact>
    Public Sub StartShowsTheFilePageWithBackAndNextOffAndCloseCloses()
        Dim form As LORRANIAMainForm = Start()

        Assert.Equal("DMS DA Preparation Application", form.Text)
        Assert.NotNull(Find(Of PictureBox)(form, "PictureBox1").Image)
        Assert.True(Find(Of Control)(form, "ucSelectFile").Visible)
        ' OrElse fails the assertion if any of the three later pages is visible.
        Assert.False(Find(Of Control)(form, "ucSelectCert").Visible OrElse Find(Of Control)(form, "ucSelectRecipientCert").Visible OrElse Find(Of Control)(form, "ucProcessFile").Visible)
        Assert.False(Find(Of Button)(form, "btnBack").Enabled)
        Assert.False(Find(Of Button)(form, "btnNext").Enabled)

        Click(form, "btnClose")

        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub BrowseListsEachFileAndRemoveDropsRows()
        Dim folder As String = NewFolder()
        Dim first As String = NewFile(folder, "a.txt", "first")
        Dim form As LORRANIAMainForm = StartWithFiles(first, NewFile(folder, "b.xml", "<b/>"))
        Try
            Dim files As ListView = Find(Of ListView)(form, "ucSelectFile", "lvwFileList")
            Dim nextButton As Button = Find(Of Button)(form, "btnNext")

            Assert.Equal(2, files.Items.Count)
            ' "first" is 5 bytes, so the size column reads "5.0 bytes", and the third column holds
            ' the full path returned by NewFile.
            Assert.Equal({"a.txt", "5.0 bytes", first}, Cells(files.Items(0)))
            Assert.True(nextButton.Enabled)

            files.Items(0).Selected = True
            ' Remove drops only the selected row, and Next stays on as long as at least one row
            ' remains.
            files.ContextMenuStrip.Items("mnuRemove").PerformClick()
            Assert.Equal({"b.xml"}, files.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))
            Assert.True(nextButton.Enabled)

            files.ContextMenuStrip.Items("mnuRemoveAll").PerformClick()
            Assert.Equal(0, files.Items.Count)
            Assert.False(nextButton.Enabled)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SignerPageListsTheStoreCertificatesThatHaveAKey()
        Dim form As LORRANIAMainForm = StartWithFiles(NewFile(NewFolder(), "a.txt", "a"))
        Try
            Click(form, "btnNext")
            Dim certificates As ListView = Find(Of ListView)(form, "ucSelectCert", "lvwCertList")
            Dim tokenOnly As CheckBox = Find(Of CheckBox)(form, "ucSelectCert", "chkTokenOnly")
            Dim signer As New Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(TestCertificates.Signer))

            ' The temporary store holds only the two test certificates. The tags are sorted on
            ' both sides, so the list order does not matter.
            Assert.Equal({TestCertificates.Recipient, TestCertificates.Signer}.OrderBy(Function(c) c), certificates.Items.Cast(Of ListViewItem)().Select(Function(item) CStr(item.Tag)).OrderBy(Function(c) c))
            ' NotBefore and NotAfter are converted with CStr in the current culture, so they must
            ' match however the page formats them.
            Assert.Equal({signer.SubjectName.Name, signer.IssuerName.Name, "3", CStr(signer.NotBefore), CStr(signer.NotAfter)}, Cells(certificates.Items.Cast(Of ListViewItem)().Single(Function(item) CStr(item.Tag) = TestCertificates.Signer)))
            Assert.False(Find(Of Button)(form, "btnNext").Enabled)

            ' With the box checked, none of the store's certificates is listed; unchecking it
            ' refills the list for the selection below.
            tokenOnly.Checked = True
            Assert.Equal(0, certificates.Items.Count)
            tokenOnly.Checked = False

            ' Either certificate may sort first. Selecting any one and raising Click is enough to
            ' enable Next.
            certificates.Items(0).Selected = True
            RaiseClick(certificates)
            Assert.True(Find(Of Button)(form, "btnNext").Enabled)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ViewCertificateInformationShowsTheSelectedCertificateOnly()
        Dim form As LORRANIAMainForm = StartWithFiles(NewFile(NewFolder(), "a.txt", "a"))
        Try
            ChooseSigner(form)
            Dim certificates As ListView = Find(Of ListView)(form, "ucSelectCert", "lvwCertList")
            Dim viewCertificate As ToolStripItem = certificates.ContextMenuStrip.Items("mnuViewCert")
            Dim signer As New Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(TestCertificates.Signer))

            ' Only one answer is queued. If the second menu click below opened another box,
            ' nothing would answer it, and Messages would not stay at one entry.
            Answer(Press("OK"))
            viewCertificate.PerformClick()
            Assert.Contains(signer.Subject, Messages.Single())
            Assert.Contains(signer.Thumbprint, Messages.Single())

            certificates.SelectedItems.Clear()
            viewCertificate.PerformClick()
            Assert.Single(Messages)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RecipientPageShowsTheConfiguredCertificateSelected()
        Dim form As LORRANIAMainForm = StartWithFiles(NewFile(NewFolder(), "a.txt", "a"))
        Try
            ChooseSigner(form)
            Click(form, "btnNext")
            Dim certificates As ListView = Find(Of ListView)(form, "ucSelectRecipientCert", "lvwCertList")

            ' The recipient page both selects the configured certificate and shows it as its only
            ' row.
            Assert.Equal({TestCertificates.Recipient}, certificates.SelectedItems.Cast(Of ListViewItem)().Select(Function(item) CStr(item.Tag)))
            Assert.Equal(1, certificates.Items.Count)
            Assert.True(Find(Of Button)(form, "btnNext").Enabled)

            Answer(Press("OK"))
            ' RaiseClick is used so that Click is raised here too, even where PerformClick would
            ' skip the control.
            RaiseClick(Find(Of Button)(form, "ucSelectRecipientCert", "btnUpdate"))
            Assert.Equal({"Update certificate completed"}, Messages)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FinishPreparesABotFileForEachFileThatOpensWithReverseData()
        Dim input As String = NewFolder()
        Dim output As String = NewFolder()
        Dim files() As String = {NewFile(input, "a.txt", "first file"), NewFile(input, "b.xml", "<second/>")}
        Dim form As LORRANIAMainForm = StartWithFiles(files)
        Try
            Dim rows As ListView = GoToProcessPage(form, output)
            Assert.Equal({"a.txt", "b.xml"}, rows.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))
            Assert.Equal(output, Find(Of Label)(form, "ucProcessFile", "lblOutput").Text)

            ' One OK is queued for the box that reports the end of the run.
            Answer(Press("OK"))
            Click(form, "btnNext")

            Assert.Equal({"File preparation process finish"}, Messages)
            For index As Integer = 0 To 1
                ' Each output name is the input's file name plus ".bot" inside the chosen folder,
                ' for example a.txt becomes output/a.txt.bot.
                Dim bot As String = Path.Combine(output, Path.GetFileName(files(index)) & ".bot")
                Dim content As New MemoryStream
                Dim signers() As String = Nothing
                Dim recipients() As String = Nothing
                ' ReverseData recovers the content into the stream and fills signers, which the
                ' test expects to hold exactly the signer's Base64 DER.
                SelviLin.Cryptography.Pkcs7.ReverseData(File.OpenRead(bot), content, signers, recipients)

                ' After the name column, a prepared row holds the .bot path and SizeSuffix of that
                ' file's length on disk.
                Assert.Equal({bot, UIUtility.SizeSuffix(New System.IO.FileInfo(bot).Length)}, Cells(rows.Items(index)).Skip(1))
                Assert.Equal(File.ReadAllBytes(files(index)), content.ToArray())
                Assert.Equal({TestCertificates.Signer}, signers)
            Next
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OverwriteQuestionStopsSkipsOrOverwrites()
        Dim input As String = NewFolder()
        Dim output As String = NewFolder()
        ' a.txt.bot exists before the run and b.txt.bot does not, so only the first file triggers
        ' the overwrite question on this pass.
        Dim firstBot As String = NewFile(output, "a.txt.bot", "old")
        Dim secondBot As String = Path.Combine(output, "b.txt.bot")
        Dim form As LORRANIAMainForm = StartWithFiles(NewFile(input, "a.txt", "a"), NewFile(input, "b.txt", "b"))
        Try
            Dim rows As ListView = GoToProcessPage(form, output)

            ' Cancel stops before any file is written and gives the buttons back.
            Answer(Press("Cancel"))
            Click(form, "btnNext")
            ' The missing b.txt.bot shows that the run stopped at the first question instead of
            ' moving on to the second file.
            Assert.False(File.Exists(secondBot))
            Assert.True(Find(Of Button)(form, "btnNext").Enabled AndAlso Find(Of Button)(form, "btnBack").Enabled)

            ' No skips that file and leaves its row empty; Yes overwrites and fills its own row.
            File.WriteAllText(secondBot, "old")
            ' The answers are used in order: No for a.txt.bot, Yes for b.txt.bot, then OK for the
            ' closing message.
            Answer(Press("No"), Press("Yes"), Press("OK"))
            Click(form, "btnNext")

            Assert.Equal("old", File.ReadAllText(firstBot))
            ' A skipped file keeps its name, but its path and size cells stay empty.
            Assert.Equal({"a.txt", "", ""}, Cells(rows.Items(0)))
            Assert.Equal(secondBot, rows.Items(1).SubItems(1).Text)
            Assert.NotEqual("old", File.ReadAllText(secondBot))
            Assert.Equal("File preparation process finish", Messages.Last())
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FinishThatCannotPrepareAFileSaysWhyAndGivesTheButtonsBack()
        Dim input As String = NewFile(NewFolder(), "a.txt", "a")
        Dim form As LORRANIAMainForm = StartWithFiles(input)
        Try
            GoToProcessPage(form, NewFolder())
            ' The input is deleted after it was listed, so the run fails when it tries to read
            ' that file.
            File.Delete(input)
            Answer(Press("OK"))
            Click(form, "btnNext")

            ' The error box names the path that could not be prepared.
            Assert.Contains(input, Messages.Single())
            Assert.True(Find(Of Button)(form, "btnNext").Enabled AndAlso Find(Of Button)(form, "btnBack").Enabled)
            ' Besides giving the buttons back, a failed run must also restore the default cursor.
            Assert.Equal(Cursors.Default, form.Cursor)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BackAndNextMoveThroughThePagesWithTheStateEachPageReports()
        Dim form As LORRANIAMainForm = StartWithFiles(NewFile(NewFolder(), "a.txt", "a"))
        Try
            Dim pages() As String = {"ucSelectFile", "ucSelectCert", "ucSelectRecipientCert", "ucProcessFile"}
            ' Each state string joins the one visible page, Back.Enabled, Next.Enabled and Next's
            ' text; Single throws if the number of visible pages is anything other than one.
            Dim state = Function() String.Join(" ", pages.Single(Function(page) Find(Of Control)(form, page).Visible), Find(Of Button)(form, "btnBack").Enabled, Find(Of Button)(form, "btnNext").Enabled, Find(Of Button)(form, "btnNext").Text)

            Assert.Equal("ucSelectFile False True Next >", state())
            Click(form, "btnNext")
            ' Entering the signer page with nothing selected turns Next off, even though files are
            ' listed.
            Assert.Equal("ucSelectCert True False Next >", state())
            Click(form, "btnBack")
            Assert.Equal("ucSelectFile False True Next >", state())
            ChooseSigner(form)
            Assert.Equal("ucSelectCert True True Next >", state())
            Click(form, "btnNext")
            Assert.Equal("ucSelectRecipientCert True True Next >", state())
            Click(form, "btnNext")
            ' On the last page Next reads "Finish", and Back returns to the recipient page with
            ' its selection intact.
            Assert.Equal("ucProcessFile True True Finish", state())
            Click(form, "btnBack")
            Assert.Equal("ucSelectRecipientCert True True Next >", state())
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SizeSuffixNamesTheUnitOfEachPowerOf1024()
        ' The invariant culture fixes "," as the group separator and "." as the decimal point in
        ' the expected strings.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture

        Assert.Equal("0.0 bytes", UIUtility.SizeSuffix(0))
        Assert.Equal("11.0 bytes", UIUtility.SizeSuffix(11))
        Assert.Equal("45.0 bytes", UIUtility.SizeSuffix(45))
        ' 1000 is below 1024, so it stays in bytes and shows a group separator.
        Assert.Equal("1,000.0 bytes", UIUtility.SizeSuffix(1000))
        ' 54889 / 1024 ≈ 53.60, shown with one decimal as "53.6 KB"; 1536 / 1024 = 1.5.
        Assert.Equal("53.6 KB", UIUtility.SizeSuffix(54889))
        Assert.Equal("1.5 KB", UIUtility.SizeSuffix(1536))
        Assert.Equal("3.0 MB", UIUtility.SizeSuffix(3L * 1024 * 1024))
        ' A negative size keeps its sign and still gets the KB unit: -2048 gives "-2.0 KB".
        Assert.Equal("-2.0 KB", UIUtility.SizeSuffix(-2048))
    End Sub

End Class
