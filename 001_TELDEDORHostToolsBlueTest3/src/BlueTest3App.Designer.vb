<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BlueTest3App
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BlueTest3App))
        Me.BlueTest3Control1 = New TELDEDOR.HostTools.BlueTest3.BlueTest3Control()
        Me.SuspendLayout()
        '
        'BlueTest3Control1
        '
        Me.BlueTest3Control1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BlueTest3Control1.HelpFilePath = ""
        Me.BlueTest3Control1.Location = New System.Drawing.Point(3, 4)
        Me.BlueTest3Control1.MaximumSize = New System.Drawing.Size(500, 528)
        Me.BlueTest3Control1.MinimumSize = New System.Drawing.Size(494, 525)
        Me.BlueTest3Control1.Name = "BlueTest3Control1"
        Me.BlueTest3Control1.Size = New System.Drawing.Size(500, 528)
        Me.BlueTest3Control1.TabIndex = 6
        '
        'BlueTest3App
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 536)
        Me.Controls.Add(Me.BlueTest3Control1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "BlueTest3App"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BlueTest3"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents BlueTest3Control1 As BlueTest3Control
End Class
