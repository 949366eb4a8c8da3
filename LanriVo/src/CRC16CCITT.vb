''' <summary>
''' CRC-16 of the coin unit's frames: polynomial 0x8005, not reflected, over address, length,
''' command and data (the 0x5A header is left out). The fixed frames in bmRALVENEX were built with
''' it, for example 80 01 07 gives 12 02.
''' </summary>
Public Class CRC16CCITT
    Public Enum InitialCRCValue
        NonZero1 = &HFFFF
    End Enum

    Private Const POLYNOMIAL As Integer = &H8005
    Private ReadOnly _initialValue As Integer

    Public Sub New(ByVal pInitialValue As InitialCRCValue)
        _initialValue = pInitialValue
    End Sub

    ''' <summary>Returns the checksum as two bytes, low byte first, as the frame carries it.</summary>
    Public Function ComputeCheckSumBytes(ByVal pBytes As Byte()) As Byte()
        Dim iCRC As Integer = _initialValue
        For Each b As Byte In pBytes
            iCRC = iCRC Xor (CInt(b) << 8)
            For i As Integer = 1 To 8
                If (iCRC And &H8000) <> 0 Then
                    iCRC = ((iCRC << 1) Xor POLYNOMIAL) And &HFFFF
                Else
                    iCRC = (iCRC << 1) And &HFFFF
                End If
            Next
        Next
        Return New Byte() {CByte(iCRC And &HFF), CByte(iCRC >> 8)}
    End Function
End Class
