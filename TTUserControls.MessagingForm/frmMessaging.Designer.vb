<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMessaging
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblParticipantInformation = New System.Windows.Forms.Label()
        Me.cboParticipantInformation = New System.Windows.Forms.ComboBox()
        Me.txtMsgHistory = New System.Windows.Forms.RichTextBox()
        Me.lblRecipient = New System.Windows.Forms.Label()
        Me.cboRecipient = New System.Windows.Forms.ComboBox()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.btnSendMsg = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblParticipantInformation
        '
        Me.lblParticipantInformation.Location = New System.Drawing.Point(12, 12)
        Me.lblParticipantInformation.Name = "lblParticipantInformation"
        Me.lblParticipantInformation.Size = New System.Drawing.Size(150, 21)
        '
        'cboParticipantInformation
        '
        Me.cboParticipantInformation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParticipantInformation.Location = New System.Drawing.Point(168, 9)
        Me.cboParticipantInformation.Name = "cboParticipantInformation"
        Me.cboParticipantInformation.Size = New System.Drawing.Size(150, 21)
        '
        'txtMsgHistory
        '
        Me.txtMsgHistory.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMsgHistory.BackColor = System.Drawing.SystemColors.Window
        Me.txtMsgHistory.Location = New System.Drawing.Point(12, 40)
        Me.txtMsgHistory.Name = "txtMsgHistory"
        Me.txtMsgHistory.ReadOnly = True
        Me.txtMsgHistory.Size = New System.Drawing.Size(396, 250)
        '
        'lblRecipient
        '
        Me.lblRecipient.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRecipient.Location = New System.Drawing.Point(12, 302)
        Me.lblRecipient.Name = "lblRecipient"
        Me.lblRecipient.Size = New System.Drawing.Size(40, 21)
        '
        'cboRecipient
        '
        Me.cboRecipient.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboRecipient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRecipient.Location = New System.Drawing.Point(58, 299)
        Me.cboRecipient.Name = "cboRecipient"
        Me.cboRecipient.Size = New System.Drawing.Size(200, 21)
        '
        'txtMessage
        '
        Me.txtMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMessage.Location = New System.Drawing.Point(12, 328)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(396, 60)
        '
        'btnSendMsg
        '
        Me.btnSendMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendMsg.Location = New System.Drawing.Point(318, 396)
        Me.btnSendMsg.Name = "btnSendMsg"
        Me.btnSendMsg.Size = New System.Drawing.Size(90, 27)
        '
        'frmMessaging
        '
        Me.AcceptButton = Me.btnSendMsg
        Me.ClientSize = New System.Drawing.Size(420, 435)
        Me.Controls.Add(Me.lblParticipantInformation)
        Me.Controls.Add(Me.cboParticipantInformation)
        Me.Controls.Add(Me.txtMsgHistory)
        Me.Controls.Add(Me.lblRecipient)
        Me.Controls.Add(Me.cboRecipient)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.btnSendMsg)
        Me.MinimumSize = New System.Drawing.Size(340, 300)
        Me.Name = "frmMessaging"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblParticipantInformation As System.Windows.Forms.Label
    Friend WithEvents cboParticipantInformation As System.Windows.Forms.ComboBox
    Friend WithEvents txtMsgHistory As System.Windows.Forms.RichTextBox
    Friend WithEvents lblRecipient As System.Windows.Forms.Label
    Friend WithEvents cboRecipient As System.Windows.Forms.ComboBox
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents btnSendMsg As System.Windows.Forms.Button
End Class
