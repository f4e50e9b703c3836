<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectSignerCertControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lvwCertList = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuViewCert = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkTokenOnly = New System.Windows.Forms.CheckBox()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Please select signer certificate"
        '
        'lvwCertList
        '
        Me.lvwCertList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwCertList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader2, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.lvwCertList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lvwCertList.FullRowSelect = True
        Me.lvwCertList.HideSelection = False
        Me.lvwCertList.Location = New System.Drawing.Point(11, 36)
        Me.lvwCertList.Name = "lvwCertList"
        Me.lvwCertList.Size = New System.Drawing.Size(662, 266)
        Me.lvwCertList.TabIndex = 4
        Me.lvwCertList.UseCompatibleStateImageBehavior = False
        Me.lvwCertList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Subject"
        Me.ColumnHeader3.Width = 193
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Issuer"
        Me.ColumnHeader2.Width = 183
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Version"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Not Before"
        Me.ColumnHeader5.Width = 109
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Not After"
        Me.ColumnHeader6.Width = 108
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewCert})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(223, 26)
        '
        'mnuViewCert
        '
        Me.mnuViewCert.Name = "mnuViewCert"
        Me.mnuViewCert.Size = New System.Drawing.Size(222, 22)
        Me.mnuViewCert.Text = "View Certificate Information"
        '
        'chkTokenOnly
        '
        Me.chkTokenOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkTokenOnly.AutoSize = True
        Me.chkTokenOnly.Location = New System.Drawing.Point(11, 314)
        Me.chkTokenOnly.Name = "chkTokenOnly"
        Me.chkTokenOnly.Size = New System.Drawing.Size(81, 17)
        Me.chkTokenOnly.TabIndex = 7
        Me.chkTokenOnly.Text = "Token Only"
        Me.chkTokenOnly.UseVisualStyleBackColor = True
        '
        'SelectSignerCertControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkTokenOnly)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lvwCertList)
        Me.Name = "SelectSignerCertControl"
        Me.Size = New System.Drawing.Size(688, 341)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lvwCertList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkTokenOnly As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuViewCert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader

End Class
