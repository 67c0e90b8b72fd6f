<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmTroubleshoot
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
        Me.buttonAdvancedScannerSettings = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonAdvancedScannerSettings
        '
        Me.buttonAdvancedScannerSettings.Location = New System.Drawing.Point(12, 12)
        Me.buttonAdvancedScannerSettings.Name = "buttonAdvancedScannerSettings"
        Me.buttonAdvancedScannerSettings.Size = New System.Drawing.Size(146, 33)
        Me.buttonAdvancedScannerSettings.TabIndex = 0
        Me.buttonAdvancedScannerSettings.Text = "Advanced Scanner Settings"
        Me.buttonAdvancedScannerSettings.UseVisualStyleBackColor = True
        '
        'frmTroubleshoot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 156)
        Me.Controls.Add(Me.buttonAdvancedScannerSettings)
        Me.Name = "frmTroubleshoot"
        Me.Text = "Troubleshooting"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents buttonAdvancedScannerSettings As System.Windows.Forms.Button
End Class
