Imports System.Net.Sockets
Imports System.Threading

Public Class ProtocolTests

    <Fact>
    Public Sub Convert_EscapesReservedBytesAndPadsPastCount()
        ' These ten bytes are each expected as 1B followed by the byte Or 80, for example 0D
        ' becomes 1B 8D.
        Dim reserved() As Byte = {&H0, &H6, &H15, &H18, &H1B, &HD, &HA, &H7C, &H24, &H23}
        Dim buffer(127) As Byte
        reserved.CopyTo(buffer, 0)
        buffer(10) = &H41
        buffer(11) = &HFF
        Dim expected As New List(Of Byte)
        For Each b In reserved
            expected.Add(&H1B)
            expected.Add(b Or &H80)
        Next
        expected.Add(&H41)
        expected.Add(&HFF)
        ' With count 11 the test expects indexes 0 through 11 carried over, 41 and FF unescaped,
        ' and each of slots 12 to 127 written as 1B 80, so the result is 254 bytes.
        For slot = 12 To 127
            expected.Add(&H1B)
            expected.Add(&H80)
        Next
        Assert.Equal(expected.ToArray(), Snd_Convert.Convert(buffer, 11, False))
    End Sub

    <Fact>
    Public Sub Crc_RunsOverPiecesAndStartsAgainOnClr()
        Dim frame() As Byte = Text.Encoding.ASCII.GetBytes("123456789")
        Dim crc As New crc_check
        crc.clr()
        ' The state carries across calls: "1234" then "56789" gives the same 29B1 as the nine
        ' bytes in one call, and clr starts a new run.
        crc.get_crc(frame, 0, 4)
        Assert.Equal(&H29B1, crc.get_crc(frame, 4, 5))
        crc.clr()
        Assert.Equal(&H29B1, crc.get_crc(frame, 0, 9))
    End Sub

    <Fact>
    Public Sub Connect_ReturnsFalseWhereNothingListens()
        Dim connection As New socket_connection
        connection.init("127.0.0.1")
        ' No R2Peer is listening here, so port 5001 is closed and connect is expected to report
        ' failure.
        Assert.False(CBool(connection.connect()))
    End Sub

    <Fact>
    Public Sub Send_And_SendBin_WriteTheirFrames()
        Using r2 As New R2Peer()
            Dim connection As New socket_connection
            connection.init("127.0.0.1")
            Assert.True(CBool(connection.connect()))
            r2.Accept()
            connection.send("0", "ALL", "WOW")
            connection.SendBin({&H41, &H9B}, "0A1B2C3D", "IMG1")
            R2Peer.WaitFor(Function() r2.Frames().Count = 2)
            ' 9B is above 7F and is expected unescaped in the page; Latin-1 keeps it as the single
            ' character 9B.
            Assert.Equal({"#|ALL|web|WOW|0|eb0e|", "#|0A1B2C3D|web|IMG1|A" & ChrW(&H9B) & "|U|"}, r2.Frames())
            connection.disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub Receiving_AddsModuleIdsOnceAndResendsListedPages()
        Array.Clear(Form1.GARVABEX_array, 0, Form1.GARVABEX_array.Length)
        Form1.resend_received = False
        Form1.destination = "0A1B2C3D"
        Form1.send_array(2) = Enumerable.Repeat(CByte(&H42), 128).ToArray()
        Form1.send_array(5) = Enumerable.Repeat(CByte(&H55), 128).ToArray()
        Using r2 As New R2Peer()
            Dim connection As New socket_connection
            connection.init("127.0.0.1")
            connection.connect()
            r2.Accept()
            For Each id In {"0A1B2C3D", "SHORT", "0A1B2C3D", "5E6F7A8B"}
                ' Every crc field here is 0000, so the frames are expected to be acted on whatever
                ' their crc; "SHORT" and the repeated id are expected to be left out of
                ' GARVABEX_array.
                r2.Write("#|web|" & id & "|OW|0|0000|" & vbCrLf)
                Thread.Sleep(200)
            Next
            ' A frame may come in two reads; no byte of either is lost.
            r2.Write("#|web|9C8D7E6F|OW")
            Thread.Sleep(200)
            r2.Write("|0|0000|" & vbCrLf)
            R2Peer.WaitFor(Function() Form1.GARVABEX_array(2) IsNot Nothing)
            Assert.Equal({"0A1B2C3D", "5E6F7A8B", "9C8D7E6F", Nothing}, Form1.GARVABEX_array.Take(4))

            ' The non-numeric "x" between 2 and 5 is expected to be skipped, and only pages 2 and
            ' 5 sent again from send_array; 42 and 55 are plain "B" and "U".
            r2.Write("#|web|0A1B2C3D|IMG510|2^x^5|0000|" & vbCrLf)
            R2Peer.WaitFor(Function() r2.Frames().Count = 2)
            Assert.Equal({"#|0A1B2C3D|web|IMG2|" & New String("B"c, 128) & "|U|",
                          "#|0A1B2C3D|web|IMG5|" & New String("U"c, 128) & "|U|"}, r2.Frames())
            connection.disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub UserConnection_SendsTextEndedByNul()
        Using r2 As New R2Peer()
            Dim client As New TcpClient("127.0.0.1", 5001)
            r2.Accept()
            Dim connection As New UserConnection(client)
            Assert.Equal(1, connection.SendData("hello"))
            ' The argument is not what is sent: the fixed policy text is expected instead, ended
            ' by NUL like "hello".
            Assert.Equal(1, connection.SendPolicyData("ignored"))
            Dim policy As String = "<cross-domain-policy><allow-access-from domain=""*"" to-ports=""*"" /></cross-domain-policy>"
            ' Length over 7 waits past "hello" and its NUL, six characters, until the policy has
            ' also arrived.
            R2Peer.WaitFor(Function() r2.Received().EndsWith(ChrW(0)) AndAlso r2.Received().Length > 7)
            Assert.Equal("hello" & ChrW(0) & policy & ChrW(0), r2.Received())
            client.Close()
        End Using
    End Sub
End Class
