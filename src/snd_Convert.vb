''' <summary>
''' Encodes exactly 128 input positions: ten reserved byte values become 1B then the value with bit
''' 7 set, other bytes pass unchanged, and positions beyond count become 1B 80 padding.
''' </summary>
Public Class Snd_Convert

    Public Shared Function Convert(ByRef buffIn() As Byte, ByVal count As Integer, ByVal last As Boolean) As Byte()

        Dim buffOut(520) As Byte
        Dim val As Byte
        Dim positie As Integer
        positie = 0
        
        For I = 0 To 127
            ' count is an inclusive index, so count 127 or more encodes all 128 bytes.
            If I <= count Then

                val = buffIn(I)

                Select Case val
                    Case &H0, &H6, &H15, &H18, &H1B, &HD, &HA, &H7C, &H24, &H23

                        buffOut(positie) = &H1B
                        positie = positie + 1 ' positie point to the empty location
                        ' For example 0D becomes 1B 8D.
                        buffOut(positie) = val Or &H80
                        positie = positie + 1 ' positie point to the empty location
                    Case Else

                        buffOut(positie) = val
                        positie = positie + 1
                End Select
            Else

                buffOut(positie) = &H1B
                positie = positie + 1
                buffOut(positie) = &H80
                positie = positie + 1
            End If

        Next
        positie = positie - 1 'positie point to the last byte send
        ' Result length runs from 128 to 256 bytes.
        ReDim Preserve buffOut(positie) 'reconfig array size 
        Return buffOut


    End Function
End Class
