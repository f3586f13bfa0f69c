<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Testdialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Testdialog))
        Me.uEnergyTestControl1 = New TELDEDOR.HostTools.uEnergyTestApp.uEnergyTestControl
        Me.SuspendLayout()
        '
        'uEnergyTestControl1
        '
        Me.uEnergyTestControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or ((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right) _
                    Or System.Windows.Forms.AnchorStyles.None)), System.Windows.Forms.AnchorStyles)
        Me.uEnergyTestControl1.HelpFilePath = ""
        Me.uEnergyTestControl1.Location = New System.Drawing.Point(3, 4)
        Me.uEnergyTestControl1.MaximumSize = New System.Drawing.Size(500, 558)
        Me.uEnergyTestControl1.MinimumSize = New System.Drawing.Size(494, 558)
        Me.uEnergyTestControl1.Name = "uEnergyTestControl1"
        Me.uEnergyTestControl1.Size = New System.Drawing.Size(500, 558)
        Me.uEnergyTestControl1.TabIndex = 6
        '
        'Testdialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 563)
        Me.Controls.Add(Me.uEnergyTestControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Testdialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRANEBEX10xx Test Application"
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents uEnergyTestControl1 As TELDEDOR.HostTools.uEnergyTestApp.uEnergyTestControl

End Class
