<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDescription
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlDescription = New System.Windows.Forms.Panel
        Me.wbrDescription = New System.Windows.Forms.WebBrowser
        Me.pnlButtom = New System.Windows.Forms.Panel
        Me.btnClose = New System.Windows.Forms.Button
        Me.pnlDescription.SuspendLayout()
        Me.pnlButtom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlDescription
        '
        Me.pnlDescription.Controls.Add(Me.wbrDescription)
        Me.pnlDescription.Controls.Add(Me.pnlButtom)
        Me.pnlDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDescription.Location = New System.Drawing.Point(0, 0)
        Me.pnlDescription.Name = "pnlDescription"
        Me.pnlDescription.Size = New System.Drawing.Size(554, 298)
        Me.pnlDescription.TabIndex = 14
        '
        'wbrDescription
        '
        Me.wbrDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbrDescription.Location = New System.Drawing.Point(0, 0)
        Me.wbrDescription.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbrDescription.Name = "wbrDescription"
        Me.wbrDescription.Size = New System.Drawing.Size(554, 270)
        Me.wbrDescription.TabIndex = 1
        '
        'pnlButtom
        '
        Me.pnlButtom.Controls.Add(Me.btnClose)
        Me.pnlButtom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtom.Location = New System.Drawing.Point(0, 270)
        Me.pnlButtom.Name = "pnlButtom"
        Me.pnlButtom.Size = New System.Drawing.Size(554, 28)
        Me.pnlButtom.TabIndex = 2
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(237, 3)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Done"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmDescription
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 298)
        Me.Controls.Add(Me.pnlDescription)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDescription"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "[ Portfolio SET Description ]"
        Me.pnlDescription.ResumeLayout(False)
        Me.pnlButtom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlDescription As System.Windows.Forms.Panel
    Friend WithEvents wbrDescription As System.Windows.Forms.WebBrowser
    Friend WithEvents pnlButtom As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
