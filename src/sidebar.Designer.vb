<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sidebar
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sidebar))
        Me.label4 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.ptbxhibernet = New System.Windows.Forms.PictureBox()
        Me.ptbxlogoff = New System.Windows.Forms.PictureBox()
        Me.ptbxrestart = New System.Windows.Forms.PictureBox()
        Me.ptbx_shudown = New System.Windows.Forms.PictureBox()
        Me.ptbxsettings = New System.Windows.Forms.PictureBox()
        Me.trleav = New System.Windows.Forms.Timer(Me.components)
        Me.Easyshutdown = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        CType(Me.ptbxhibernet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptbxlogoff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptbxrestart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptbx_shudown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptbxsettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.ForeColor = System.Drawing.Color.DarkGray
        Me.label4.Location = New System.Drawing.Point(255, 73)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(67, 16)
        Me.label4.TabIndex = 22
        Me.label4.Text = "Hibernate"
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label3.ForeColor = System.Drawing.Color.DarkGray
        Me.label3.Location = New System.Drawing.Point(187, 73)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(48, 16)
        Me.label3.TabIndex = 21
        Me.label3.Text = "Log off"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.ForeColor = System.Drawing.Color.DarkGray
        Me.label2.Location = New System.Drawing.Point(111, 73)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(51, 16)
        Me.label2.TabIndex = 20
        Me.label2.Text = "Restart"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.ForeColor = System.Drawing.Color.DarkGray
        Me.label1.Location = New System.Drawing.Point(24, 73)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(69, 16)
        Me.label1.TabIndex = 19
        Me.label1.Text = "Shut down"
        '
        'ptbxhibernet
        '
        Me.ptbxhibernet.BackgroundImage = My.Resources.Resources.st
        Me.ptbxhibernet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ptbxhibernet.Location = New System.Drawing.Point(258, 11)
        Me.ptbxhibernet.Name = "ptbxhibernet"
        Me.ptbxhibernet.Size = New System.Drawing.Size(62, 62)
        Me.ptbxhibernet.TabIndex = 18
        Me.ptbxhibernet.TabStop = False
        '
        'ptbxlogoff
        '
        Me.ptbxlogoff.BackgroundImage = My.Resources.Resources.l
        Me.ptbxlogoff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ptbxlogoff.Location = New System.Drawing.Point(181, 9)
        Me.ptbxlogoff.Name = "ptbxlogoff"
        Me.ptbxlogoff.Size = New System.Drawing.Size(57, 62)
        Me.ptbxlogoff.TabIndex = 17
        Me.ptbxlogoff.TabStop = False
        '
        'ptbxrestart
        '
        Me.ptbxrestart.BackgroundImage = My.Resources.Resources.R
        Me.ptbxrestart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ptbxrestart.Location = New System.Drawing.Point(104, 11)
        Me.ptbxrestart.Name = "ptbxrestart"
        Me.ptbxrestart.Size = New System.Drawing.Size(62, 59)
        Me.ptbxrestart.TabIndex = 16
        Me.ptbxrestart.TabStop = False
        '
        'ptbx_shudown
        '
        Me.ptbx_shudown.BackColor = System.Drawing.Color.Black
        Me.ptbx_shudown.BackgroundImage = CType(resources.GetObject("ptbx_shudown.BackgroundImage"), System.Drawing.Image)
        Me.ptbx_shudown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ptbx_shudown.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ptbx_shudown.Location = New System.Drawing.Point(27, 16)
        Me.ptbx_shudown.Name = "ptbx_shudown"
        Me.ptbx_shudown.Size = New System.Drawing.Size(62, 52)
        Me.ptbx_shudown.TabIndex = 15
        Me.ptbx_shudown.TabStop = False
        '
        'ptbxsettings
        '
        Me.ptbxsettings.BackColor = System.Drawing.Color.Transparent
        Me.ptbxsettings.BackgroundImage = CType(resources.GetObject("ptbxsettings.BackgroundImage"), System.Drawing.Image)
        Me.ptbxsettings.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ptbxsettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ptbxsettings.Location = New System.Drawing.Point(331, 9)
        Me.ptbxsettings.Name = "ptbxsettings"
        Me.ptbxsettings.Size = New System.Drawing.Size(30, 25)
        Me.ptbxsettings.TabIndex = 14
        Me.ptbxsettings.TabStop = False
        '
        'trleav
        '
        Me.trleav.Interval = 2000
        '
        'Easyshutdown
        '
        Me.Easyshutdown.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.Easyshutdown.Icon = CType(resources.GetObject("Easyshutdown.Icon"), System.Drawing.Icon)
        Me.Easyshutdown.Text = "Easyshutdown"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.DarkGray
        Me.Label5.Location = New System.Drawing.Point(367, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 16)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "X"
        '
        'sidebar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(392, 97)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.ptbxhibernet)
        Me.Controls.Add(Me.ptbxlogoff)
        Me.Controls.Add(Me.ptbxrestart)
        Me.Controls.Add(Me.ptbx_shudown)
        Me.Controls.Add(Me.ptbxsettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "sidebar"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "sidebar"
        CType(Me.ptbxhibernet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptbxlogoff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptbxrestart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptbx_shudown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptbxsettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents ptbxhibernet As System.Windows.Forms.PictureBox
    Private WithEvents ptbxlogoff As System.Windows.Forms.PictureBox
    Private WithEvents ptbxrestart As System.Windows.Forms.PictureBox
    Private WithEvents ptbx_shudown As System.Windows.Forms.PictureBox
    Private WithEvents ptbxsettings As System.Windows.Forms.PictureBox
    Friend WithEvents trleav As System.Windows.Forms.Timer
    Friend WithEvents Easyshutdown As System.Windows.Forms.NotifyIcon
    Private WithEvents Label5 As System.Windows.Forms.Label
End Class
