<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.pbPowererBy = New System.Windows.Forms.PictureBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.pnlAutoSignIn = New System.Windows.Forms.Panel()
        Me.lnkSignOut = New System.Windows.Forms.LinkLabel()
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.lblHello = New System.Windows.Forms.Label()
        Me.pnlOfflineLogin = New System.Windows.Forms.Panel()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.pnlStatus = New System.Windows.Forms.Panel()
        Me.prgConnecting = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pnlRegions = New System.Windows.Forms.Panel()
        Me.cboRegion = New System.Windows.Forms.ComboBox()
        Me.lblRegionInstructions = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlLanding = New System.Windows.Forms.Panel()
        Me.btnGuestMode = New TTUI.NoFocusButton()
        Me.btnSignIn = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnReturn = New TurningControls.StandardButton()
        Me.pnlBrowser = New System.Windows.Forms.Panel()
        Me.pnlBrowserBottom = New System.Windows.Forms.Panel()
        Me.lblLine = New System.Windows.Forms.Label()
        Me.btnOffline = New TurningControls.StandardButton()
        Me.tmrLoginTimeout = New System.Windows.Forms.Timer(Me.components)
        Me.usbTimer = New System.Windows.Forms.Timer(Me.components)
        Me.pnlMain.SuspendLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbPowererBy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAutoSignIn.SuspendLayout()
        Me.pnlOfflineLogin.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.pnlRegions.SuspendLayout()
        Me.pnlLanding.SuspendLayout()
        Me.pnlBrowser.SuspendLayout()
        Me.pnlBrowserBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.White
        Me.pnlMain.Controls.Add(Me.pbLogo)
        Me.pnlMain.Controls.Add(Me.pbPowererBy)
        Me.pnlMain.Controls.Add(Me.lblVersion)
        Me.pnlMain.Controls.Add(Me.btnLogin)
        Me.pnlMain.Controls.Add(Me.pnlAutoSignIn)
        Me.pnlMain.Controls.Add(Me.pnlOfflineLogin)
        Me.pnlMain.Controls.Add(Me.pnlStatus)
        Me.pnlMain.Controls.Add(Me.pnlRegions)
        Me.pnlMain.Controls.Add(Me.pnlLanding)
        resources.ApplyResources(Me.pnlMain, "pnlMain")
        Me.pnlMain.Name = "pnlMain"
        '
        'pbLogo
        '
        Me.pbLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.pbLogo.Image = My.Resources.Resources.ps_logo
        resources.ApplyResources(Me.pbLogo, "pbLogo")
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.TabStop = False
        '
        'pbPowererBy
        '
        Me.pbPowererBy.Image = My.Resources.Resources.echo_pwr
        resources.ApplyResources(Me.pbPowererBy, "pbPowererBy")
        Me.pbPowererBy.Name = "pbPowererBy"
        Me.pbPowererBy.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.lblVersion.Name = "lblVersion"
        '
        'btnLogin
        '
        resources.ApplyResources(Me.btnLogin, "btnLogin")
        Me.btnLogin.FlatAppearance.BorderSize = 0
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.UseVisualStyleBackColor = False
        '
        'pnlAutoSignIn
        '
        Me.pnlAutoSignIn.BackColor = System.Drawing.Color.Transparent
        Me.pnlAutoSignIn.Controls.Add(Me.lnkSignOut)
        Me.pnlAutoSignIn.Controls.Add(Me.btnContinue)
        Me.pnlAutoSignIn.Controls.Add(Me.lblHello)
        Me.pnlAutoSignIn.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.pnlAutoSignIn, "pnlAutoSignIn")
        Me.pnlAutoSignIn.Name = "pnlAutoSignIn"
        '
        'lnkSignOut
        '
        Me.lnkSignOut.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        resources.ApplyResources(Me.lnkSignOut, "lnkSignOut")
        Me.lnkSignOut.LinkColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.lnkSignOut.Name = "lnkSignOut"
        Me.lnkSignOut.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        '
        'btnContinue
        '
        Me.btnContinue.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnContinue, "btnContinue")
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.UseVisualStyleBackColor = False
        '
        'lblHello
        '
        resources.ApplyResources(Me.lblHello, "lblHello")
        Me.lblHello.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(71, Byte), Integer))
        Me.lblHello.Name = "lblHello"
        '
        'pnlOfflineLogin
        '
        Me.pnlOfflineLogin.BackColor = System.Drawing.Color.Transparent
        Me.pnlOfflineLogin.Controls.Add(Me.lblInstructions)
        Me.pnlOfflineLogin.Controls.Add(Me.lblEmail)
        Me.pnlOfflineLogin.Controls.Add(Me.txtEmail)
        Me.pnlOfflineLogin.Controls.Add(Me.lblPassword)
        Me.pnlOfflineLogin.Controls.Add(Me.txtPassword)
        resources.ApplyResources(Me.pnlOfflineLogin, "pnlOfflineLogin")
        Me.pnlOfflineLogin.Name = "pnlOfflineLogin"
        '
        'lblInstructions
        '
        resources.ApplyResources(Me.lblInstructions, "lblInstructions")
        Me.lblInstructions.ForeColor = System.Drawing.Color.Black
        Me.lblInstructions.Name = "lblInstructions"
        '
        'lblEmail
        '
        resources.ApplyResources(Me.lblEmail, "lblEmail")
        Me.lblEmail.ForeColor = System.Drawing.Color.Black
        Me.lblEmail.Name = "lblEmail"
        '
        'txtEmail
        '
        resources.ApplyResources(Me.txtEmail, "txtEmail")
        Me.txtEmail.Name = "txtEmail"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.ForeColor = System.Drawing.Color.Black
        Me.lblPassword.Name = "lblPassword"
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'pnlStatus
        '
        Me.pnlStatus.BackColor = System.Drawing.Color.Transparent
        Me.pnlStatus.Controls.Add(Me.prgConnecting)
        Me.pnlStatus.Controls.Add(Me.lblStatus)
        resources.ApplyResources(Me.pnlStatus, "pnlStatus")
        Me.pnlStatus.Name = "pnlStatus"
        '
        'prgConnecting
        '
        Me.prgConnecting.ForeColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(188, Byte), Integer))
        resources.ApplyResources(Me.prgConnecting, "prgConnecting")
        Me.prgConnecting.MarqueeAnimationSpeed = 10
        Me.prgConnecting.Name = "prgConnecting"
        Me.prgConnecting.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.lblStatus.Name = "lblStatus"
        '
        'pnlRegions
        '
        Me.pnlRegions.BackColor = System.Drawing.Color.Transparent
        Me.pnlRegions.Controls.Add(Me.cboRegion)
        Me.pnlRegions.Controls.Add(Me.lblRegionInstructions)
        Me.pnlRegions.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.pnlRegions, "pnlRegions")
        Me.pnlRegions.Name = "pnlRegions"
        '
        'cboRegion
        '
        Me.cboRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRegion.FormattingEnabled = True
        resources.ApplyResources(Me.cboRegion, "cboRegion")
        Me.cboRegion.Name = "cboRegion"
        '
        'lblRegionInstructions
        '
        resources.ApplyResources(Me.lblRegionInstructions, "lblRegionInstructions")
        Me.lblRegionInstructions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.lblRegionInstructions.Name = "lblRegionInstructions"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.Label4.Name = "Label4"
        '
        'pnlLanding
        '
        Me.pnlLanding.BackColor = System.Drawing.Color.Transparent
        Me.pnlLanding.Controls.Add(Me.btnGuestMode)
        Me.pnlLanding.Controls.Add(Me.btnSignIn)
        Me.pnlLanding.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.pnlLanding, "pnlLanding")
        Me.pnlLanding.Name = "pnlLanding"
        '
        'btnGuestMode
        '
        Me.btnGuestMode.FlatAppearance.BorderSize = 0
        Me.btnGuestMode.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnGuestMode.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.btnGuestMode, "btnGuestMode")
        Me.btnGuestMode.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(31, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.btnGuestMode.Image = My.Resources.Resources.glyphicons_191_plus_sign
        Me.btnGuestMode.Name = "btnGuestMode"
        Me.btnGuestMode.UseVisualStyleBackColor = False
        '
        'btnSignIn
        '
        Me.btnSignIn.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnSignIn, "btnSignIn")
        Me.btnSignIn.Name = "btnSignIn"
        Me.btnSignIn.UseVisualStyleBackColor = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'tips
        '
        Me.tips.AutoPopDelay = 30000
        Me.tips.InitialDelay = 500
        Me.tips.ReshowDelay = 100
        '
        'btnReturn
        '
        resources.ApplyResources(Me.btnReturn, "btnReturn")
        Me.btnReturn.BackColor = System.Drawing.SystemColors.Control
        Me.btnReturn.ButtonStyle = TurningControls.TurningButtonStyle.Form
        Me.btnReturn.ForeColor = System.Drawing.Color.Black
        Me.btnReturn.HoverColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(61, Byte), Integer), CType(CType(78, Byte), Integer))
        Me.btnReturn.Icon = TurningControls.TurningIcon.TurningIconEnum.None
        Me.btnReturn.Name = "btnReturn"
        Me.tips.SetToolTip(Me.btnReturn, resources.GetString("btnReturn.ToolTip"))
        Me.btnReturn.UseVisualStyleBackColor = False
        '
        'pnlBrowser
        '
        Me.pnlBrowser.Controls.Add(Me.pnlBrowserBottom)
        resources.ApplyResources(Me.pnlBrowser, "pnlBrowser")
        Me.pnlBrowser.Name = "pnlBrowser"
        '
        'pnlBrowserBottom
        '
        Me.pnlBrowserBottom.BackColor = System.Drawing.SystemColors.Control
        Me.pnlBrowserBottom.Controls.Add(Me.lblLine)
        Me.pnlBrowserBottom.Controls.Add(Me.btnReturn)
        Me.pnlBrowserBottom.Controls.Add(Me.btnOffline)
        resources.ApplyResources(Me.pnlBrowserBottom, "pnlBrowserBottom")
        Me.pnlBrowserBottom.Name = "pnlBrowserBottom"
        '
        'lblLine
        '
        Me.lblLine.BackColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.lblLine, "lblLine")
        Me.lblLine.Name = "lblLine"
        '
        'btnOffline
        '
        resources.ApplyResources(Me.btnOffline, "btnOffline")
        Me.btnOffline.BackColor = System.Drawing.SystemColors.Control
        Me.btnOffline.ButtonStyle = TurningControls.TurningButtonStyle.Form
        Me.btnOffline.ForeColor = System.Drawing.Color.Black
        Me.btnOffline.HoverColor = System.Drawing.Color.Empty
        Me.btnOffline.Icon = TurningControls.TurningIcon.TurningIconEnum.None
        Me.btnOffline.Name = "btnOffline"
        Me.btnOffline.UseVisualStyleBackColor = False
        '
        'tmrLoginTimeout
        '
        '
        'usbTimer
        '
        '
        'frmLogin
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlBrowser)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(18, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.pnlMain.ResumeLayout(False)
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbPowererBy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAutoSignIn.ResumeLayout(False)
        Me.pnlOfflineLogin.ResumeLayout(False)
        Me.pnlOfflineLogin.PerformLayout()
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlRegions.ResumeLayout(False)
        Me.pnlLanding.ResumeLayout(False)
        Me.pnlBrowser.ResumeLayout(False)
        Me.pnlBrowserBottom.ResumeLayout(False)
        Me.pnlBrowserBottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents tips As System.Windows.Forms.ToolTip
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents pnlBrowser As System.Windows.Forms.Panel
    Friend WithEvents tmrLoginTimeout As System.Windows.Forms.Timer
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents pnlOfflineLogin As System.Windows.Forms.Panel
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents prgConnecting As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents pnlRegions As System.Windows.Forms.Panel
    Friend WithEvents cboRegion As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegionInstructions As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlAutoSignIn As System.Windows.Forms.Panel
    Friend WithEvents lnkSignOut As System.Windows.Forms.LinkLabel
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents lblHello As System.Windows.Forms.Label
    Friend WithEvents usbTimer As System.Windows.Forms.Timer
    Friend WithEvents pnlLanding As System.Windows.Forms.Panel
    Friend WithEvents btnGuestMode As TTUI.NoFocusButton
    Friend WithEvents btnSignIn As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pbPowererBy As System.Windows.Forms.PictureBox
    Friend WithEvents pnlBrowserBottom As System.Windows.Forms.Panel
    Friend WithEvents btnReturn As TurningControls.StandardButton
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents btnOffline As TurningControls.StandardButton
End Class
