Namespace C1.C1Zip.ZLib
' CRC-32 checksum (reflected polynomial 0xEDB88320), as zip entries store it
Class Crc32Checksum
  Inherits ChecksumAlgorithm

  Private Shared ReadOnly crcTable() As Long = MakeTable()

  ''' <summary>
  ''' Continues the CRC-32 value crc (0 to start) over len bytes of buf from index.
  ''' </summary>
  Public Function UpdateChecksum(ByVal crc As Long, ByVal buf() As Byte, ByVal index As Integer, ByVal len As Integer) As Long
    If buf Is Nothing OrElse index < 0 OrElse len < 0 OrElse index + len > buf.Length Then
      Throw New System.ArgumentException(Localizer.Translate("Bad parameters in call to CRC32.update."))
    End If
    Dim c As Long = crc Xor &HFFFFFFFFL
    For i As Integer = index To index + len - 1
      c = UpdateByte(c, buf(i))
    Next
    Return c Xor &HFFFFFFFFL
  End Function

  ''' <summary>
  ''' One table step, without the inversions at start and end; ZipCryptoStream's keys use it too.
  ''' </summary>
  Friend Shared Function UpdateByte(ByVal crc As Long, ByVal b As Byte) As Long
    Return crcTable(CInt((crc Xor b) And &HFF)) Xor (crc >> 8)
  End Function

  Private Shared Function MakeTable() As Long()
    Dim t(255) As Long
    For n As Integer = 0 To 255
      Dim c As Long = n
      For k As Integer = 0 To 7
        c = If((c And 1) <> 0, &HEDB88320L Xor (c >> 1), c >> 1)
      Next
      t(n) = c
    Next
    Return t
  End Function
End Class
End Namespace
