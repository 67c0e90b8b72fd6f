<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ScannerAdvancedPasswordForm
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
        Me.labelTitle = New System.Windows.Forms.Label()
        Me.textboxPassword = New System.Windows.Forms.TextBox()
        Me.buttonEnter = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.labelFailedPassword = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'labelTitle
        '
        Me.labelTitle.AutoSize = True
        Me.labelTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(39, 21)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(280, 20)
        Me.labelTitle.TabIndex = 9
        Me.labelTitle.Text = "Advanced Scanner Settings Password"
        '
        'textboxPassword
        '
        Me.textboxPassword.Location = New System.Drawing.Point(130, 70)
        Me.textboxPassword.Name = "textboxPassword"
        Me.textboxPassword.Size = New System.Drawing.Size(100, 20)
        Me.textboxPassword.TabIndex = 10
        Me.textboxPassword.UseSystemPasswordChar = True
        '
        'buttonEnter
        '
        Me.buttonEnter.Location = New System.Drawing.Point(12, 111)
        Me.buttonEnter.Name = "buttonEnter"
        Me.buttonEnter.Size = New System.Drawing.Size(146, 33)
        Me.buttonEnter.TabIndex = 11
        Me.buttonEnter.Text = "Enter"
        Me.buttonEnter.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(211, 111)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(146, 33)
        Me.buttonCancel.TabIndex = 12
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'labelFailedPassword
        '
        Me.labelFailedPassword.Location = New System.Drawing.Point(12, 41)
        Me.labelFailedPassword.Name = "labelFailedPassword"
        Me.labelFailedPassword.Size = New System.Drawing.Size(336, 26)
        Me.labelFailedPassword.TabIndex = 13
        Me.labelFailedPassword.Text = "Label1"
        Me.labelFailedPassword.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.labelFailedPassword.Visible = False
        '
        'ScannerAdvancedPasswordForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 156)
        Me.Controls.Add(Me.labelFailedPassword)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonEnter)
        Me.Controls.Add(Me.textboxPassword)
        Me.Controls.Add(Me.labelTitle)
        Me.Name = "ScannerAdvancedPasswordForm"
        Me.Text = "Advanced Scanner Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents textboxPassword As System.Windows.Forms.TextBox
    Friend WithEvents buttonEnter As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents labelFailedPassword As System.Windows.Forms.Label
End Class
