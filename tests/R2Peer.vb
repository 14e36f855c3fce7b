Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays R2 for a test: listens on 127.0.0.1 port 5001, collects the frames the program writes
''' (bytes kept one to one as Latin-1 text, each ended by CRLF) and writes R2's answers.
''' </summary>
Public Class R2Peer
    Implements IDisposable

    Private listener As New TcpListener(IPAddress.Loopback, 5001)
    Private client As TcpClient
    Private incoming As New Text.StringBuilder
    Public Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Public Sub New()
        listener.Start()
    End Sub

    ' Takes the connection the program made and reads from it in the background.
    Public Function Accept() As TcpClient
        client = listener.AcceptTcpClient()
        Dim reader As New Thread(
            Sub()
                Dim buf(4095) As Byte
                Try
                    Do
                        Dim count As Integer = client.GetStream.Read(buf, 0, buf.Length)
                        If count = 0 Then Exit Do
                        SyncLock incoming
                            incoming.Append(Latin1.GetString(buf, 0, count))
                        End SyncLock
                    Loop
                Catch ex As Exception
                End Try
            End Sub)
        reader.IsBackground = True
        reader.Start()
        Return client
    End Function

    Public Function Received() As String
        SyncLock incoming
            Return incoming.ToString()
        End SyncLock
    End Function

    ' The whole frames so far, without their CRLF.
    Public Function Frames() As List(Of String)
        Dim all As String = Received()
        Return all.Substring(0, Math.Max(0, all.LastIndexOf(vbCrLf, StringComparison.Ordinal))).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
    End Function

    Public Sub Write(ByVal frame As String)
        Dim bytes() As Byte = Latin1.GetBytes(frame)
        client.GetStream.Write(bytes, 0, bytes.Length)
    End Sub

    ' Waits up to 20 s for the condition, running the form's messages meanwhile.
    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(20)
        While Not condition() AndAlso Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If client IsNot Nothing Then client.Close()
        listener.Stop()
    End Sub
End Class
