Imports TTUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTSpecialSlideSettings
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
        Me.pnlDisplayParticipant = New System.Windows.Forms.Panel()
        Me.pnlDemographic = New System.Windows.Forms.Panel()
        Me.TtLabel1 = New TTUI.TTLabel()
        Me.cboDemographic = New System.Windows.Forms.ComboBox()
        Me.lblDemographic = New System.Windows.Forms.Label()
        Me.cboDemographicGroup = New System.Windows.Forms.ComboBox()
        Me.lblDemographicGroup = New System.Windows.Forms.Label()
        Me.chkDemographic = New System.Windows.Forms.CheckBox()
        Me.lblResultOptions = New TTUI.TTLabel()
        Me.pnlDisplayParticipant.SuspendLayout()
        Me.pnlDemographic.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlDisplayParticipant
        '
        Me.pnlDisplayParticipant.AutoSize = True
        Me.pnlDisplayParticipant.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlDisplayParticipant.BackColor = System.Drawing.SystemColors.Control
        Me.pnlDisplayParticipant.Controls.Add(Me.pnlDemographic)
        Me.pnlDisplayParticipant.Controls.Add(Me.chkDemographic)
        Me.pnlDisplayParticipant.Controls.Add(Me.lblResultOptions)
        Me.pnlDisplayParticipant.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDisplayParticipant.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlDisplayParticipant.Location = New System.Drawing.Point(0, 0)
        Me.pnlDisplayParticipant.Name = "pnlDisplayParticipant"
        Me.pnlDisplayParticipant.Size = New System.Drawing.Size(258, 246)
        Me.pnlDisplayParticipant.TabIndex = 14
        '
        'pnlDemographic
        '
        Me.pnlDemographic.AutoSize = True
        Me.pnlDemographic.Controls.Add(Me.TtLabel1)
        Me.pnlDemographic.Controls.Add(Me.cboDemographic)
        Me.pnlDemographic.Controls.Add(Me.lblDemographic)
        Me.pnlDemographic.Controls.Add(Me.cboDemographicGroup)
        Me.pnlDemographic.Controls.Add(Me.lblDemographicGroup)
        Me.pnlDemographic.Location = New System.Drawing.Point(0, 58)
        Me.pnlDemographic.Name = "pnlDemographic"
        Me.pnlDemographic.Size = New System.Drawing.Size(255, 185)
        Me.pnlDemographic.TabIndex = 6
        Me.pnlDemographic.Visible = False
        '
        'TtLabel1
        '
        Me.TtLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TtLabel1.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.TtLabel1.ForeColor = System.Drawing.Color.Black
        Me.TtLabel1.Location = New System.Drawing.Point(18, 107)
        Me.TtLabel1.Name = "TtLabel1"
        Me.TtLabel1.Size = New System.Drawing.Size(215, 78)
        Me.TtLabel1.TabIndex = 8
        Me.TtLabel1.Text = "If the selected demographic is unavailable when the slide is presented all respon" &
    "ses will be displayed"
        '
        'cboDemographic
        '
        Me.cboDemographic.FormattingEnabled = True
        Me.cboDemographic.Location = New System.Drawing.Point(35, 74)
        Me.cboDemographic.Name = "cboDemographic"
        Me.cboDemographic.Size = New System.Drawing.Size(121, 21)
        Me.cboDemographic.TabIndex = 7
        '
        'lblDemographic
        '
        Me.lblDemographic.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDemographic.Location = New System.Drawing.Point(15, 56)
        Me.lblDemographic.Name = "lblDemographic"
        Me.lblDemographic.Size = New System.Drawing.Size(237, 15)
        Me.lblDemographic.TabIndex = 6
        Me.lblDemographic.Text = "Demographic:"
        '
        'cboDemographicGroup
        '
        Me.cboDemographicGroup.FormattingEnabled = True
        Me.cboDemographicGroup.Location = New System.Drawing.Point(35, 23)
        Me.cboDemographicGroup.Name = "cboDemographicGroup"
        Me.cboDemographicGroup.Size = New System.Drawing.Size(121, 21)
        Me.cboDemographicGroup.TabIndex = 5
        '
        'lblDemographicGroup
        '
        Me.lblDemographicGroup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDemographicGroup.Location = New System.Drawing.Point(15, 5)
        Me.lblDemographicGroup.Name = "lblDemographicGroup"
        Me.lblDemographicGroup.Size = New System.Drawing.Size(237, 15)
        Me.lblDemographicGroup.TabIndex = 4
        Me.lblDemographicGroup.Text = "Demographic Group:"
        '
        'chkDemographic
        '
        Me.chkDemographic.AutoSize = True
        Me.chkDemographic.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDemographic.Location = New System.Drawing.Point(21, 35)
        Me.chkDemographic.Name = "chkDemographic"
        Me.chkDemographic.Size = New System.Drawing.Size(136, 17)
        Me.chkDemographic.TabIndex = 5
        Me.chkDemographic.Text = "Slice by Demographic"
        Me.chkDemographic.UseVisualStyleBackColor = True
        '
        'lblResultOptions
        '
        Me.lblResultOptions.AutoSize = True
        Me.lblResultOptions.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblResultOptions.ForeColor = System.Drawing.Color.Black
        Me.lblResultOptions.Location = New System.Drawing.Point(18, 9)
        Me.lblResultOptions.Name = "lblResultOptions"
        Me.lblResultOptions.Size = New System.Drawing.Size(116, 13)
        Me.lblResultOptions.TabIndex = 4
        Me.lblResultOptions.Text = "Results Slide Options"
        '
        'TTSpecialSlideSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.pnlDisplayParticipant)
        Me.Name = "TTSpecialSlideSettings"
        Me.Size = New System.Drawing.Size(258, 246)
        Me.pnlDisplayParticipant.ResumeLayout(False)
        Me.pnlDisplayParticipant.PerformLayout()
        Me.pnlDemographic.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlDisplayParticipant As Panel
    Friend WithEvents lblResultOptions As TTUI.TTLabel
    Friend WithEvents pnlDemographic As System.Windows.Forms.Panel
    Friend WithEvents cboDemographic As System.Windows.Forms.ComboBox
    Friend WithEvents lblDemographic As System.Windows.Forms.Label
    Friend WithEvents cboDemographicGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblDemographicGroup As System.Windows.Forms.Label
    Friend WithEvents chkDemographic As System.Windows.Forms.CheckBox
    Friend WithEvents TtLabel1 As TTLabel
End Class
