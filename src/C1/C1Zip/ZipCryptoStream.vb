Namespace C1.C1Zip
'-------------------------------------------------------------------------
''' <summary>
''' Traditional PKWARE zip encryption: bytes written go encrypted into the base stream, bytes read
''' from the base stream come back decrypted. The keys start from the Password of the entry's zip file.
''' </summary>
Friend Class ZipCryptoStream
  Inherits IO.Stream

  Private _baseStream As IO.Stream
  ''' <summary>
  ''' The three keys start at these fixed values and are then stirred by each UTF-8 byte of the
  ''' password in New.
  ''' </summary>
  Private key0 As Long = &H12345678L
  Private key1 As Long = &H23456789L
  Private key2 As Long = &H34567890L

  ''' <summary>
  ''' The key state belongs to this instance and advances with every byte crypted, so one instance
  ''' handles one entry's bytes in order, starting with the 12-byte header.
  ''' </summary>
  Friend Sub New(ByVal e As C1ZipEntry, ByVal baseStream As IO.Stream)
    _baseStream = baseStream
    ' Password must be set; Extract tests it before building this stream.
    For Each b As Byte In Text.Encoding.UTF8.GetBytes(e._zipFile.Password)
      UpdateKeys(b)
    Next
  End Sub

  ''' <summary>
  ''' Fills the 12-byte encryption header, random bytes with the high byte of crcOrTime last (the check
  ''' byte a reader tests the password with), and encrypts it in place.
  ''' </summary>
  Friend Sub WriteEncryptionHeader(ByVal crcOrTime As Long, ByVal header() As Byte)
    ' NextBytes fills the whole array, and Crypt walks indexes 0 to 11, so header needs at least
    ' 12 bytes.
    Call New Random().NextBytes(header)
    header(11) = CByte((crcOrTime >> 24) And &HFF)
    ' Encrypting advances the keys through the header, so this must run before any entry data is
    ' written.
    Crypt(header, 0, 12, True)
  End Sub

  Private Sub UpdateKeys(ByVal b As Byte)
    key0 = ZLib.Crc32Checksum.UpdateByte(key0, b)
    ' Only key0's low byte feeds key1, and the result is masked back to 32 bits after the
    ' multiply-add.
    key1 = ((key1 + (key0 And &HFF)) * 134775813L + 1) And &HFFFFFFFFL
    key2 = ZLib.Crc32Checksum.UpdateByte(key2, CByte(key1 >> 24))
  End Sub

  Private Sub Crypt(ByVal buf() As Byte, ByVal offset As Integer, ByVal count As Integer, ByVal encrypt As Boolean)
    For i As Integer = offset To offset + count - 1
      ' For example, key2 = &H34567890 gives t = &H7892; t * &H7893 = 952740822, shifted right by
      ' 8 and masked to a byte, gives k = &HAB.
      Dim t As Long = (key2 Or 2) And &HFFFF
      Dim k As Byte = CByte(((t * (t Xor 1)) >> 8) And &HFF)
      ' The keys advance with the plain byte, taken before the XOR when encrypting and after it
      ' when decrypting, so one routine serves both directions.
      Dim plain As Byte = If(encrypt, buf(i), buf(i) Xor k)
      buf(i) = buf(i) Xor k
      UpdateKeys(plain)
    Next
  End Sub

  Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
    ' Works on a copy so the caller's buffer is left unencrypted.
    Dim data(count - 1) As Byte
    Array.Copy(buffer, offset, data, 0, count)
    Crypt(data, 0, count, True)
    _baseStream.Write(data, 0, count)
  End Sub

  Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
    ' Decrypts only the n bytes actually read; at the end n is 0 and the keys stay as they are.
    Dim n As Integer = _baseStream.Read(buffer, offset, count)
    Crypt(buffer, offset, n, False)
    Return n
  End Function

  Public Overrides ReadOnly Property CanRead() As Boolean
    Get
      Return _baseStream.CanRead
    End Get
  End Property

  Public Overrides ReadOnly Property CanWrite() As Boolean
    Get
      Return _baseStream.CanWrite
    End Get
  End Property

  Public Overrides ReadOnly Property CanSeek() As Boolean = False

  Public Overrides Sub Flush()
    _baseStream.Flush()
  End Sub

  ''' <summary>
  ''' Length, Position, Seek and SetLength all throw; each key state depends on every earlier byte,
  ''' so bytes can only be handled in order from the start.
  ''' </summary>
  Public Overrides ReadOnly Property Length() As Long
    Get
      Throw New NotSupportedException(Localizer.Translate("Seek not supported. "))
    End Get
  End Property

  Public Overrides Property Position() As Long
    Get
      Throw New NotSupportedException(Localizer.Translate("Seek not supported. "))
    End Get
    Set(ByVal value As Long)
      Throw New NotSupportedException(Localizer.Translate("Seek not supported. "))
    End Set
  End Property

  Public Overrides Function Seek(ByVal offset As Long, ByVal origin As IO.SeekOrigin) As Long
    Throw New NotSupportedException(Localizer.Translate("Seek not supported. "))
  End Function

  Public Overrides Sub SetLength(ByVal value As Long)
    Throw New NotSupportedException(Localizer.Translate("SetLength not supported."))
  End Sub
End Class

'-------------------------------------------------------------------------
End Namespace
