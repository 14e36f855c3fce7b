<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.pgb1 = New System.Windows.Forms.ProgressBar()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.pxlbl = New System.Windows.Forms.Label()
        Me.TBx = New System.Windows.Forms.TrackBar()
        Me.TBy = New System.Windows.Forms.TrackBar()
        Me.hlbl = New System.Windows.Forms.Label()
        Me.Wlbl = New System.Windows.Forms.Label()
        Me.xposlbl = New System.Windows.Forms.Label()
        Me.yposlbl = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.IPTB = New System.Windows.Forms.TextBox()
        Me.IP = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timerm = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TBx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TBy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Black
        Me.PictureBox1.Location = New System.Drawing.Point(154, 109)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(320, 240)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.ForeColor = System.Drawing.Color.Gray
        Me.Button1.Location = New System.Drawing.Point(15, 12)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 35)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Load Picture"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "bitmap files(*.bmp)|*.bmp"
        '
        'Button2
        '
        Me.Button2.ForeColor = System.Drawing.Color.Gray
        Me.Button2.Location = New System.Drawing.Point(15, 61)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 35)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Background color"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'pgb1
        '
        Me.pgb1.ForeColor = System.Drawing.Color.Gray
        Me.pgb1.Location = New System.Drawing.Point(154, 409)
        Me.pgb1.Name = "pgb1"
        Me.pgb1.Size = New System.Drawing.Size(320, 23)
        Me.pgb1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgb1.TabIndex = 4
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Black
        Me.PictureBox2.Location = New System.Drawing.Point(154, 109)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(181, 146)
        Me.PictureBox2.TabIndex = 5
        Me.PictureBox2.TabStop = False
        '
        'pxlbl
        '
        Me.pxlbl.AutoSize = True
        Me.pxlbl.ForeColor = System.Drawing.Color.White
        Me.pxlbl.Location = New System.Drawing.Point(12, 109)
        Me.pxlbl.Name = "pxlbl"
        Me.pxlbl.Size = New System.Drawing.Size(37, 13)
        Me.pxlbl.TabIndex = 6
        Me.pxlbl.Text = "Pixels:"
        '
        'TBx
        '
        Me.TBx.LargeChange = 20
        Me.TBx.Location = New System.Drawing.Point(154, 61)
        Me.TBx.Maximum = 320
        Me.TBx.Name = "TBx"
        Me.TBx.Size = New System.Drawing.Size(320, 42)
        Me.TBx.TabIndex = 7
        Me.TBx.TickFrequency = 20
        '
        'TBy
        '
        Me.TBy.LargeChange = 20
        Me.TBy.Location = New System.Drawing.Point(106, 109)
        Me.TBy.Maximum = 240
        Me.TBy.Name = "TBy"
        Me.TBy.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TBy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TBy.Size = New System.Drawing.Size(42, 240)
        Me.TBy.TabIndex = 8
        Me.TBy.TickFrequency = 20
        Me.TBy.Value = 240
        '
        'hlbl
        '
        Me.hlbl.AutoSize = True
        Me.hlbl.ForeColor = System.Drawing.Color.White
        Me.hlbl.Location = New System.Drawing.Point(12, 163)
        Me.hlbl.Name = "hlbl"
        Me.hlbl.Size = New System.Drawing.Size(41, 13)
        Me.hlbl.TabIndex = 9
        Me.hlbl.Text = "Height:"
        '
        'Wlbl
        '
        Me.Wlbl.AutoSize = True
        Me.Wlbl.ForeColor = System.Drawing.Color.White
        Me.Wlbl.Location = New System.Drawing.Point(12, 141)
        Me.Wlbl.Name = "Wlbl"
        Me.Wlbl.Size = New System.Drawing.Size(38, 13)
        Me.Wlbl.TabIndex = 10
        Me.Wlbl.Text = "Width:"
        '
        'xposlbl
        '
        Me.xposlbl.AutoSize = True
        Me.xposlbl.ForeColor = System.Drawing.Color.White
        Me.xposlbl.Location = New System.Drawing.Point(12, 205)
        Me.xposlbl.Name = "xposlbl"
        Me.xposlbl.Size = New System.Drawing.Size(59, 13)
        Me.xposlbl.TabIndex = 11
        Me.xposlbl.Text = "X-position: "
        '
        'yposlbl
        '
        Me.yposlbl.AutoSize = True
        Me.yposlbl.ForeColor = System.Drawing.Color.White
        Me.yposlbl.Location = New System.Drawing.Point(12, 227)
        Me.yposlbl.Name = "yposlbl"
        Me.yposlbl.Size = New System.Drawing.Size(53, 13)
        Me.yposlbl.TabIndex = 12
        Me.yposlbl.Text = "Y-position"
        '
        'Button3
        '
        Me.Button3.Enabled = False
        Me.Button3.ForeColor = System.Drawing.Color.Gray
        Me.Button3.Location = New System.Drawing.Point(618, 366)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(111, 23)
        Me.Button3.TabIndex = 13
        Me.Button3.Text = "SEND"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'IPTB
        '
        Me.IPTB.Location = New System.Drawing.Point(618, 41)
        Me.IPTB.Name = "IPTB"
        Me.IPTB.Size = New System.Drawing.Size(111, 20)
        Me.IPTB.TabIndex = 14
        Me.IPTB.Text = "192.168.0.191"
        '
        'IP
        '
        Me.IP.AutoSize = True
        Me.IP.ForeColor = System.Drawing.Color.White
        Me.IP.Location = New System.Drawing.Point(535, 44)
        Me.IP.Name = "IP"
        Me.IP.Size = New System.Drawing.Size(77, 13)
        Me.IP.TabIndex = 15
        Me.IP.Text = "IP-address R2:"
        '
        'Button4
        '
        Me.Button4.ForeColor = System.Drawing.Color.Gray
        Me.Button4.Location = New System.Drawing.Point(618, 73)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(111, 23)
        Me.Button4.TabIndex = 16
        Me.Button4.Text = "CONNECT R2"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Enabled = False
        Me.Button5.ForeColor = System.Drawing.Color.Gray
        Me.Button5.Location = New System.Drawing.Point(618, 121)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(111, 23)
        Me.Button5.TabIndex = 17
        Me.Button5.Text = "FIND GARVABEX"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(618, 150)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(111, 147)
        Me.ListBox1.TabIndex = 18
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(529, 205)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Select GARVABEX"
        '
        'Timerm
        '
        Me.Timerm.AutoSize = True
        Me.Timerm.ForeColor = System.Drawing.Color.White
        Me.Timerm.Location = New System.Drawing.Point(151, 376)
        Me.Timerm.Name = "Timerm"
        Me.Timerm.Size = New System.Drawing.Size(0, 13)
        Me.Timerm.TabIndex = 20
        '
        'Button6
        '
        Me.Button6.Enabled = False
        Me.Button6.ForeColor = System.Drawing.Color.Gray
        Me.Button6.Location = New System.Drawing.Point(618, 395)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(111, 23)
        Me.Button6.TabIndex = 21
        Me.Button6.Text = "ABORT"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(765, 444)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Timerm)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.IP)
        Me.Controls.Add(Me.IPTB)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.yposlbl)
        Me.Controls.Add(Me.xposlbl)
        Me.Controls.Add(Me.Wlbl)
        Me.Controls.Add(Me.hlbl)
        Me.Controls.Add(Me.TBy)
        Me.Controls.Add(Me.TBx)
        Me.Controls.Add(Me.pxlbl)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.pgb1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRALALIN GARVABEX Image Uploader"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TBx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TBy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents pgb1 As System.Windows.Forms.ProgressBar
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents pxlbl As System.Windows.Forms.Label
    Friend WithEvents TBx As System.Windows.Forms.TrackBar
    Friend WithEvents TBy As System.Windows.Forms.TrackBar
    Friend WithEvents hlbl As System.Windows.Forms.Label
    Friend WithEvents Wlbl As System.Windows.Forms.Label
    Friend WithEvents xposlbl As System.Windows.Forms.Label
    Friend WithEvents yposlbl As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents IPTB As System.Windows.Forms.TextBox
    Friend WithEvents IP As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timerm As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button

End Class
