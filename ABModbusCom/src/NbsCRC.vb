Namespace Global.NbsAfsModbus

    ''' <summary>
    ''' Modbus CRC-16 (initial value FFFF, reflected polynomial A001) over a whole frame.
    ''' CRC holds the low byte first, the order the bytes go out on the wire. The same array
    ''' is returned on every call: the readers compare it by reference.
    ''' </summary>
    Public Class NbsCRC
        Private mCRC(1) As Byte

        Public Sub GenerateCRC(ByVal Data As Byte())
            Dim crc As Integer = &HFFFF
            For Each b As Byte In Data
                crc = crc Xor b
                For i As Integer = 1 To 8
                    If (crc And 1) <> 0 Then
                        crc = (crc >> 1) Xor &HA001
                    Else
                        crc >>= 1
                    End If
                Next
            Next
            mCRC(0) = CByte(crc And &HFF)
            mCRC(1) = CByte(crc >> 8)
        End Sub

        Public ReadOnly Property CRC() As Byte()
            Get
                Return mCRC
            End Get
        End Property
    End Class

End Namespace
