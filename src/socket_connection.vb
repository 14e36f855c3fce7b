Imports System.Net.Sockets
Imports System.Text
Imports System.IO

Public Class socket_connection
    Private socketclient As TcpClient
    Private address As String
    Private Connectionstatus As Boolean = True 'connection 
    Private rcvbuf1, rcvbuf2 As String
    Private rcvbuffpointer As Integer = 1
    Private start_received As Boolean = False
    Public Sub init(ByVal ip As String)
        address = ip
    End Sub


    ''' <summary>
    ''' Returns True only once port 5001 is open. A host missing the 1000 ms ping is never tried
    ''' over TCP, and any exception returns False.
    ''' </summary>
    Public Function connect()
        '
        'This sub acts as a client, connecting to the specified Server.
        '
        socketclient = New TcpClient

        Try
            If My.Computer.Network.Ping(address, 1000) = False Then
                MsgBox("CONNECTION FAILED")
                socketclient.Close()
                Return (False)
            End If
            ' Blocks the caller until connected or thrown.
            socketclient.Connect(address, 5001)

            'Script will not continue until connected. Infinite loop and other features of TcpClient.Connect() would come in handy. These are:
            'TcpClient.BeginConnect()
            'TcpClient.ConnectAsync()
            'TcpClient.EndConnect()

            Dim connection As UserConnection = New UserConnection(socketclient)
            connection.Name = address

            AddHandler connection.LineReceived, AddressOf OnLineReceived

            'async receive the data, new line, so the program is not stuck waiting for data.

            Return (True)

        Catch ex As Exception
            socketclient.Close()
            Return (False)
        End Try
    End Function

    Public Sub disconnect()
        socketclient.Close()
    End Sub


    Public Sub send(ByVal data As String, ByVal dest As String, ByVal cmd As String)

        Dim Result As Integer
        Dim Text As String
        ' Fields are split on '|', so dest, cmd and data must not contain one.
        Dim data1 As String = "|" & dest & "|web|" & cmd & "|" & data & "|"

        Dim crc As New crc_check
        crc.clr()
        ' The checksum covers the first '|' through the '|' after data, not the leading '#'.
        Result = crc.get_crc(StrToByteArray(data1), 0, data1.Length)
        ' Lowercase hex padded to at least four digits, so 3A becomes "003a", giving
        ' "#|dest|web|cmd|data|003a|" plus CRLF.
        Text = Result.ToString("X").ToLower()
        While Text.Length() < 4
            Text = "0" & Text
        End While
        data1 = "#" & data1 & Text & "|" & vbCrLf

        Try
            Dim byttestosend() As Byte = System.Text.Encoding.ASCII.GetBytes(data1)
            socketclient.GetStream.Write(byttestosend, 0, byttestosend.Length)

        Catch ex As Exception
            MsgBox("connection failed")
        End Try
    End Sub

    Public Sub SendBin(ByVal data() As Byte, ByVal dest As String, ByVal cmd As String)

        Dim Result As Integer
        Dim Text, end_caracter As String


        ' The frame is "#|dest|web|cmd|", then the raw bytes, then "|U|" and CRLF. The bytes go
        ' out unescaped, so pass them through Snd_Convert.Convert first.
        Dim data1 As String = "#|" & dest & "|web|" & cmd & "|"
        Dim crc As New crc_check
        crc.clr()
        crc.get_crc(StrToByteArray(data1), 0, data1.Length)
        crc.get_crc(data, 0, data.Length)
        Result = crc.get_crc(StrToByteArray("|"), 0, 1)

        Text = Result.ToString("X").ToLower()
        While Text.Length() < 4
            Text = "0" & Text
        End While
        end_caracter = "|U|" & vbCrLf

        Try
            Dim byttestosend() As Byte = System.Text.Encoding.ASCII.GetBytes(data1)
            socketclient.GetStream.Write(byttestosend, 0, byttestosend.Length)
            socketclient.GetStream.Write(data, 0, data.Length)
            byttestosend = System.Text.Encoding.ASCII.GetBytes(end_caracter)
            socketclient.GetStream.Write(byttestosend, 0, byttestosend.Length)
            ' Pauses in proportion to payload size: 256 bytes wait 20 + 166.4, rounded to 186 ms.
            System.Threading.Thread.Sleep(CInt(20 + (data.Length * 0.65)))
        Catch ex As Exception
            MsgBox("connection failed")
            Connectionstatus = False
        End Try
    End Sub

    Shared Function StrToByteArray(ByVal str As String) As Byte()
        Dim encoding As New System.Text.ASCIIEncoding()
        Return encoding.GetBytes(str)
    End Function


    ''' <summary>
    ''' Frames may arrive split across reads. Text before '#' is dropped, a frame runs from '#' to
    ''' CR, and two buffers alternate as frames end.
    ''' </summary>
    Private Sub OnLineReceived(ByVal sender As UserConnection, ByVal data As String)
        'Add the line passed in by client to the buffer
        Dim stri() As String
        Dim EOL_received As Boolean
        Dim convert_bytes() As Byte
        EOL_received = False
        While data.Length > 0
            If start_received = False Then
                If data(0) = "#" Then
                    start_received = True
                    If rcvbuffpointer = 1 Then
                        rcvbuf1 = rcvbuf1 & data(0)
                    Else
                        rcvbuf2 = rcvbuf2 & data(0)

                    End If
                End If
                data = data.Substring(1)
            Else

                ' The CR is not consumed here; with start_received False the next pass drops it as
                ' text outside a frame.
                If data(0) = vbCr Then
                    start_received = False
                    If rcvbuffpointer = 1 Then
                        ' A frame containing "VU" is discarded and the same buffer refilled.
                        If rcvbuf1.Contains("VU") = True Then
                            'now a duplicated we feel 
                            rcvbuf1 = ""
                        Else
                            ' Switching clears the other buffer, so when several frames end in one
                            ' read only the last is parsed.
                            rcvbuffpointer = 2
                            rcvbuf2 = ""
                            EOL_received = True
                        End If
                    Else
                        If rcvbuf2.Contains("VU") = True Then
                            'now a duplicated we feel 
                            rcvbuf2 = ""
                        Else
                            rcvbuffpointer = 1
                            rcvbuf1 = ""
                            EOL_received = True
                        End If
                    End If

                Else
                    If rcvbuffpointer = 1 Then
                        rcvbuf1 = rcvbuf1 & data(0)
                        data = data.Substring(1)
                    Else
                        rcvbuf2 = rcvbuf2 & data(0)
                        data = data.Substring(1)
                    End If
                End If
            End If

        End While

        If EOL_received = True Then
            ' The finished frame is in the buffer not being filled.
            If rcvbuffpointer = 1 Then
                ' Index 0 holds "#", so stri(2) is the sender field and stri(3) the command, in
                ' the order send writes them.
                stri = rcvbuf2.Split("|"c)
                rcvbuf2 = ""
            Else
                stri = rcvbuf1.Split("|"c)
                rcvbuf1 = ""
            End If
            If stri.Length > 3 AndAlso stri(3) = "OW" Then  'presence of device is know. 
                Dim count As Integer = 0
                If stri(2).Length = 8 Then
                    If Array.IndexOf(Form1.GARVABEX_array, stri(2)) < 0 Then
                        ' A String compared with Nothing counts as empty, so empty slots are free
                        ' too; a new id is dropped when the array is full.
                        While count < Form1.GARVABEX_array.Length AndAlso Form1.GARVABEX_array(count) <> Nothing
                            count = count + 1
                        End While
                        If count < Form1.GARVABEX_array.Length Then
                            Form1.GARVABEX_array(count) = stri(2)
                        End If
                    End If
                End If
            End If
            If stri.Length > 4 AndAlso stri(3) = "IMG510" Then   'Now the first snapshot is available on module, start upload
                Dim stri1() As String = stri(4).Split("^")
                ' Later IMG510 frames are ignored while resend_received stays True.
                If Form1.resend_received = False Then
                    Form1.resend_received = True
                    ' This runs on the read callback, which starts the next read only after the
                    ' handler returns, so these waits also pause receiving.
                    System.Threading.Thread.Sleep(400)
                    For loopvar = 0 To stri1.Length - 1
                        Dim chunk As Integer
                        ' Entries that are not numbers or fall outside Form1.send_array are
                        ' skipped.
                        If Integer.TryParse(stri1(loopvar), chunk) AndAlso chunk >= 0 AndAlso chunk < Form1.send_array.Length Then
                            convert_bytes = Snd_Convert.Convert(Form1.send_array(chunk), 128, False)
                            ' The command reuses the received text, so "07" goes out as "IMG07".
                            SendBin(convert_bytes, Form1.destination, "IMG" & stri1(loopvar))
                            System.Threading.Thread.Sleep(220)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

