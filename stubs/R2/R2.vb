' Stand-in for the R2 gateway and the GARVABEX display modules behind it, which are devices that
' can't be had here. It is a plain console program, not the device: it listens on 127.0.0.1 port
' 5001 for the uploader, prints each frame it gets, answers WOW for the module ids on its command
' line, puts the picture together from its pages, asks once for the pages it dropped (--lose) and
' writes the screen a module would show to a .bmp file (--screen).
'
'   mono R2.exe [--lose 2,5] [--screen screen.bmp] id1 id2 ...
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module R2
    Dim ids As New List(Of String)
    Dim lose As New HashSet(Of Integer)
    Dim screen_file As String = "screen.bmp"
    Dim stream As NetworkStream

    'picture being received: background colour and pixels in RGB565
    Dim module_id As String
    Dim colour, width, height, x_pos, y_pos As Integer
    Dim pixels() As Integer
    Dim received As New HashSet(Of Integer)
    Dim display_asked, resend_asked As Boolean

    Sub Main(ByVal args() As String)
        Dim i As Integer = 0
        While i < args.Length
            If args(i) = "--lose" Then
                i += 1
                For Each page In args(i).Split(","c)
                    lose.Add(CInt(page))
                Next
            ElseIf args(i) = "--screen" Then
                i += 1
                screen_file = args(i)
            Else
                ids.Add(args(i))
            End If
            i += 1
        End While

        Dim listener As New TcpListener(IPAddress.Loopback, 5001)
        listener.Start()
        Console.WriteLine("R2 stand-in listening on 127.0.0.1 port 5001")
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Console.WriteLine("connected")
                stream = client.GetStream()
                receive()
                Console.WriteLine("disconnected")
            End Using
        Loop
    End Sub

    ' A frame runs from '#' to CR LF; neither appears raw inside one, as pages are escaped.
    Sub receive()
        Dim frame As New List(Of Byte)
        Dim buf(4095) As Byte
        Dim count As Integer
        Do
            Try
                count = stream.Read(buf, 0, buf.Length)
            Catch ex As IOException
                Exit Sub
            End Try
            If count = 0 Then Exit Sub
            For i = 0 To count - 1
                If buf(i) = &H23 Then
                    frame.Clear()
                    frame.Add(buf(i))
                ElseIf buf(i) = &HA Then
                    If frame.Count > 0 AndAlso frame(frame.Count - 1) = &HD Then
                        frame.RemoveAt(frame.Count - 1)
                        handle_frame(frame.ToArray())
                    End If
                    frame.Clear()
                ElseIf frame.Count > 0 Then
                    frame.Add(buf(i))
                End If
            Next
        Loop
    End Sub

    Sub handle_frame(ByVal bytes() As Byte)
        'split on '|': "#", dest, "web", cmd, data, crc (or "U" after a page's bytes)
        Dim fields As New List(Of Byte())
        Dim start As Integer = 0
        For i = 0 To bytes.Length - 1
            If bytes(i) = &H7C Then
                fields.Add(bytes.Skip(start).Take(i - start).ToArray())
                start = i + 1
            End If
        Next
        If fields.Count < 6 Then
            Console.WriteLine("malformed frame: " & Encoding.ASCII.GetString(bytes))
            Return
        End If
        Dim dest As String = Encoding.ASCII.GetString(fields(1))
        Dim cmd As String = Encoding.ASCII.GetString(fields(3))

        If Encoding.ASCII.GetString(fields(5)) = "U" Then
            Dim page() As Byte = unescape(fields(4))
            Console.WriteLine(dest & " " & cmd & " page of " & page.Length & " bytes")
            take_page(CInt(cmd.Substring(3)), page)
            Return
        End If

        Dim data As String = Encoding.ASCII.GetString(fields(4))
        Console.WriteLine(dest & " " & cmd & " " & data)
        Dim crc_text As String = Encoding.ASCII.GetString(fields(5))
        Dim expected As Integer = crc_of("|" & dest & "|" & Encoding.ASCII.GetString(fields(2)) & "|" & cmd & "|" & data & "|")
        Dim got As Integer
        If Not Integer.TryParse(crc_text, Globalization.NumberStyles.HexNumber, Nothing, got) OrElse got <> expected Then
            Console.WriteLine("  crc " & crc_text & " differs from " & expected.ToString("x4"))
        End If

        Select Case cmd
            Case "WOW"
                If dest = "ALL" Then
                    'each module answers on its own, a little apart
                    For Each id In ids
                        reply("|web|" & id & "|OW|0|")
                        Thread.Sleep(200)
                    Next
                End If
            Case "IMG0"
                Dim parts() As String = data.Split("^"c)
                module_id = dest
                colour = Convert.ToInt32(parts(0), 16)
                width = CInt(parts(1))
                height = CInt(parts(2))
                x_pos = CInt(parts(3))
                y_pos = CInt(parts(4))
                ReDim pixels(width * height - 1)
                received.Clear()
                display_asked = False
                resend_asked = False
            Case "IMG510"
                If pixels IsNot Nothing Then
                    display_asked = True
                    try_display()
                End If
            Case "IMG511"
                Console.WriteLine("send aborted, picture dropped")
                pixels = Nothing
        End Select
    End Sub

    ' Undoes Snd_Convert's escaping: 1B, then the byte Or 80.
    Function unescape(ByVal bytes() As Byte) As Byte()
        Dim out As New List(Of Byte)
        Dim i As Integer = 0
        While i < bytes.Length
            If bytes(i) = &H1B AndAlso i + 1 < bytes.Length Then
                out.Add(bytes(i + 1) And &H7F)
                i += 2
            Else
                out.Add(bytes(i))
                i += 1
            End If
        End While
        Return out.ToArray()
    End Function

    ' Page n holds 64 pixels in row order from pixel (n-1)*64, high byte first.
    Sub take_page(ByVal n As Integer, ByVal page() As Byte)
        If pixels Is Nothing Then Return
        If lose.Remove(n) Then
            Console.WriteLine("  page " & n & " lost")
            Return
        End If
        For p = 0 To 63
            Dim index As Integer = (n - 1) * 64 + p
            If index < 0 OrElse index >= pixels.Length OrElse p * 2 + 1 >= page.Length Then Exit For
            pixels(index) = (CInt(page(p * 2)) << 8) Or page(p * 2 + 1)
        Next
        received.Add(n)
        If display_asked Then try_display()
    End Sub

    Sub try_display()
        Dim missing As New List(Of Integer)
        For n = 1 To (pixels.Length + 63) \ 64
            If Not received.Contains(n) Then missing.Add(n)
        Next
        If missing.Count > 0 Then
            If Not resend_asked Then
                resend_asked = True
                reply("|web|" & module_id & "|IMG510|" & String.Join("^", missing) & "|")
            End If
            Return
        End If

        Using screen As New Bitmap(320, 240, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(screen)
                g.Clear(widen(colour))
            End Using
            For p = 0 To pixels.Length - 1
                Dim x As Integer = x_pos + p Mod width
                Dim y As Integer = y_pos + p \ width
                If x < 320 AndAlso y < 240 Then screen.SetPixel(x, y, widen(pixels(p)))
            Next
            screen.Save(screen_file, Imaging.ImageFormat.Bmp)
        End Using
        Console.WriteLine("screen written to " & Path.GetFullPath(screen_file))
        pixels = Nothing
    End Sub

    Function widen(ByVal rgb565 As Integer) As Color
        Dim r As Integer = (rgb565 >> 11) And 31
        Dim g As Integer = (rgb565 >> 5) And 63
        Dim b As Integer = rgb565 And 31
        Return Color.FromArgb((r << 3) Or (r >> 2), (g << 2) Or (g >> 4), (b << 3) Or (b >> 2))
    End Function

    Function crc_of(ByVal text As String) As Integer
        Dim crc As New crc_check
        crc.clr()
        Return crc.get_crc(Encoding.ASCII.GetBytes(text), 0, text.Length)
    End Function

    ' Sends "#" & body & crc & "|" CRLF in one write.
    Sub reply(ByVal body As String)
        Dim frame As String = "#" & body & crc_of(body).ToString("x4") & "|" & vbCrLf
        Console.WriteLine("-> " & frame.TrimEnd())
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(frame)
        stream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
