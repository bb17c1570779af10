<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMoveApp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMoveApp))
        Me.lblHeading = New System.Windows.Forms.Label()
        Me.lblApps = New System.Windows.Forms.Label()
        Me.prgWaiting = New System.Windows.Forms.ProgressBar()
        Me.lblThankYou = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblHeading
        '
        Me.lblHeading.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lblHeading.Location = New System.Drawing.Point(12, 15)
        Me.lblHeading.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblHeading.Name = "lblHeading"
        Me.lblHeading.Size = New System.Drawing.Size(387, 63)
        Me.lblHeading.TabIndex = 0
        Me.lblHeading.Text = "In order for this Content to run correctly can we ask that you move the following " &
    "applications to your primary monitor."
        '
        'lblApps
        '
        Me.lblApps.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lblApps.Location = New System.Drawing.Point(28, 87)
        Me.lblApps.Name = "lblApps"
        Me.lblApps.Size = New System.Drawing.Size(370, 72)
        Me.lblApps.TabIndex = 1
        Me.lblApps.Text = "apps"
        '
        'prgWaiting
        '
        Me.prgWaiting.Location = New System.Drawing.Point(16, 204)
        Me.prgWaiting.Name = "prgWaiting"
        Me.prgWaiting.Size = New System.Drawing.Size(383, 23)
        Me.prgWaiting.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prgWaiting.TabIndex = 2
        '
        'lblThankYou
        '
        Me.lblThankYou.AutoSize = True
        Me.lblThankYou.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lblThankYou.Location = New System.Drawing.Point(12, 168)
        Me.lblThankYou.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblThankYou.Name = "lblThankYou"
        Me.lblThankYou.Size = New System.Drawing.Size(86, 20)
        Me.lblThankYou.TabIndex = 3
        Me.lblThankYou.Text = "Thank you."
        '
        'frmMoveApp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(410, 239)
        Me.Controls.Add(Me.lblThankYou)
        Me.Controls.Add(Me.prgWaiting)
        Me.Controls.Add(Me.lblApps)
        Me.Controls.Add(Me.lblHeading)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMoveApp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Live Content"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblHeading As Label
    Friend WithEvents lblApps As Label
    Friend WithEvents prgWaiting As ProgressBar
    Friend WithEvents lblThankYou As Label
End Class
