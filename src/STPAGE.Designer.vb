<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STPAGE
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
        Me.sysuid = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.syskey = New System.Windows.Forms.Label()
        Me.App_ver = New System.Windows.Forms.Label()
        Me.ok = New System.Windows.Forms.Label()
        Me.act = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'sysuid
        '
        Me.sysuid.AutoSize = True
        Me.sysuid.Location = New System.Drawing.Point(25, 9)
        Me.sysuid.Name = "sysuid"
        Me.sysuid.Size = New System.Drawing.Size(36, 13)
        Me.sysuid.TabIndex = 0
        Me.sysuid.Text = "sysuid"
        '
        'BackgroundWorker1
        '
        '
        'syskey
        '
        Me.syskey.AutoSize = True
        Me.syskey.Location = New System.Drawing.Point(91, 9)
        Me.syskey.Name = "syskey"
        Me.syskey.Size = New System.Drawing.Size(39, 13)
        Me.syskey.TabIndex = 1
        Me.syskey.Text = "syskey"
        '
        'App_ver
        '
        Me.App_ver.AutoSize = True
        Me.App_ver.Location = New System.Drawing.Point(151, 9)
        Me.App_ver.Name = "App_ver"
        Me.App_ver.Size = New System.Drawing.Size(13, 13)
        Me.App_ver.TabIndex = 2
        Me.App_ver.Text = "1"
        '
        'ok
        '
        Me.ok.AutoSize = True
        Me.ok.Location = New System.Drawing.Point(212, 8)
        Me.ok.Name = "ok"
        Me.ok.Size = New System.Drawing.Size(25, 13)
        Me.ok.TabIndex = 3
        Me.ok.Text = "123"
        '
        'act
        '
        Me.act.AutoSize = True
        Me.act.Location = New System.Drawing.Point(270, 8)
        Me.act.Name = "act"
        Me.act.Size = New System.Drawing.Size(22, 13)
        Me.act.TabIndex = 4
        Me.act.Text = "act"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(313, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "ok"
        '
        'STPAGE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(486, 186)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.act)
        Me.Controls.Add(Me.ok)
        Me.Controls.Add(Me.App_ver)
        Me.Controls.Add(Me.syskey)
        Me.Controls.Add(Me.sysuid)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "STPAGE"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "STPAGE"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sysuid As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents syskey As System.Windows.Forms.Label
    Friend WithEvents App_ver As System.Windows.Forms.Label
    Friend WithEvents ok As System.Windows.Forms.Label
    Friend WithEvents act As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
