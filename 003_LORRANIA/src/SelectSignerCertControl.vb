' Lists certificates from the cryptographic engine in a list view so one can be picked as the
' signer. The list is loaded when the control loads and reloaded whenever the token-only checkbox
' changes. Each row keeps its certificate as Base64 in Tag, which SelectedCertificate returns and
' the view menu decodes. Clicks on the list raise NextButtonStateChange so the host can enable
' Next once a row is selected.
Imports SelviLin.Utilities.Cryptographic
Imports SelviLin.Cryptography
Imports System.Security.Cryptography.X509Certificates
Public Class SelectSignerCertControl
    Implements IControl
#Region "Event Delegate Handler"
    Public Event BackButtonStateChange(sender As Object, e As ButtonStatusArg)
    Public Event NextButtonStateChange(sender As Object, e As ButtonStatusArg)
#End Region
#Region "MainForm Event"
    Private Sub SelectSignerCertControl_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Skipped in the designer so the engine is not called while the form is being edited.
        If Not DesignMode Then
            Call LoadCertificate()
        End If
    End Sub

#End Region
#Region "Private Method"
    Private Sub LoadCertificate()
        ' Clear all items
        lvwCertList.Items.Clear()

        ' The result is parsed as Base64 certificates separated by ';', and the second argument
        ' follows the token-only checkbox.
        Dim sCertResult As String = New CryptographicEngine().ListMyCertificates(True, chkTokenOnly.Checked)


        If Not String.IsNullOrEmpty(sCertResult) Then
            Dim rgslCertInfos As String()
            rgslCertInfos = sCertResult.Split(";"c)

            For Each sCertInfo As String In rgslCertInfos
                ' Each segment must be valid Base64 certificate data, or this line throws and the
                ' remaining entries are not added.
                Dim pubCert As New X509Certificate2(Convert.FromBase64String(sCertInfo))

                ' Re-encoding the raw certificate bytes makes each Tag hold the same encoding,
                ' whatever form the engine returned.
                Dim sCertBase64 As String = Convert.ToBase64String(pubCert.GetRawCertData())
                Dim item As ListViewItem
                ' Columns are subject, issuer, version, then the validity start and end dates.
                item = lvwCertList.Items.Add(pubCert.SubjectName.Name)
                item.SubItems.Add(pubCert.IssuerName.Name)
                item.SubItems.Add(CStr(pubCert.Version))
                item.SubItems.Add(CStr(pubCert.NotBefore))
                item.SubItems.Add(CStr(pubCert.NotAfter))

                item.Tag = sCertBase64
            Next
        End If

    End Sub
#End Region

#Region "UI Event"
    ''' <summary>
    ''' Handler for when a certificate is selected from the list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lvwCertList_Click(sender As Object, e As EventArgs) Handles lvwCertList.Click
        Dim btnArg As New ButtonStatusArg
        ' Enabled follows whether a row is selected once the click has been handled.
        If lvwCertList.SelectedItems.Count > 0 Then
            btnArg.Enabled = True
        Else
            btnArg.Enabled = False
        End If

        RaiseEvent NextButtonStateChange(sender, btnArg)
    End Sub
#End Region
#Region "Property"
    Public Property ControlVisible As Boolean Implements IControl.ControlVisible
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property
    Public ReadOnly Property BackEnabled As Boolean Implements IControl.BackEnabled
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property NextEnabled As Boolean Implements IControl.NextEnabled
        Get
            ' With an empty list Next stays disabled, and otherwise it needs a selected row.
            If lvwCertList.Items.Count > 0 Then
                Return lvwCertList.SelectedItems.Count > 0
            Else
                Return False
            End If
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Reloading clears the list, so any earlier selection is lost.
    ''' </summary>
    Private Sub chkTokenOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkTokenOnly.CheckedChanged
        Call LoadCertificate()
    End Sub
    Private Sub mnuViewCert_Click(sender As Object, e As EventArgs) Handles mnuViewCert.Click
        If lvwCertList.SelectedItems.Count > 0 Then
            MsgBox(New X509Certificate2(Convert.FromBase64String(SelectedCertificate)).ToString(), MsgBoxStyle.Information)
        End If
    End Sub
#Region "Property"
    Public ReadOnly Property SelectedCertificate As String
        Get
            ' Reads the first selected row, so a row must be selected before this is called, as
            ' the view menu handler checks.
            Return CStr(lvwCertList.SelectedItems(0).Tag)
        End Get
    End Property
#End Region
End Class
