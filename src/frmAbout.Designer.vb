<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.lblArt5Title = New System.Windows.Forms.Label()
        Me.lblLicenceLink = New System.Windows.Forms.LinkLabel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.picArt5 = New System.Windows.Forms.PictureBox()
        Me.lblArt5 = New System.Windows.Forms.Label()
        Me.picZendaDor = New System.Windows.Forms.PictureBox()
        Me.lblZendaDor = New System.Windows.Forms.Label()
        Me.lblLinkZendaDor = New System.Windows.Forms.LinkLabel()
        CType(Me.picArt5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picZendaDor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblVersion.Location = New System.Drawing.Point(12, 297)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(241, 14)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.Text = "Version {0}.{1:00}.{2:00}"
        '
        'lblCopyright
        '
        Me.lblCopyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblCopyright.Location = New System.Drawing.Point(12, 283)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(365, 14)
        Me.lblCopyright.TabIndex = 6
        Me.lblCopyright.Text = "Copyright"
        '
        'lblArt5Title
        '
        Me.lblArt5Title.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblArt5Title.BackColor = System.Drawing.SystemColors.Window
        Me.lblArt5Title.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArt5Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(22, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblArt5Title.Location = New System.Drawing.Point(12, 9)
        Me.lblArt5Title.Name = "lblArt5Title"
        Me.lblArt5Title.Size = New System.Drawing.Size(536, 52)
        Me.lblArt5Title.TabIndex = 7
        Me.lblArt5Title.Text = "ZendaDor - Free Article 5 Browser"
        Me.lblArt5Title.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLicenceLink
        '
        Me.lblLicenceLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLicenceLink.BackColor = System.Drawing.SystemColors.Window
        Me.lblLicenceLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblLicenceLink.Location = New System.Drawing.Point(12, 311)
        Me.lblLicenceLink.Name = "lblLicenceLink"
        Me.lblLicenceLink.Size = New System.Drawing.Size(468, 32)
        Me.lblLicenceLink.TabIndex = 9
        Me.lblLicenceLink.TabStop = True
        Me.lblLicenceLink.Text = "This software is made available strictly in accordance with the Free Article 5 Br" & _
            "owser Licence, and use of the software signifies agreement with this Licence."
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(486, 308)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(62, 32)
        Me.btnClose.TabIndex = 11
        Me.btnClose.Text = "OK"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'picArt5
        '
        Me.picArt5.Image = My.Resources.Resources.a5_splash
        Me.picArt5.Location = New System.Drawing.Point(12, 56)
        Me.picArt5.Name = "picArt5"
        Me.picArt5.Size = New System.Drawing.Size(48, 48)
        Me.picArt5.TabIndex = 12
        Me.picArt5.TabStop = False
        '
        'lblArt5
        '
        Me.lblArt5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblArt5.Location = New System.Drawing.Point(66, 61)
        Me.lblArt5.Name = "lblArt5"
        Me.lblArt5.Size = New System.Drawing.Size(482, 74)
        Me.lblArt5.TabIndex = 13
        Me.lblArt5.Text = resources.GetString("lblArt5.Text")
        '
        'picZendaDor
        '
        Me.picZendaDor.Image = My.Resources.Resources.zendador
        Me.picZendaDor.Location = New System.Drawing.Point(12, 152)
        Me.picZendaDor.Name = "picZendaDor"
        Me.picZendaDor.Size = New System.Drawing.Size(48, 48)
        Me.picZendaDor.TabIndex = 14
        Me.picZendaDor.TabStop = False
        '
        'lblZendaDor
        '
        Me.lblZendaDor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblZendaDor.Location = New System.Drawing.Point(66, 152)
        Me.lblZendaDor.Name = "lblZendaDor"
        Me.lblZendaDor.Size = New System.Drawing.Size(482, 63)
        Me.lblZendaDor.TabIndex = 15
        Me.lblZendaDor.Text = resources.GetString("lblZendaDor.Text")
        '
        'lblLinkZendaDor
        '
        Me.lblLinkZendaDor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLinkZendaDor.BackColor = System.Drawing.SystemColors.Window
        Me.lblLinkZendaDor.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblLinkZendaDor.Location = New System.Drawing.Point(12, 225)
        Me.lblLinkZendaDor.Name = "lblLinkZendaDor"
        Me.lblLinkZendaDor.Size = New System.Drawing.Size(536, 37)
        Me.lblLinkZendaDor.TabIndex = 16
        Me.lblLinkZendaDor.TabStop = True
        Me.lblLinkZendaDor.Text = "Full information about ZendaDor, as well as a free, fully-featured, 30-day trial" & _
            " version of the software, may be found at www.zendador.example."
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(560, 349)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblLinkZendaDor)
        Me.Controls.Add(Me.lblZendaDor)
        Me.Controls.Add(Me.picZendaDor)
        Me.Controls.Add(Me.lblArt5)
        Me.Controls.Add(Me.picArt5)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblLicenceLink)
        Me.Controls.Add(Me.lblArt5Title)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblCopyright)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About"
        CType(Me.picArt5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picZendaDor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblArt5Title As System.Windows.Forms.Label
    Friend WithEvents lblLicenceLink As System.Windows.Forms.LinkLabel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents picArt5 As System.Windows.Forms.PictureBox
    Friend WithEvents lblArt5 As System.Windows.Forms.Label
    Friend WithEvents picZendaDor As System.Windows.Forms.PictureBox
    Friend WithEvents lblZendaDor As System.Windows.Forms.Label
    Friend WithEvents lblLinkZendaDor As System.Windows.Forms.LinkLabel

End Class
