Imports System.ComponentModel
Imports System.Threading

Public Class Form1
    Public Shared GARVABEX_array(200) As String
    Public Shared change As Integer = 0
    Public Shared ack As Boolean = False
    Public Shared resend_received = False
    Public Shared send_array(500)() As Byte
    Public Shared pages As Integer = 0


    Dim WithEvents var As New Variable_changed   'voor de thread "change" handler
    Dim maxpixels As Integer = 63 * 500   '64 pixels per page (one packet per 128 bytes, a page is 16 pixels High and 64 wide.) The full screen (320x240/16=4800 pages)

    Dim messages As Integer = 0

    'image to be Sent
    Dim bmp As Bitmap

    'Communications object for Socket object
    Dim R2_connection As New socket_connection

    'target R2
    Public Shared destination As String

    Dim image_loaded As Boolean = False

    'Abort button status
    Dim abort As Boolean = False

    ' background worker that sends the image
    Dim WithEvents thrd As BackgroundWorker

#Region "Form events: closing/opening/loading (no buttons)"


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        'Allocate memory for image array
        ' Rows 0 to 500, each of 257 bytes; a page uses only the first 128.
        For i = 0 To 500
            ReDim send_array(i)(256)
        Next i
    End Sub

#End Region

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'load image
        Dim pixels, last_x, last_y As Integer
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If bmp IsNot Nothing Then bmp.Dispose()
            bmp = Bitmap.FromFile(OpenFileDialog1.FileName)
            pixels = bmp.Width * bmp.Height
            pxlbl.Text = "Pixels: " & pixels.ToString
            hlbl.Text = "Height: " & bmp.Height.ToString
            Wlbl.Text = "Width: " & bmp.Width.ToString
            ' Set control locations to initial values.
            PictureBox2.Left = PictureBox1.Left
            PictureBox2.Top = PictureBox1.Top
            xposlbl.Text = "X-position: " & (PictureBox2.Bounds.Left - PictureBox1.Bounds.Left).ToString
            yposlbl.Text = "Y-position: " & (PictureBox2.Bounds.Top - PictureBox1.Bounds.Top).ToString
            ' Puts the sliders back to match the top-left placement set above.
            TBy.Value = 240
            TBx.Value = 0
            ' maxpixels limits the page count to about 31500 / 64 = 493, so send_array(i + 1)
            ' stays within its 501 rows.
            If bmp.Height <= 240 And bmp.Width <= 320 And pixels < maxpixels Then
                PictureBox2.Height = bmp.Height
                PictureBox2.Width = bmp.Width
                ' The preview paints a copy, as the send thread reads bmp itself.
                PictureBox2.BackgroundImage = New Bitmap(bmp)
                image_loaded = True
            Else
                image_loaded = False
                MsgBox("Image to large" & vbNewLine & "Max X-size:" & "320" & vbNewLine & "max Y-size:" & "240" & vbNewLine & "max total size: " & "31500" & " pixels")
            End If
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' color dialog 
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            PictureBox1.BackColor = ColorDialog1.Color
        End If
    End Sub

    Private Sub TBx_Scroll(sender As Object, e As EventArgs) Handles TBx.Scroll
        ' Moves only while the image still fits inside the panel; otherwise the position stays as
        ' it was.
        If (TBx.Value + PictureBox2.Width) < PictureBox1.Width Then
            PictureBox2.Left = PictureBox1.Bounds.Left + TBx.Value
            xposlbl.Text = "X-position: " & (PictureBox2.Bounds.Left - PictureBox1.Bounds.Left).ToString
        End If
    End Sub

    Private Sub TBy_Scroll(sender As Object, e As EventArgs) Handles TBy.Scroll
        ' The vertical slider reads 240 at the top, so the offset from the panel top is 240 minus
        ' its value.
        If (240 - TBy.Value + PictureBox2.Height) < PictureBox1.Height Then
            PictureBox2.Top = PictureBox1.Bounds.Top + (240 - TBy.Value)
            yposlbl.Text = "Y-position: " & (PictureBox2.Bounds.Top - PictureBox1.Bounds.Top).ToString
        End If
    End Sub

    'button SEND
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If image_loaded = True Then
            If ListBox1.SelectedIndex > -1 Then
                abort = False 'allow continuing
                ' One progress step per full 64-pixel page, matching SetPGB(i) in send.
                pgb1.Maximum = PictureBox2.Height * PictureBox2.Width / 64
                Button1.Enabled = False
                Button2.Enabled = False
                Button3.Enabled = False
                Button4.Enabled = False
                Button5.Enabled = False
                Button6.Enabled = True

                destination = ListBox1.SelectedItem.ToString

                ' A fresh worker is made for each send. Assigning it to the WithEvents field hooks
                ' send and the completion handler to it.
                thrd = New BackgroundWorker()   'new thread   
                thrd.RunWorkerAsync()

            Else
                MsgBox("Please select GARVABEX address")
            End If
        Else
            MsgBox("NO IMAGE LOADED!")
        End If
    End Sub


