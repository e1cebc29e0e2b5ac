''' <summary>
''' Computes a 32-bit table-driven CRC, processed least significant bit first, over a file, a stream
''' or a byte array and returns it as a signed Int32. The shared constructor fills the 256-entry
''' table once from the constant X, and every public overload runs the same per-byte update starting
''' from zero with no final inversion.
''' </summary>
Public Class CRCCalc
    Private Sub New()
        ' Prevent instantitation of a class that has nothing but shared
        ' functions/subs in it
    End Sub
    Private Shared ReadOnly table() As UInt32
    Private Shared ReadOnly X As UInt32

    Shared Sub New()
        Dim Count, J As Integer
        Dim Working As UInt32
        ReDim CRCCalc.table(255)
        CRCCalc.X = 3988292384UI
        For Count = 0 To 255
            Working = CType(Count, UInt32)
            For J = 1 To 8
                Select Case Working And 1
                    Case 1
                        Working = (Working >> 1) Xor CRCCalc.X
                    Case Else
                        Working >>= 1
                End Select
            Next
            CRCCalc.table(Count) = Working
        Next
    End Sub

    Private Shared Function Calc(ByVal Start As UInt32, ByVal strm As IO.Stream) As UInt32
        Dim curval As Integer

        ' The stream is rewound first, so the CRC covers the whole stream from its start whatever
        ' its current position, and the stream must support seeking.
        strm.Seek(0, IO.SeekOrigin.Begin)

        curval = strm.ReadByte

        While Not curval = -1
            ' Each byte picks a table entry by XOR with the low byte of the running value, which
            ' is then shifted right eight bits and XORed with that entry.
            Start = CRCCalc.table(CInt((Start And &HFF) Xor curval)) Xor (Start >> 8)
            curval = strm.ReadByte
        End While

        Return Start
    End Function

    Public Shared Function Calc(ByVal strFilename As String) As Int32
        Dim lg As Int64
        Dim strm As New IO.FileStream(strFilename, IO.FileMode.Open, IO.FileAccess.Read)
        Try
            lg = CRCCalc.Calc(0UI, strm)
            ' Values above Integer.MaxValue are lowered by 4294967294 before the Int32 conversion,
            ' e.g. 2147483648 becomes -2147483646.
            If lg > Integer.MaxValue Then
                lg = lg - 4294967294
            End If
            Return CType(lg, Int32)
        Finally
            strm.Close()
        End Try
    End Function

    Public Shared Function Calc(ByVal strm As IO.Stream) As Int32
        Dim lg As Int64
        lg = CRCCalc.Calc(0UI, strm)
        If lg > 2147483647 Then
            lg -= 4294967294
        End If
        Return CType(lg, Integer)
    End Function
    Public Shared Function Calc(ByVal buffer() As Byte) As Int32
        Dim lg As Int64
        Dim crc As UInt32 = &H0
        Dim intLen As Integer = buffer.Length - 1

        For i As Integer = 0 To intLen
            Dim intNextByte As Integer = buffer(i)
            crc = table(CInt((crc And &HFF) Xor intNextByte)) Xor CUInt((crc >> 8))
        Next
        lg = crc
        If lg > 2147483647 Then
            lg -= 4294967294
        End If
        Return CType(lg, Integer)
    End Function
End Class
