<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmFloating
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents progressMain As System.Windows.Forms.ProgressBar
    Friend WithEvents labelStatus As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.progressMain = New System.Windows.Forms.ProgressBar
        Me.labelStatus = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'labelStatus
        '
        Me.labelStatus.Location = New System.Drawing.Point(4, 4)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(192, 16)
        Me.labelStatus.Text = "Ready"
        '
        'progressMain
        '
        Me.progressMain.Location = New System.Drawing.Point(4, 24)
        Me.progressMain.Name = "progressMain"
        Me.progressMain.Size = New System.Drawing.Size(192, 16)
        '
        'frmFloating
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96, 96)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(200, 44)
        Me.ControlBox = False
        Me.Controls.Add(Me.labelStatus)
        Me.Controls.Add(Me.progressMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmFloating"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MobileSense Config"
        Me.ResumeLayout(False)

    End Sub

End Class
