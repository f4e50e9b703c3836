<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LORRANIAMainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LORRANIAMainForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ucSelectRecipientCert = New LORRANIA.SelectRecipientCertControl()
        Me.ucSelectCert = New LORRANIA.SelectSignerCertControl()
        Me.ucSelectFile = New LORRANIA.SelectFileControl()
        Me.ucProcessFile = New LORRANIA.ProcessFileControl()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ucSelectRecipientCert)
        Me.Panel1.Controls.Add(Me.ucSelectCert)
        Me.Panel1.Controls.Add(Me.ucSelectFile)
        Me.Panel1.Controls.Add(Me.ucProcessFile)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 76)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(763, 315)
        Me.Panel1.TabIndex = 25
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnClose)
        Me.Panel2.Controls.Add(Me.btnBack)
        Me.Panel2.Controls.Add(Me.btnNext)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 391)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(763, 53)
        Me.Panel2.TabIndex = 26
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(674, 15)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(509, 15)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.TabIndex = 0
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(590, 15)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnNext.TabIndex = 1
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = Global.LORRANIA.My.Resources.Resources.logo_png_app_1
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(763, 76)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 24
        Me.PictureBox1.TabStop = False
        '
        'ucSelectRecipientCert
        '
        Me.ucSelectRecipientCert.ControlVisible = True
        Me.ucSelectRecipientCert.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSelectRecipientCert.Location = New System.Drawing.Point(0, 0)
        Me.ucSelectRecipientCert.Name = "ucSelectRecipientCert"
        Me.ucSelectRecipientCert.Size = New System.Drawing.Size(763, 315)
        Me.ucSelectRecipientCert.TabIndex = 2
        '
        'ucSelectCert
        '
        Me.ucSelectCert.ControlVisible = True
        Me.ucSelectCert.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSelectCert.Location = New System.Drawing.Point(0, 0)
        Me.ucSelectCert.Name = "ucSelectCert"
        Me.ucSelectCert.Size = New System.Drawing.Size(763, 315)
        Me.ucSelectCert.TabIndex = 1
        '
        'ucSelectFile
        '
        Me.ucSelectFile.ControlVisible = True
        Me.ucSelectFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSelectFile.Location = New System.Drawing.Point(0, 0)
        Me.ucSelectFile.Name = "ucSelectFile"
        Me.ucSelectFile.Size = New System.Drawing.Size(763, 315)
        Me.ucSelectFile.TabIndex = 0
        '
        'ucProcessFile
        '
        Me.ucProcessFile.ControlVisible = True
        Me.ucProcessFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucProcessFile.FilePathList = Nothing
        Me.ucProcessFile.Location = New System.Drawing.Point(0, 0)
        Me.ucProcessFile.Name = "ucProcessFile"
        Me.ucProcessFile.Size = New System.Drawing.Size(763, 315)
        Me.ucProcessFile.TabIndex = 3
        '
        'LORRANIAMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(763, 444)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LORRANIAMainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DMS DA Preparation Application"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ucSelectFile As LORRANIA.SelectFileControl
    Friend WithEvents ucSelectCert As LORRANIA.SelectSignerCertControl
    Friend WithEvents ucSelectRecipientCert As LORRANIA.SelectRecipientCertControl
    Friend WithEvents ucProcessFile As LORRANIA.ProcessFileControl

End Class
