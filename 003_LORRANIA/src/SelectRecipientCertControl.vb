' Shows the single recipient certificate stored as base64 in the RecipientCertificate app setting
' and reports whether the wizard may continue. On load, the certificate's subject, issuer, version
' and validity dates become one list row. The row's Tag keeps the certificate's raw bytes as
' base64. SelectedCertificate returns that string, and the view menu decodes it again.
Imports System.Security.Cryptography.X509Certificates
Imports System.Configuration

Public Class SelectRecipientCertControl
    Implements LORRANIA.IControl

    Public Event BackButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg)
    Public Event NextButtonStateChange(ByVal sender As Object, ByVal e As ButtonStatusArg)

    Private Sub SelectRecipientCertControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' LoadCertificate reads application configuration, so it runs only at run time and not
        ' while the designer hosts the control.
        If Not Me.DesignMode = True Then
            Call LoadCertificate()
        End If
    End Sub

    Private Sub LoadCertificate()
        lvwCertList.Items.Clear()

        Dim cert_data As String = ConfigurationManager.AppSettings.Get("RecipientCertificate")

        ' If the setting is absent or not valid base64, this conversion throws and no row is
        ' added.
        Dim cert As New X509Certificate2(Convert.FromBase64String(cert_data))
        Dim cert_base64 As String = Convert.ToBase64String(cert.GetRawCertData)

        Dim item As ListViewItem
        item = lvwCertList.Items.Add(cert.SubjectName.Name)
        item.SubItems.Add(cert.IssuerName.Name)
        item.SubItems.Add(cert.Version)
        item.SubItems.Add(cert.NotBefore)
        item.SubItems.Add(cert.NotAfter)

        ' SelectedCertificate and mnuViewCert_Click both read the certificate back from this Tag.
        item.Tag = cert_base64

        ' Selecting the only row right away makes NextEnabled true as soon as loading succeeds.
        lvwCertList.Items(0).Selected = True
    End Sub

    Private Sub lvwCertList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwCertList.Click
        Dim btnStatusArg As New ButtonStatusArg

        If lvwCertList.SelectedItems.Count > 0 Then
            btnStatusArg.Enabled = True
        Else
            btnStatusArg.Enabled = False
        End If

        ' The list view is passed on as sender, and Enabled mirrors whether any row is selected
        ' after the click.
        RaiseEvent NextButtonStateChange(sender, btnStatusArg)
    End Sub

    Private Sub mnuViewCert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewCert.Click
        If lvwCertList.SelectedItems.Count > 0 Then
            MsgBox(New X509Certificate2(Convert.FromBase64String(SelectedCertificate)).ToString(), MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub lvwCertList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwCertList.SelectedIndexChanged

    End Sub

    Public Property ControlVisible() As Boolean Implements IControl.ControlVisible
        Get
            Return Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Public ReadOnly Property BackEnabled() As Boolean Implements IControl.BackEnabled
        Get
            ' Going back is allowed at every point in this step.
            Return True
        End Get
    End Property

    Public ReadOnly Property NextEnabled() As Boolean Implements IControl.NextEnabled
        Get
            If lvwCertList.Items.Count > 0 Then
                Return lvwCertList.SelectedItems.Count > 0
            End If

            Return False
        End Get
    End Property

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        MsgBox("Update certificate completed", MsgBoxStyle.Information)
    End Sub

    Public ReadOnly Property SelectedCertificate() As String
        Get
            ' This throws when nothing is selected, so callers check SelectedItems.Count first, as
            ' mnuViewCert_Click does.
            Return lvwCertList.SelectedItems(0).Tag
        End Get
    End Property

End Class
