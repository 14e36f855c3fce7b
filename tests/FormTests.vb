Imports System.Reflection
Imports System.Threading

' Runs Form1 under the display (Xvfb) and presses its buttons as a user would.
Public Class FormTests
    ''' <summary>
    ''' Module id that Prepare puts in ListBox1; every frame the send tests expect carries it as the
    ''' destination.
    ''' </summary>
    Const OneModule As String = "0A1B2C3D"

    ''' <summary>
    ''' Accept blocks until the form's connection arrives, so it has to follow the Button4 click
    ''' that starts connecting; the caption turning to "Disconnect" shows the form took the
    ''' connection as made.
    ''' </summary>
    Private Shared Function ConnectedForm(ByVal r2 As R2Peer) As Form1
        Dim form As New Form1()
        form.Show()
        form.IPTB.Text = "127.0.0.1"
        form.Button4.PerformClick()
        r2.Accept()
        Assert.Equal("Disconnect", form.Button4.Text)
        Return form
    End Function

    ' The file and colour dialogs stand in the way, so the picture and background are set as
    ' Button1_Click and Button2_Click set them; the sliders and the module list are used as they are.
    Private Shared Sub Prepare(ByVal form As Form1, ByVal picture As Bitmap)
        ' Both private fields are written by reflection, and image_loaded is set to True, so the
        ' form treats the picture as loaded.
        GetType(Form1).GetField("bmp", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, picture)
        GetType(Form1).GetField("image_loaded", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, True)
        form.PictureBox2.Size = picture.Size
        ' A copy goes to the picture box, so the bitmap held in bmp is not shared with the
        ' control.
        form.PictureBox2.BackgroundImage = New Bitmap(picture)
        ' Red is the background colour; as RGB565 it is f800, the first field of the IMG0 header
        ' checked below.
        form.PictureBox1.BackColor = Color.Red
        ' TBx at 8 shows up as the x field of the header; the test expects 10 in the y field after
        ' TBy is moved to 230.
        Slide(form.TBx, 8)
        Slide(form.TBy, 230)
        form.ListBox1.Items.Add(OneModule)
        form.ListBox1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Setting Value raises ValueChanged but not Scroll, so the protected OnScroll is invoked to
    ''' run the handlers the form hooked to Scroll.
    ''' </summary>
    Private Shared Sub Slide(ByVal bar As TrackBar, ByVal value As Integer)
        bar.Value = value
        GetType(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {EventArgs.Empty})
    End Sub

    ' The first row in one grey, the rest in a darker one.
    Private Shared Function Picture(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim bmp As New Bitmap(width, height)
        For y = 0 To height - 1
            For x = 0 To width - 1
                bmp.SetPixel(x, y, If(y = 0, Color.FromArgb(&H80, &H80, &H80), Color.FromArgb(&H40, &H40, &H40)))
            Next
        Next
        Return bmp
    End Function

    Private Shared Function Repeat(ByVal text As String, ByVal count As Integer) As String
        Return String.Concat(Enumerable.Repeat(text, count))
    End Function

    <Fact>
    Public Sub Find_SendsWowToAllAndListsTheModulesThatAnswer()
        Using r2 As New R2Peer(), form As Form1 = ConnectedForm(r2)
            form.Button5.PerformClick()
            R2Peer.WaitFor(Function() r2.Frames().Count = 1)
            Assert.Equal("#|ALL|web|WOW|0|eb0e|", r2.Frames()(0))
            r2.Write("#|web|0A1B2C3D|OW|0|4e98|" & vbCrLf)
            ' The pause lets the two OW replies arrive as separate reads, and the list is expected
            ' in the order they came.
            Thread.Sleep(200)
            r2.Write("#|web|5E6F7A8B|OW|0|e760|" & vbCrLf)
            R2Peer.WaitFor(Function() form.ListBox1.Items.Count = 2)
            Assert.Equal({"0A1B2C3D", "5E6F7A8B"}, form.ListBox1.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub Send_SendsHeaderPixelPagesAndDisplayCommand()
        Using r2 As New R2Peer(), form As Form1 = ConnectedForm(r2)
            Prepare(form, Picture(10, 7))
            form.Button3.PerformClick()
            ' Button3 stays disabled while the send runs and comes back when it ends; WaitFor
            ' pumps messages so the form can finish.
            Assert.False(form.Button3.Enabled)
            R2Peer.WaitFor(Function() form.Button3.Enabled)

            ' RGB565 high byte first: grey 80 gives 84 10, grey 40 gives 42 08; red is f800.
            Dim light As String = ChrW(&H84) & ChrW(&H10), dark As String = ChrW(&H42) & ChrW(&H8)
            Dim frames As List(Of String) = r2.Frames()
            ' 10 by 7 gives 70 pixels; at 64 pixels a page that is pages 1 and 2 (64 + 6), plus
            ' the IMG0 header and the IMG510 display command, four frames.
            Assert.Equal(4, frames.Count)
            Assert.StartsWith("#|0A1B2C3D|web|IMG0|f800^10^7^8^10|", frames(0))
            ' Page 1 holds the 10 light pixels of row 0, then 54 dark ones from the following
            ' rows.
            Assert.Equal("#|0A1B2C3D|web|IMG1|" & Repeat(light, 10) & Repeat(dark, 54) & "|U|", frames(1))
            ' Page 2 starts with the last 6 pixels; what follows them in the frame is not checked.
            Assert.StartsWith("#|0A1B2C3D|web|IMG2|" & Repeat(dark, 6), frames(2))
            ' The count sent is pages + 1, as the frames IMG0 to IMG2 are three.
            Assert.StartsWith("#|0A1B2C3D|web|IMG510|3|", frames(3))
            Assert.False(form.Button6.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Send_WithoutPictureSaysNoImageLoaded()
        Using r2 As New R2Peer(), form As Form1 = ConnectedForm(r2)
            form.ListBox1.Items.Add(OneModule)
            form.ListBox1.SelectedIndex = 0
            Dim message As String = Nothing
            ' The message box is modal: a timer running inside it reads its text and closes it.
            Dim closer As New Windows.Forms.Timer With {.Interval = 300}
            AddHandler closer.Tick,
                Sub()
                    For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If open IsNot form Then
                            ' PerformClick below returns only once the box is closed, so the
                            ' message text is taken from the box's private msgbox_text field
                            ' inside the tick.
                            message = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(open)
                            open.Close()
                        End If
                    Next
                End Sub
            closer.Start()
            form.Button3.PerformClick()
            closer.Stop()
            Assert.Equal("NO IMAGE LOADED!", message)
            Assert.True(form.Button1.Enabled)
            Assert.Empty(r2.Frames())
        End Using
    End Sub

    <Fact>
    Public Sub Abort_SendsImg511AndGivesTheButtonsBack()
        Using r2 As New R2Peer(), form As Form1 = ConnectedForm(r2)
            ' 100 by 60 is 6000 pixels, 94 pages, so the send is still running when Button6 is
            ' clicked after the second frame.
            Prepare(form, Picture(100, 60))
            form.Button3.PerformClick()
            R2Peer.WaitFor(Function() r2.Frames().Count >= 2)
            form.Button6.PerformClick()
            R2Peer.WaitFor(Function() r2.Frames().Last().StartsWith("#|0A1B2C3D|web|IMG511|0|"))
            Assert.True(form.Button3.Enabled)
            Assert.False(form.Button6.Enabled)
            ' After the abort, no display command may follow.
            Assert.DoesNotContain(r2.Frames(), Function(frame) frame.Contains("|IMG510|"))
        End Using
    End Sub

    <Fact>
    Public Sub Changevar_WithChange2_SetsAck()
        ' change and ack are shared fields, so this test leaves them in the state it sets.
        Form1.change = 2
        Form1.ack = False
        Form1.changevar()
        Assert.True(Form1.ack)
        Assert.Equal(0, Form1.change)
    End Sub
End Class
