<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactInfo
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl_licensee = New System.Windows.Forms.Label()
        Me.lbl_cid = New System.Windows.Forms.Label()
        Me.lbl_name = New System.Windows.Forms.Label()
        Me.txt_name = New System.Windows.Forms.TextBox()
        Me.lbl_email = New System.Windows.Forms.Label()
        Me.txt_email = New System.Windows.Forms.TextBox()
        Me.cmd_submit = New System.Windows.Forms.Button()
        Me.cmd_cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_licensee
        '
        Me.lbl_licensee.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_licensee.Location = New System.Drawing.Point(16, 12)
        Me.lbl_licensee.Name = "lbl_licensee"
        Me.lbl_licensee.Size = New System.Drawing.Size(368, 20)
        Me.lbl_licensee.TabIndex = 4
        Me.lbl_licensee.UseMnemonic = False
        '
        'lbl_cid
        '
        Me.lbl_cid.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_cid.Location = New System.Drawing.Point(16, 34)
        Me.lbl_cid.Name = "lbl_cid"
        Me.lbl_cid.Size = New System.Drawing.Size(368, 20)
        Me.lbl_cid.TabIndex = 5
        '
        'lbl_name
        '
        Me.lbl_name.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_name.Location = New System.Drawing.Point(16, 66)
        Me.lbl_name.Name = "lbl_name"
        Me.lbl_name.Size = New System.Drawing.Size(80, 20)
        Me.lbl_name.TabIndex = 6
        Me.lbl_name.Text = "Name:"
        '
        'txt_name
        '
        Me.txt_name.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_name.Location = New System.Drawing.Point(100, 64)
        Me.txt_name.Name = "txt_name"
        Me.txt_name.Size = New System.Drawing.Size(284, 20)
        Me.txt_name.TabIndex = 0
        '
        'lbl_email
        '
        Me.lbl_email.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_email.Location = New System.Drawing.Point(16, 94)
        Me.lbl_email.Name = "lbl_email"
        Me.lbl_email.Size = New System.Drawing.Size(80, 20)
        Me.lbl_email.TabIndex = 7
        Me.lbl_email.Text = "E-Mail:"
        '
        'txt_email
        '
        Me.txt_email.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_email.Location = New System.Drawing.Point(100, 92)
        Me.txt_email.Name = "txt_email"
        Me.txt_email.Size = New System.Drawing.Size(284, 20)
        Me.txt_email.TabIndex = 1
        '
        'cmd_submit
        '
        Me.cmd_submit.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_submit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_submit.Location = New System.Drawing.Point(100, 130)
        Me.cmd_submit.Name = "cmd_submit"
        Me.cmd_submit.Size = New System.Drawing.Size(140, 25)
        Me.cmd_submit.TabIndex = 2
        Me.cmd_submit.Text = "&Submit..."
        Me.cmd_submit.UseVisualStyleBackColor = False
        '
        'cmd_cancel
        '
        Me.cmd_cancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_cancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_cancel.Location = New System.Drawing.Point(244, 130)
        Me.cmd_cancel.Name = "cmd_cancel"
        Me.cmd_cancel.Size = New System.Drawing.Size(140, 25)
        Me.cmd_cancel.TabIndex = 3
        Me.cmd_cancel.Text = "Ca&ncel"
        Me.cmd_cancel.UseVisualStyleBackColor = False
        '
        'ContactInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(400, 170)
        Me.Controls.Add(Me.cmd_cancel)
        Me.Controls.Add(Me.cmd_submit)
        Me.Controls.Add(Me.txt_email)
        Me.Controls.Add(Me.lbl_email)
        Me.Controls.Add(Me.txt_name)
        Me.Controls.Add(Me.lbl_name)
        Me.Controls.Add(Me.lbl_cid)
        Me.Controls.Add(Me.lbl_licensee)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ContactInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Join Our User List..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lbl_licensee As Label
    Public WithEvents lbl_cid As Label
    Public WithEvents lbl_name As Label
    Public WithEvents txt_name As TextBox
    Public WithEvents lbl_email As Label
    Public WithEvents txt_email As TextBox
    Public WithEvents cmd_submit As Button
    Public WithEvents cmd_cancel As Button
End Class
