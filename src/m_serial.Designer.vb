<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class m_serial
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(m_serial))
        Me.ok_button = New System.Windows.Forms.Button()
        Me.cancel_button = New System.Windows.Forms.Button()
        Me.help_button = New System.Windows.Forms.Button()
        Me.activate_license_button = New System.Windows.Forms.Button()
        Me.return_license_button = New System.Windows.Forms.Button()
        Me.login_email = New System.Windows.Forms.TextBox()
        Me.email_prompt = New System.Windows.Forms.Label()
        Me.lock_number = New System.Windows.Forms.TextBox()
        Me.lock_number_prompt = New System.Windows.Forms.Label()
        Me.lock_type = New System.Windows.Forms.TextBox()
        Me.lock_type_prompt = New System.Windows.Forms.Label()
        Me.dt_editbox = New System.Windows.Forms.TextBox()
        Me.st_editbox = New System.Windows.Forms.TextBox()
        Me.l3d_editbox = New System.Windows.Forms.TextBox()
        Me.prompt_dt = New System.Windows.Forms.Label()
        Me.prompt_st = New System.Windows.Forms.Label()
        Me.prompt_3d = New System.Windows.Forms.Label()
        Me.de_editbox = New System.Windows.Forms.TextBox()
        Me.prompt_de = New System.Windows.Forms.Label()
        Me.rc_editbox = New System.Windows.Forms.TextBox()
        Me.prompt_rc = New System.Windows.Forms.Label()
        Me.products_groupbox = New System.Windows.Forms.GroupBox()
        Me.expiry_date_prompt = New System.Windows.Forms.Label()
        Me.expiry_date = New System.Windows.Forms.TextBox()
        Me.mes_expiry_date = New System.Windows.Forms.TextBox()
        Me.request_lock_button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ok_button
        '
        Me.ok_button.Location = New System.Drawing.Point(68, 372)
        Me.ok_button.Margin = New System.Windows.Forms.Padding(2)
        Me.ok_button.Name = "ok_button"
        Me.ok_button.Size = New System.Drawing.Size(96, 24)
        Me.ok_button.TabIndex = 6
        Me.ok_button.Text = "OK"
        Me.ok_button.UseVisualStyleBackColor = True
        '
        'cancel_button
        '
        Me.cancel_button.Location = New System.Drawing.Point(202, 372)
        Me.cancel_button.Margin = New System.Windows.Forms.Padding(2)
        Me.cancel_button.Name = "cancel_button"
        Me.cancel_button.Size = New System.Drawing.Size(96, 24)
        Me.cancel_button.TabIndex = 7
        Me.cancel_button.Text = "Cancel"
        Me.cancel_button.UseVisualStyleBackColor = True
        '
        'help_button
        '
        Me.help_button.Location = New System.Drawing.Point(326, 372)
        Me.help_button.Margin = New System.Windows.Forms.Padding(2)
        Me.help_button.Name = "help_button"
        Me.help_button.Size = New System.Drawing.Size(96, 24)
        Me.help_button.TabIndex = 8
        Me.help_button.Text = "Help"
        Me.help_button.UseVisualStyleBackColor = True
        '
        'activate_license_button
        '
        Me.activate_license_button.Location = New System.Drawing.Point(22, 171)
        Me.activate_license_button.Margin = New System.Windows.Forms.Padding(2)
        Me.activate_license_button.Name = "activate_license_button"
        Me.activate_license_button.Size = New System.Drawing.Size(200, 24)
        Me.activate_license_button.TabIndex = 4
        Me.activate_license_button.Text = "Activate Lock Online"
        Me.activate_license_button.UseVisualStyleBackColor = True
        '
        'return_license_button
        '
        Me.return_license_button.Location = New System.Drawing.Point(258, 171)
        Me.return_license_button.Margin = New System.Windows.Forms.Padding(2)
        Me.return_license_button.Name = "return_license_button"
        Me.return_license_button.Size = New System.Drawing.Size(200, 24)
        Me.return_license_button.TabIndex = 5
        Me.return_license_button.Text = "Return this Lock"
        Me.return_license_button.UseVisualStyleBackColor = True
        '
        'login_email
        '
        Me.login_email.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.login_email.Location = New System.Drawing.Point(139, 14)
        Me.login_email.Margin = New System.Windows.Forms.Padding(2)
        Me.login_email.Name = "login_email"
        Me.login_email.Size = New System.Drawing.Size(228, 20)
        Me.login_email.TabIndex = 1
        Me.login_email.Text = "?"
        '
        'email_prompt
        '
        Me.email_prompt.AutoSize = True
        Me.email_prompt.Location = New System.Drawing.Point(27, 16)
        Me.email_prompt.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.email_prompt.Name = "email_prompt"
        Me.email_prompt.Size = New System.Drawing.Size(86, 13)
        Me.email_prompt.TabIndex = 100
        Me.email_prompt.Text = "User Login Email"
        '
        'lock_number
        '
        Me.lock_number.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lock_number.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lock_number.Location = New System.Drawing.Point(139, 71)
        Me.lock_number.Margin = New System.Windows.Forms.Padding(2)
        Me.lock_number.Name = "lock_number"
        Me.lock_number.Size = New System.Drawing.Size(228, 20)
        Me.lock_number.TabIndex = 2
        Me.lock_number.Text = "?"
        '
        'lock_number_prompt
        '
        Me.lock_number_prompt.AutoSize = True
        Me.lock_number_prompt.Location = New System.Drawing.Point(27, 75)
        Me.lock_number_prompt.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lock_number_prompt.Name = "lock_number_prompt"
        Me.lock_number_prompt.Size = New System.Drawing.Size(71, 13)
        Me.lock_number_prompt.TabIndex = 100
        Me.lock_number_prompt.Text = "Lock Number"
        '
        'lock_type
        '
        Me.lock_type.BackColor = System.Drawing.SystemColors.Control
        Me.lock_type.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lock_type.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lock_type.Location = New System.Drawing.Point(140, 43)
        Me.lock_type.Margin = New System.Windows.Forms.Padding(2)
        Me.lock_type.Name = "lock_type"
        Me.lock_type.ReadOnly = True
        Me.lock_type.Size = New System.Drawing.Size(226, 20)
        Me.lock_type.TabIndex = 100
        Me.lock_type.Text = "Cloud"
        '
        'lock_type_prompt
        '
        Me.lock_type_prompt.AutoSize = True
        Me.lock_type_prompt.Location = New System.Drawing.Point(27, 45)
        Me.lock_type_prompt.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lock_type_prompt.Name = "lock_type_prompt"
        Me.lock_type_prompt.Size = New System.Drawing.Size(58, 13)
        Me.lock_type_prompt.TabIndex = 100
        Me.lock_type_prompt.Text = "Lock Type"
        '
        'dt_editbox
        '
        Me.dt_editbox.BackColor = System.Drawing.SystemColors.Control
        Me.dt_editbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dt_editbox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.dt_editbox.Location = New System.Drawing.Point(141, 232)
        Me.dt_editbox.Margin = New System.Windows.Forms.Padding(2)
        Me.dt_editbox.Name = "dt_editbox"
        Me.dt_editbox.ReadOnly = True
        Me.dt_editbox.Size = New System.Drawing.Size(342, 20)
        Me.dt_editbox.TabIndex = 100
        '
        'st_editbox
        '
        Me.st_editbox.BackColor = System.Drawing.SystemColors.Control
        Me.st_editbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.st_editbox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.st_editbox.Location = New System.Drawing.Point(141, 256)
        Me.st_editbox.Margin = New System.Windows.Forms.Padding(2)
        Me.st_editbox.Name = "st_editbox"
        Me.st_editbox.ReadOnly = True
        Me.st_editbox.Size = New System.Drawing.Size(342, 20)
        Me.st_editbox.TabIndex = 100
        '
        'l3d_editbox
        '
        Me.l3d_editbox.BackColor = System.Drawing.SystemColors.Control
        Me.l3d_editbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.l3d_editbox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.l3d_editbox.Location = New System.Drawing.Point(141, 280)
        Me.l3d_editbox.Margin = New System.Windows.Forms.Padding(2)
        Me.l3d_editbox.Name = "l3d_editbox"
        Me.l3d_editbox.ReadOnly = True
        Me.l3d_editbox.Size = New System.Drawing.Size(342, 20)
        Me.l3d_editbox.TabIndex = 100
        '
        'prompt_dt
        '
        Me.prompt_dt.AutoSize = True
        Me.prompt_dt.Location = New System.Drawing.Point(19, 235)
        Me.prompt_dt.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.prompt_dt.Name = "prompt_dt"
        Me.prompt_dt.Size = New System.Drawing.Size(65, 13)
        Me.prompt_dt.TabIndex = 100
        Me.prompt_dt.Text = "MultiDRAFT"
        '
        'prompt_st
        '
        Me.prompt_st.AutoSize = True
        Me.prompt_st.Location = New System.Drawing.Point(19, 258)
        Me.prompt_st.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.prompt_st.Name = "prompt_st"
        Me.prompt_st.Size = New System.Drawing.Size(80, 13)
        Me.prompt_st.TabIndex = 100
        Me.prompt_st.Text = "MultiSTEEL 2D"
        '
        'prompt_3d
        '
        Me.prompt_3d.AutoSize = True
        Me.prompt_3d.Location = New System.Drawing.Point(19, 282)
        Me.prompt_3d.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.prompt_3d.Name = "prompt_3d"
        Me.prompt_3d.Size = New System.Drawing.Size(80, 13)
        Me.prompt_3d.TabIndex = 100
        Me.prompt_3d.Text = "MultiSTEEL 3D"
        '
        'de_editbox
        '
        Me.de_editbox.BackColor = System.Drawing.SystemColors.Control
        Me.de_editbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.de_editbox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.de_editbox.Location = New System.Drawing.Point(141, 304)
        Me.de_editbox.Margin = New System.Windows.Forms.Padding(2)
        Me.de_editbox.Name = "de_editbox"
        Me.de_editbox.ReadOnly = True
        Me.de_editbox.Size = New System.Drawing.Size(342, 20)
        Me.de_editbox.TabIndex = 100
        '
        'prompt_de
        '
        Me.prompt_de.AutoSize = True
        Me.prompt_de.Location = New System.Drawing.Point(19, 306)
        Me.prompt_de.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.prompt_de.Name = "prompt_de"
        Me.prompt_de.Size = New System.Drawing.Size(102, 13)
        Me.prompt_de.TabIndex = 100
        Me.prompt_de.Text = "MultiSTEEL Detailer"
        '
        'rc_editbox
        '
        Me.rc_editbox.BackColor = System.Drawing.SystemColors.Control
        Me.rc_editbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rc_editbox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.rc_editbox.Location = New System.Drawing.Point(141, 328)
        Me.rc_editbox.Margin = New System.Windows.Forms.Padding(2)
        Me.rc_editbox.Name = "rc_editbox"
        Me.rc_editbox.ReadOnly = True
        Me.rc_editbox.Size = New System.Drawing.Size(342, 20)
        Me.rc_editbox.TabIndex = 100
        '
        'prompt_rc
        '
        Me.prompt_rc.AutoSize = True
        Me.prompt_rc.Location = New System.Drawing.Point(19, 329)
        Me.prompt_rc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.prompt_rc.Name = "prompt_rc"
        Me.prompt_rc.Size = New System.Drawing.Size(66, 13)
        Me.prompt_rc.TabIndex = 100
        Me.prompt_rc.Text = "MultiREBAR"
        '
        'products_groupbox
        '
        Me.products_groupbox.BackColor = System.Drawing.Color.Transparent
        Me.products_groupbox.Location = New System.Drawing.Point(11, 207)
        Me.products_groupbox.Margin = New System.Windows.Forms.Padding(2)
        Me.products_groupbox.Name = "products_groupbox"
        Me.products_groupbox.Padding = New System.Windows.Forms.Padding(2)
        Me.products_groupbox.Size = New System.Drawing.Size(486, 151)
        Me.products_groupbox.TabIndex = 100
        Me.products_groupbox.TabStop = False
        Me.products_groupbox.Text = "Products"
        '
        'expiry_date_prompt
        '
        Me.expiry_date_prompt.AutoSize = True
        Me.expiry_date_prompt.Location = New System.Drawing.Point(27, 104)
        Me.expiry_date_prompt.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.expiry_date_prompt.Name = "expiry_date_prompt"
        Me.expiry_date_prompt.Size = New System.Drawing.Size(61, 13)
        Me.expiry_date_prompt.TabIndex = 100
        Me.expiry_date_prompt.Text = "Expiry Date"
        '
        'expiry_date
        '
        Me.expiry_date.BackColor = System.Drawing.SystemColors.Control
        Me.expiry_date.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.expiry_date.ForeColor = System.Drawing.SystemColors.GrayText
        Me.expiry_date.Location = New System.Drawing.Point(139, 102)
        Me.expiry_date.Margin = New System.Windows.Forms.Padding(2)
        Me.expiry_date.Name = "expiry_date"
        Me.expiry_date.ReadOnly = True
        Me.expiry_date.Size = New System.Drawing.Size(228, 20)
        Me.expiry_date.TabIndex = 100
        Me.expiry_date.Text = "Full Copy"
        '
        'mes_expiry_date
        '
        Me.mes_expiry_date.BackColor = System.Drawing.SystemColors.Control
        Me.mes_expiry_date.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.mes_expiry_date.Location = New System.Drawing.Point(23, 139)
        Me.mes_expiry_date.Name = "mes_expiry_date"
        Me.mes_expiry_date.ReadOnly = True
        Me.mes_expiry_date.Size = New System.Drawing.Size(343, 13)
        Me.mes_expiry_date.TabIndex = 100
        Me.mes_expiry_date.Text = "Highest Upgrade Permitted is "
        '
        'request_lock_button
        '
        Me.request_lock_button.Location = New System.Drawing.Point(372, 69)
        Me.request_lock_button.Name = "request_lock_button"
        Me.request_lock_button.Size = New System.Drawing.Size(96, 24)
        Me.request_lock_button.TabIndex = 3
        Me.request_lock_button.Text = "Request Lock"
        Me.request_lock_button.UseVisualStyleBackColor = True
        '
        'm_serial
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(513, 408)
        Me.Controls.Add(Me.request_lock_button)
        Me.Controls.Add(Me.st_editbox)
        Me.Controls.Add(Me.mes_expiry_date)
        Me.Controls.Add(Me.l3d_editbox)
        Me.Controls.Add(Me.prompt_rc)
        Me.Controls.Add(Me.de_editbox)
        Me.Controls.Add(Me.prompt_de)
        Me.Controls.Add(Me.rc_editbox)
        Me.Controls.Add(Me.prompt_3d)
        Me.Controls.Add(Me.lock_type_prompt)
        Me.Controls.Add(Me.prompt_st)
        Me.Controls.Add(Me.lock_number_prompt)
        Me.Controls.Add(Me.prompt_dt)
        Me.Controls.Add(Me.expiry_date_prompt)
        Me.Controls.Add(Me.email_prompt)
        Me.Controls.Add(Me.lock_type)
        Me.Controls.Add(Me.dt_editbox)
        Me.Controls.Add(Me.expiry_date)
        Me.Controls.Add(Me.lock_number)
        Me.Controls.Add(Me.login_email)
        Me.Controls.Add(Me.help_button)
        Me.Controls.Add(Me.cancel_button)
        Me.Controls.Add(Me.return_license_button)
        Me.Controls.Add(Me.activate_license_button)
        Me.Controls.Add(Me.ok_button)
        Me.Controls.Add(Me.products_groupbox)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "m_serial"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AlriFen License Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents login_email As TextBox
    Friend WithEvents lock_type As TextBox
    Friend WithEvents lock_number As TextBox
    Friend WithEvents expiry_date As TextBox
    Friend WithEvents mes_expiry_date As TextBox
    Friend WithEvents request_lock_button As Button
    Friend WithEvents activate_license_button As Button
    Friend WithEvents return_license_button As Button
    Friend WithEvents email_prompt As Label
    Friend WithEvents lock_type_prompt As Label
    Friend WithEvents lock_number_prompt As Label
    Friend WithEvents expiry_date_prompt As Label
    Friend WithEvents prompt_dt As Label
    Friend WithEvents prompt_st As Label
    Friend WithEvents prompt_3d As Label
    Friend WithEvents prompt_de As Label
    Friend WithEvents prompt_rc As Label
    Friend WithEvents products_groupbox As GroupBox
    Friend WithEvents dt_editbox As TextBox
    Friend WithEvents st_editbox As TextBox
    Friend WithEvents l3d_editbox As TextBox
    Friend WithEvents de_editbox As TextBox
    Friend WithEvents rc_editbox As TextBox
    Friend WithEvents ok_button As Button
    Friend WithEvents cancel_button As Button
    Friend WithEvents help_button As Button
End Class
