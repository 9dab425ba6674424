<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTransfer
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
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblReceiveCount = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.TimerMain = New System.Windows.Forms.Timer(Me.components)
        Me.Pops1 = New nsoftware.IPWorksSSL.Pops(Me.components)
        Me.TimerSend = New System.Windows.Forms.Timer(Me.components)
        Me.Zip1 = New nsoftware.IPWorksZip.Zip(Me.components)
        Me.Mime2 = New nsoftware.IPWorks.Mime(Me.components)
        Me.TimerRecv = New System.Windows.Forms.Timer(Me.components)
        Me.TimerLinkURL = New System.Windows.Forms.Timer(Me.components)
        Me.TimerAPIURL = New System.Windows.Forms.Timer(Me.components)
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(57, 30)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(84, 16)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Data Count"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.PeachPuff
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.lblReceiveCount)
        Me.Panel3.Controls.Add(Me.Label15)
        Me.Panel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(53, 39)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(463, 100)
        Me.Panel3.TabIndex = 4
        '
        'lblReceiveCount
        '
        Me.lblReceiveCount.AutoSize = True
        Me.lblReceiveCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReceiveCount.Location = New System.Drawing.Point(214, 22)
        Me.lblReceiveCount.Name = "lblReceiveCount"
        Me.lblReceiveCount.Size = New System.Drawing.Size(39, 42)
        Me.lblReceiveCount.TabIndex = 5
        Me.lblReceiveCount.Text = "0"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(45, 34)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(110, 16)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Total Received : "
        '
        'btn3
        '
        Me.btn3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn3.Location = New System.Drawing.Point(219, 156)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(88, 23)
        Me.btn3.TabIndex = 8
        Me.btn3.Text = "Close"
        Me.btn3.UseVisualStyleBackColor = True
        '
        'TimerMain
        '
        '
        'Pops1
        '
        Me.Pops1.About = "IP*Works! SSL V8 [Build 3120]"
        '
        'TimerSend
        '
        '
        'Zip1
        '
        Me.Zip1.About = "IP*Works! ZIP V8 [Build 3309]"
        '
        'Mime2
        '
        '
        'TimerRecv
        '
        '
        'TimerLinkURL
        '
        '
        'TimerAPIURL
        '
        '
        'FrmTransfer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Bisque
        Me.CancelButton = Me.btn3
        Me.ClientSize = New System.Drawing.Size(0, 0)
        Me.Controls.Add(Me.btn3)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Name = "FrmTransfer"
        Me.Opacity = 0R
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents lblReceiveCount As System.Windows.Forms.Label
    Friend WithEvents TimerMain As System.Windows.Forms.Timer
    Friend WithEvents Pops1 As nsoftware.IPWorksSSL.Pops
    Friend WithEvents TimerSend As System.Windows.Forms.Timer
    Friend WithEvents Ftps1 As nsoftware.IPWorksSSL.Ftps
    Friend WithEvents Zip1 As nsoftware.IPWorksZip.Zip
    Friend WithEvents Mime2 As nsoftware.IPWorks.Mime
    Friend WithEvents TimerRecv As System.Windows.Forms.Timer
    Friend WithEvents TimerLinkURL As System.Windows.Forms.Timer
    Friend WithEvents TimerAPIURL As System.Windows.Forms.Timer
End Class
