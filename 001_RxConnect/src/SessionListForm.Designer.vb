<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SessionListForm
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
        Me.buttonTroubleshoot = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonTroubleshoot
        '
        Me.buttonTroubleshoot.Location = New System.Drawing.Point(12, 12)
        Me.buttonTroubleshoot.Name = "buttonTroubleshoot"
        Me.buttonTroubleshoot.Size = New System.Drawing.Size(146, 33)
        Me.buttonTroubleshoot.TabIndex = 0
        Me.buttonTroubleshoot.Text = "Troubleshoot"
        Me.buttonTroubleshoot.UseVisualStyleBackColor = True
        '
        'SessionListForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 156)
        Me.Controls.Add(Me.buttonTroubleshoot)
        Me.Name = "SessionListForm"
        Me.Text = "RxConnect"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents buttonTroubleshoot As System.Windows.Forms.Button
End Class
