''' <summary>
''' Running 16-bit CRC over the bytes of a frame: CRC-16/CCITT-FALSE (polynomial 1021 hex, start
''' value FFFF hex, no reflection, no final xor), so "123456789" gives 29B1 hex.
''' </summary>
Public Class crc_check
    Private crc As Integer

    Public Sub clr()
        crc = &HFFFF
    End Sub

    Public Function get_crc(ByVal bytes() As Byte, ByVal start As Integer, ByVal count As Integer) As Integer
        For i = start To start + count - 1
            crc = crc Xor (CInt(bytes(i)) << 8)
            For bit = 0 To 7
                If (crc And &H8000) <> 0 Then
                    crc = ((crc << 1) Xor &H1021) And &HFFFF
                Else
                    crc = (crc << 1) And &HFFFF
                End If
            Next
        Next
        Return crc
    End Function
End Class
