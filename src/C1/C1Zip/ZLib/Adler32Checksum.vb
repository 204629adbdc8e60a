' Computes an Adler-32 checksum incrementally over successive buffers. The running value lives in
' _adler, with the byte sum in the low 16 bits and the sum of sums in the high 16 bits.
' UpdateChecksum starts over when asked, folds the buffer in and returns the packed value.
Namespace C1.C1Zip.ZLib
' Adler-32 checksum
Class Adler32Checksum
  Inherits ChecksumAlgorithm
  Const ADLER_BASE As Integer = 65521 ' largest prime smaller than 65536
  ''' <summary>
  ''' The number of bytes summed between modulo reductions, so Mod runs once per block instead of
  ''' once per byte.
  ''' </summary>
  Const ADLER_NMAX As Integer = 5552

  ''' <summary>
  ''' Passing adler = 1 starts a new checksum; any other adler value is ignored and the internal
  ''' running state continues. A Nothing buffer only resets the state and returns 1.
  ''' </summary>
  Public Function UpdateChecksum(ByVal adler As Long, ByVal buf() As Byte, ByVal index As Integer, ByVal len As Integer) As Long
    If adler = 1 OrElse buf Is Nothing Then
      Reset()
    End If

    If buf IsNot Nothing Then
      Update(buf, index, len)
    End If

    Return GetValue()
  End Function

  Private Sub Reset()
    _adler = 1
  End Sub

  Private Function GetValue() As Long
    Return _adler
  End Function

  Private Sub Update(ByVal buf() As Byte, ByVal index As Integer, ByVal len As Integer)
    ' The range index to index + len must lie inside buf.
    If buf Is Nothing OrElse index < 0 OrElse len < 0 OrElse index + len > buf.Length Then
      Throw New System.ArgumentException(Localizer.Translate("Bad parameters in call to Adler.update."))
    End If
    Dim s1 As Long = _adler And &HFFFFL
    Dim s2 As Long = (_adler >> 16) And &HFFFFL

    Do While len > 0
      ' Splits the input into blocks: for example, len = 6000 is processed as 5552 bytes and then
      ' 448.
      Dim k As Integer = If(len < ADLER_NMAX, len, ADLER_NMAX)
      len -= k
      ' Sixteen bytes are summed per pass, and the loop after this one handles the remainder of
      ' the block.
      While k >= 16
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        k -= 16
      End While
      While k <> 0
        s1 += (buf(index) And &HFF) : s2 += s1
        index += 1
        k -= 1
      End While

      ' Reducing after each block keeps both sums below 65521.
      s1 = s1 Mod ADLER_BASE
      s2 = s2 Mod ADLER_BASE
    Loop

    ' Packs the two sums back together. Starting from 1, the single byte 97 gives s1 = 98 and s2 =
    ' 98, so the value is 98 << 16 Or 98.
    _adler = (s2 << 16) Or s1
  End Sub

  Private _adler As Long = 1

  Public Sub New()
  End Sub
End Class
End Namespace