#Region "callbacks for thrd(backgroundworker)"
    Dim tick_counter As Integer = 0

    Delegate Sub SetTextCallback(ByVal text As String)
    Private Sub SetText(ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Timerm.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            ' Invoke blocks the worker until the UI thread has set the label.
            Me.Invoke(d, New Object() {[text]})
        Else
            Timerm.Text = [text]
        End If
    End Sub


    'progress bar callback for thread running
    Delegate Sub SetPGBCallback(ByVal Value As Integer)
    Private Sub SetPGB([value] As Integer)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If pgb1.InvokeRequired Then
            Dim d As New SetPGBCallback(AddressOf SetPGB)
            Me.Invoke(d, New Object() {[value]})
        Else
            pgb1.Value = [value]
        End If
    End Sub


    'function called when finished
    Private Sub thrd_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles thrd.RunWorkerCompleted
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Button5.Enabled = True
        Button6.Enabled = False
        If e.Error Is Nothing Then
            pgb1.Value = pgb1.Maximum
        Else
            MsgBox(e.Error.Message)
        End If
    End Sub

#End Region

#Region "Send data"
    ' transmission thread actual send function
    Private Sub send(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles thrd.DoWork
        Dim i, j As Integer
        Dim green, red, blue As Byte
        Dim r As Integer
        Dim convert_bytes() As Byte
        Dim output_string As String
        Dim output_int As Integer
        Dim color As Color

        ' set text to the estimated remaining time
        SetText("Remaining Time: " & Math.Round(pgb1.Maximum * 0.12).ToString & " seconds")
        'Reset flag that R2 sends resend_request
        resend_received = False

        i = 0
        j = 0

        'send screen size and position command (image)
        color = PictureBox1.BackColor
        ' Keeps 5 bits of red, 6 of green and 5 of blue.
        red = color.R >> 3
        green = color.G >> 2
        blue = color.B >> 3
        ' Packs red, green and blue as 5-6-5 bits. White gives 31 + 63*32 + 31*2048 = 65535, sent
        ' as "ffff". The loop below pads to four hex digits, so black is "0000".
        output_int = blue + (green * 32) + (red * 32 * 64)
        output_string = Hex(output_int).ToLower
        ' fill with 0's
        Do While (output_string.Length < 4)
            output_string = "0" & output_string
        Loop
        R2_connection.send(output_string & "^" & PictureBox2.Width.ToString & "^" & PictureBox2.Height.ToString & "^" & (PictureBox2.Bounds.Left - PictureBox1.Bounds.Left).ToString & "^" & (PictureBox2.Bounds.Top - PictureBox1.Bounds.Top).ToString, destination, "IMG0")
        ' Gives the header time before the pixel packets follow.
        Thread.Sleep(300)   'allow time to 
        For r = 0 To bmp.Height - 1
            For c = 0 To bmp.Width - 1
                ' Checked once per pixel. Abort sends IMG511 and returns before the display
                ' command, and RunWorkerCompleted still re-enables the buttons.
                If abort = True Then    'abort button pushed
                    R2_connection.send("0", destination, "IMG511")
                    Exit Sub
                End If
                color = bmp.GetPixel(c, r)
                red = color.R >> 3
                green = color.G >> 2
                blue = color.B >> 3
                'convert rgb565 & fill the array sendbytes
                output_int = blue + (green * 32) + (red * 32 * 64)

                ' High byte first: five red bits, then the top three green bits. With red = 31 and
                ' green = 63 this is 248 + 7 = 255.
                send_array(i + 1)(j * 2) = (red << 3) + (green >> 3)
                ' Low byte: the low three green bits, then five blue bits. green is a Byte, so
                ' green << 5 drops its upper bits, and 224 + 31 still fits in a Byte.
                send_array(i + 1)((j * 2) + 1) = ((green << 5) + blue)
                ' A page is 64 pixels (128 bytes) taken in row order, so one page can span image
                ' rows. Pages are tagged IMG1, IMG2, ..., while IMG0 carries the header, IMG510
                ' the display command and IMG511 the abort.
                If j = 63 Then  'send 128 bytes of RGB565 data
                    j = 0
                    convert_bytes = Snd_Convert.Convert(send_array(i + 1), 128, False)
                    R2_connection.SendBin(convert_bytes, destination, "IMG" & (i + 1).ToString)
                    ' set text to the estimated remaining time
                    SetText("Remaining Time: " & Math.Round((pgb1.Maximum - i) * 0.125).ToString & " seconds")
                    ack = False
                    i += 1
                    SetPGB(i)
                Else
                    j += 1 'j<=63
                End If
            Next
        Next
        'send remaining data
        If j > 0 Then
            ' Sends the pixels left over after the last full page.
            convert_bytes = Snd_Convert.Convert(send_array(i + 1), (j * 2) - 1, False)
            R2_connection.SendBin(convert_bytes, destination, "IMG" & (i + 1).ToString)
            j = 0
            i += 1
        End If
        Thread.Sleep(250)

        'pages integer contains number pages to be displayed
        pages = i + 1
        ' send command to R2 to display new image.
        R2_connection.send(pages, destination, "IMG510")
        ' DoWork ends only after this pause, so the buttons come back about 3 s after the display
        ' command.
        Thread.Sleep(3000)
        'change status to finished
        SetText("Done")
    End Sub
#End Region


    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        'Button  Connect-disconnect
        ' initialise socket connection; listening ports etc..
        R2_connection.init(IPTB.Text)
        'remove items from listbox (garvabex address's)
        ListBox1.Items.Clear()
        Array.Clear(GARVABEX_array, 0, 199)

        If IPTB.Enabled Then

            ' button "connect" on screen
            If R2_connection.connect = True Then
                Button4.Text = "Disconnect"
                Button5.Enabled = True
                IPTB.Enabled = False
            End If
        Else
            ' button "disconnect" on screen
            R2_connection.disconnect()
            Button4.Text = "Connect"
            Button5.Enabled = False
            IPTB.Enabled = True
        End If
    End Sub


    'button find garvabex
    Dim wait_sec As Integer = 3

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        '       sends WOW message  from R2 to  LIVE:.cmd."SendText odersending R2","ALL","WOW"
        'start timer1 (3 seconds)
        R2_connection.send("0", "ALL", "WOW")
        Timer1.Start()
        'fill progressbar
        pgb1.Maximum = wait_sec * 10
        pgb1.Value = 0
        tick_counter = 0
    End Sub

    Public Shared Sub changevar()
        ' Moves the value by one so it differs on every call, never rising above 1000.
        If Form1.var.Variable < 1000 Then
            Form1.var.Variable += 1
        Else
            Form1.var.Variable -= 1
        End If
    End Sub

    Private Sub VariableChanged(ByVal NewValue As Integer) Handles var.VariableChanged
        ' change = 2 marks an acknowledgement; change = 1 only clears the flag.
        If change = 1 Then
            change = 0
        ElseIf change = 2 Then
            change = 0
            ack = True
        End If
    End Sub

#Region "Timer1 functions and listbox (on select handling  )"
    'timer1 for searching etc...
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim i As Integer
        'continue filling progressbar
        tick_counter += 1
        pgb1.Value = tick_counter
        ' stop timer and send message again after wait_sec seconds
        If tick_counter = 10 * wait_sec Then
            R2_connection.send("0", "ALL", "WOW")
            Timer1.Stop()
        End If

        'refresh listbox
        i = 0
        ListBox1.Items.Clear()
        ' Stops at the first empty entry, so found addresses must fill GARVABEX_array from index 0
        ' without gaps.
        Do While (GARVABEX_array(i) <> Nothing) And i < 199
            ListBox1.Items.Add(GARVABEX_array(i))
            i += 1
        Loop
        Me.Refresh()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        'button send  
        Button3.Enabled = True
        Timer1.Stop()

    End Sub
#End Region


    ' button abort
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        abort = True
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
        Button4.Enabled = True
        Button5.Enabled = True
        Button6.Enabled = False
    End Sub
End Class
