<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedScannerSettings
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
        Me.checkboxUnlockFullResolutions = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxJPEGCompression = New System.Windows.Forms.ComboBox()
        Me.buttonSave = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboboxResolution = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comboboxSource = New System.Windows.Forms.ComboBox()
        Me.checkboxPromptEveryScan = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'checkboxUnlockFullResolutions
        '
        Me.checkboxUnlockFullResolutions.AutoSize = True
        Me.checkboxUnlockFullResolutions.Location = New System.Drawing.Point(12, 12)
        Me.checkboxUnlockFullResolutions.Name = "checkboxUnlockFullResolutions"
        Me.checkboxUnlockFullResolutions.Size = New System.Drawing.Size(180, 17)
        Me.checkboxUnlockFullResolutions.TabIndex = 0
        Me.checkboxUnlockFullResolutions.Text = "Unlock Full Scanner Resolutions"
        Me.checkboxUnlockFullResolutions.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "JPEG Compression Level"
        '
        'cbxJPEGCompression
        '
        Me.cbxJPEGCompression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxJPEGCompression.FormattingEnabled = True
        Me.cbxJPEGCompression.Location = New System.Drawing.Point(144, 55)
        Me.cbxJPEGCompression.Name = "cbxJPEGCompression"
        Me.cbxJPEGCompression.Size = New System.Drawing.Size(121, 21)
        Me.cbxJPEGCompression.TabIndex = 3
        '
        'buttonSave
        '
        Me.buttonSave.Location = New System.Drawing.Point(144, 168)
        Me.buttonSave.Name = "buttonSave"
        Me.buttonSave.Size = New System.Drawing.Size(75, 23)
        Me.buttonSave.TabIndex = 4
        Me.buttonSave.Text = "Save"
        Me.buttonSave.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(53, 168)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 5
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Camera Resolution"
        '
        'comboboxResolution
        '
        Me.comboboxResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxResolution.FormattingEnabled = True
        Me.comboboxResolution.Location = New System.Drawing.Point(144, 109)
        Me.comboboxResolution.Name = "comboboxResolution"
        Me.comboboxResolution.Size = New System.Drawing.Size(121, 21)
        Me.comboboxResolution.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Source"
        '
        'comboboxSource
        '
        Me.comboboxSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxSource.FormattingEnabled = True
        Me.comboboxSource.Location = New System.Drawing.Point(144, 82)
        Me.comboboxSource.Name = "comboboxSource"
        Me.comboboxSource.Size = New System.Drawing.Size(121, 21)
        Me.comboboxSource.TabIndex = 9
        '
        'checkboxPromptEveryScan
        '
        Me.checkboxPromptEveryScan.AutoSize = True
        Me.checkboxPromptEveryScan.Location = New System.Drawing.Point(12, 32)
        Me.checkboxPromptEveryScan.Name = "checkboxPromptEveryScan"
        Me.checkboxPromptEveryScan.Size = New System.Drawing.Size(225, 17)
        Me.checkboxPromptEveryScan.TabIndex = 10
        Me.checkboxPromptEveryScan.Text = "Prompt For Scanner Selection Every Scan"
        Me.checkboxPromptEveryScan.UseVisualStyleBackColor = True
        '
        'AdvancedScannerSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 203)
        Me.Controls.Add(Me.checkboxPromptEveryScan)
        Me.Controls.Add(Me.comboboxSource)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comboboxResolution)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonSave)
        Me.Controls.Add(Me.cbxJPEGCompression)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.checkboxUnlockFullResolutions)
        Me.Name = "AdvancedScannerSettings"
        Me.Text = "Advanced Scanner Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents checkboxUnlockFullResolutions As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbxJPEGCompression As System.Windows.Forms.ComboBox
    Friend WithEvents buttonSave As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comboboxResolution As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comboboxSource As System.Windows.Forms.ComboBox
    Friend WithEvents checkboxPromptEveryScan As System.Windows.Forms.CheckBox
End Class