End Class


Public Class UserConnection

    Public Delegate Sub LineReceivedEventHandler(ByVal sender As UserConnection, ByVal Data As String)
    Public Event LineReceived As LineReceivedEventHandler

    'Start reading from the network stream (client.GetStream) using an Asynchronous 
    'callback function - StreamReceiver.
    Private Const READ_BUFFER_SIZE As Integer = 500
    Private client As TcpClient
    ''' <summary>
    ''' A bound of 500 gives 501 elements; each read fills at most 500.
    ''' </summary>
    Private readBuffer(READ_BUFFER_SIZE) As Byte
    Private strName As String

    Public Sub New(ByVal client As TcpClient)

        'We need a client connection to start with.
        Me.client = client

        'This store the received characters into the global variable ReadBuffer.
        client.GetStream.BeginRead(readBuffer, 0, READ_BUFFER_SIZE, AddressOf StreamReceiver, Nothing)

    End Sub

    Public Function SendPolicyData(ByVal Data As String) As Integer
        'Function to send a line of data to the client connected.

        Dim Writer As IO.StreamWriter

        Try
            'first line flashes declear the data can transfer with flash player.

            SyncLock client.GetStream
                ' Flushed but not disposed, since disposing a StreamWriter also closes the network
                ' stream.
                Writer = New IO.StreamWriter(client.GetStream)

                ' Data is overwritten, so the same policy text always goes out, ended by a NUL.
                Data = "<cross-domain-policy>" + "<allow-access-from domain=" + """*""" +
                       " to-ports=" + """*""" + " /></cross-domain-policy>" + Chr(0)

                Writer.Write(Data)
                Writer.Flush()

            End SyncLock
        Catch ex As Exception
            Return 0
        End Try

        Return 1

    End Function

    Public Function SendData(ByVal Data As String) As Integer


        'Function to send a line of data to the client connected.

        Dim Writer As IO.StreamWriter

        Try

            SyncLock client.GetStream
                Writer = New IO.StreamWriter(client.GetStream)
                ' Each message ends in a NUL. Returns 1 on success, 0 on any exception.
                Data = Data + Chr(0)

                Writer.Write(Data)
                Writer.Flush()
            End SyncLock
        Catch ex As Exception
            Return 0
        End Try

        Return 1


    End Function

    Private Sub StreamReceiver(ByVal ar As IAsyncResult)

        'This function acts as the callback, when the network stream (client.GetStream) gets populated
        'with workable data, this function is called to read the data.
        Dim data As String
        Dim BytesRead As Integer

        Try

            'Called to end reading, gets how many bytes gathered from the stream.
            SyncLock client.GetStream
                ' Each read is passed on as one piece whatever the frame boundaries. When the peer
                ' closes, 0 bytes ends reading since BeginRead is not reached. Bytes above 7F
                ' decode as '?'.
                BytesRead = client.GetStream.EndRead(ar)
            End SyncLock
            If BytesRead = 0 Then Exit Sub

            'Data is read in ByteArray into ReadBuffer from: ReadBuffer(0) to ReadBuffer(EndRead - 1), Convert Byte-to-ASCII and store as String.
            data = System.Text.Encoding.ASCII.GetString(readBuffer, 0, BytesRead)

            'Send this array of data to the Delegate which handles it.
            RaiseEvent LineReceived(Me, data)

            'Start the stream receiver all over again, to read any further data being sent.
            SyncLock client.GetStream
                client.GetStream.BeginRead(readBuffer, 0, READ_BUFFER_SIZE, AddressOf StreamReceiver, Nothing)
            End SyncLock

        Catch ex As Exception

        End Try

    End Sub

    'Provides a Name Property.
    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(value As String)

            strName = value
        End Set
    End Property
End Class
