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
        Me.btnCheckForUpdates = New TTUI.TTButton()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.pbTPLogo = New System.Windows.Forms.PictureBox()
        Me.lblRegion = New System.Windows.Forms.Label()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.llAlvaTra = New System.Windows.Forms.LinkLabel()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.pnlLeft.SuspendLayout()
        CType(Me.pbTPLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRight.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCheckForUpdates
        '
        Me.btnCheckForUpdates.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.btnCheckForUpdates, "btnCheckForUpdates")
        Me.btnCheckForUpdates.AntiAlias = False
        Me.btnCheckForUpdates.AsHyperlink = False
        Me.btnCheckForUpdates.AutoAdjustImageColor = True
        Me.btnCheckForUpdates.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnCheckForUpdates.BorderColor = System.Drawing.Color.FromArgb(CType(CType(125, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnCheckForUpdates.ButtonAlpha = 255
        Me.btnCheckForUpdates.CornerRadius = 7
        Me.btnCheckForUpdates.DefaultImageColor = TTUI.Common.DefaultImageColor.[Default]
        Me.btnCheckForUpdates.DrawBGColor = False
        Me.btnCheckForUpdates.DropDownContextMenuStrip = Nothing
        Me.btnCheckForUpdates.Highlight = True
        Me.btnCheckForUpdates.HighlightColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.btnCheckForUpdates.Image = Nothing
        Me.btnCheckForUpdates.Name = "btnCheckForUpdates"
        Me.btnCheckForUpdates.Selected = False
        Me.btnCheckForUpdates.ShowFocus = True
        Me.btnCheckForUpdates.Toggleable = False
        Me.btnCheckForUpdates.UseDarkStyle = False
        Me.btnCheckForUpdates.UseTPStyle = True
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Name = "lblVersion"
        '
        'lblLanguage
        '
        resources.ApplyResources(Me.lblLanguage, "lblLanguage")
        Me.lblLanguage.BackColor = System.Drawing.Color.Transparent
        Me.lblLanguage.Name = "lblLanguage"
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.pbTPLogo)
        resources.ApplyResources(Me.pnlLeft, "pnlLeft")
        Me.pnlLeft.Name = "pnlLeft"
        '
        'pbTPLogo
        '
        resources.ApplyResources(Me.pbTPLogo, "pbTPLogo")
        Me.pbTPLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbTPLogo.Image = My.Resources.Resources.ps_pwrd
        Me.pbTPLogo.Name = "pbTPLogo"
        Me.pbTPLogo.TabStop = False
        '
        'lblRegion
        '
        resources.ApplyResources(Me.lblRegion, "lblRegion")
        Me.lblRegion.AutoEllipsis = True
        Me.lblRegion.BackColor = System.Drawing.Color.Transparent
        Me.lblRegion.Name = "lblRegion"
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.lblCopyright)
        Me.pnlRight.Controls.Add(Me.btnCheckForUpdates)
        Me.pnlRight.Controls.Add(Me.lblRegion)
        Me.pnlRight.Controls.Add(Me.lblLanguage)
        Me.pnlRight.Controls.Add(Me.lblVersion)
        resources.ApplyResources(Me.pnlRight, "pnlRight")
        Me.pnlRight.Name = "pnlRight"
        '
        'lblCopyright
        '
        resources.ApplyResources(Me.lblCopyright, "lblCopyright")
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Name = "lblCopyright"
        '
        'llAlvaTra
        '
        Me.llAlvaTra.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.llAlvaTra.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.llAlvaTra, "llAlvaTra")
        Me.llAlvaTra.LinkColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.llAlvaTra.Name = "llAlvaTra"
        Me.llAlvaTra.TabStop = True
        Me.llAlvaTra.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.llAlvaTra)
        resources.ApplyResources(Me.pnlBottom, "pnlBottom")
        Me.pnlBottom.Name = "pnlBottom"
        '
        'frmAbout
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.pnlLeft)
        Me.Controls.Add(Me.pnlBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.pnlLeft.ResumeLayout(False)
        CType(Me.pbTPLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRight.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCheckForUpdates As TTUI.TTButton
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pbTPLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents llAlvaTra As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRegion As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
End Class
