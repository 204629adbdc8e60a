Namespace C1.C1Zip
'-------------------------------------------------------------------------
''' <summary>
''' Write-only stream: what is written to it goes deflated into its base stream, and it counts the
''' compressed and uncompressed sizes and the CRC-32 of the data written.
''' </summary>
Friend Class C1ZStreamWriter
  Inherits IO.Stream

  Private _baseStream As IO.Stream
  Private _deflater As IO.Compression.DeflateStream
  ''' <summary>
  ''' Running CRC-32 state of the uncompressed bytes, kept in _checksum, which starts at 0 as
  ''' Crc32Checksum.UpdateChecksum expects for a fresh value.
  ''' </summary>
  Private _crc As New ZLib.Crc32Checksum()
  ''' <summary>
  ''' Stays Nothing unless InitStream asked for a zlib header; Write and Close test it to decide
  ''' whether to keep and write the Adler-32 value.
  ''' </summary>
  Private _adler As ZLib.Adler32Checksum
  ''' <summary>
  ''' Adler-32 starts at 1, so when no data is written the trailer is the bytes 00 00 00 01.
  ''' </summary>
  Private _adlerValue As Long = 1
  ''' <summary>
  ''' Base position taken before the zlib header, so SizeCompressed also counts the 2 header bytes
  ''' and 4 trailer bytes, not only the deflate data.
  ''' </summary>
  Private _start As Long
  Private _checksum As Long
  Private _sizeCompressed As Long
  Private _sizeUncompressed As Long

  ''' <summary>
  ''' zlibHeader wraps the deflated data in a zlib header and Adler-32 trailer (zip entries hold raw
  ''' deflate); leaveOpen keeps the base stream open after Close.
  ''' </summary>
  Friend Sub InitStream(ByVal baseStream As IO.Stream, ByVal level As IO.Compression.CompressionLevel, ByVal zlibHeader As Boolean, ByVal leaveOpen As Boolean)
    _baseStream = baseStream
    OwnsBaseStream = Not leaveOpen
    ' The base stream must report Position here and again in Close.
    _start = baseStream.Position
    If zlibHeader Then
      _adler = New ZLib.Adler32Checksum()
      ' &H78 &H9C is a zlib header whose two bytes, read as the big-endian number 30876, are a
      ' multiple of 31 as zlib requires.
      baseStream.WriteByte(&H78)
      baseStream.WriteByte(&H9C)
    End If
    ' leaveOpen is True so that closing the DeflateStream in Close leaves the base stream open for
    ' the trailer and the Position read; closing it is left to OwnsBaseStream.
    _deflater = New IO.Compression.DeflateStream(baseStream, level, True)
  End Sub

  ''' <summary>
  ''' Set from leaveOpen in InitStream; it can still be changed before Close, which is the only
  ''' place it is read.
  ''' </summary>
  Friend Property OwnsBaseStream As Boolean

  Friend ReadOnly Property BaseStream() As IO.Stream
    Get
      Return _baseStream
    End Get
  End Property

  ' The sizes are final once Close has run.
  Friend ReadOnly Property SizeCompressed() As Long
    Get
      Return _sizeCompressed
    End Get
  End Property

  Friend ReadOnly Property SizeUncompressed() As Long
    Get
      Return _sizeUncompressed
    End Get
  End Property

  ''' <summary>
  ''' CRC-32 of all uncompressed bytes written so far; 0 before the first Write.
  ''' </summary>
  Friend ReadOnly Property Checksum() As Long
    Get
      Return _checksum
    End Get
  End Property

  Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
    ' Close sets _deflater to Nothing, so any Write after it lands here.
    If _deflater Is Nothing Then
      Throw New InvalidOperationException(Localizer.Translate("Can't write data after call to Finish()."))
    End If
    ' The CRC update checks buffer, offset and count and throws ArgumentException before the
    ' deflater or the sizes see bad arguments.
    _checksum = _crc.UpdateChecksum(_checksum, buffer, offset, count)
    If _adler IsNot Nothing Then _adlerValue = _adler.UpdateChecksum(_adlerValue, buffer, offset, count)
    _deflater.Write(buffer, offset, count)
    _sizeUncompressed += count
  End Sub

  Public Overrides Sub Close()
    If _deflater IsNot Nothing Then
      ' Closing the deflater writes its last block into the base stream; the trailer and the size
      ' must come after it.
      _deflater.Close()
      _deflater = Nothing
      If _adler IsNot Nothing Then
        ' The Adler-32 value goes out big-endian, high byte first: shifts 24, 16, 8, 0.
        For shift As Integer = 24 To 0 Step -8
          _baseStream.WriteByte(CByte((_adlerValue >> shift) And &HFF))
        Next
      End If
      ' For example, starting at 100 and ending at 130 gives 30, six of which are the zlib wrapper
      ' when _adler is set.
      _sizeCompressed = _baseStream.Position - _start
      If OwnsBaseStream Then _baseStream.Close()
    End If
    ' A second Close skips the block above because _deflater is already Nothing.
    MyBase.Close()
  End Sub

  Public Overrides ReadOnly Property CanRead() As Boolean = False
  Public Overrides ReadOnly Property CanSeek() As Boolean = False
  Public Overrides ReadOnly Property CanWrite() As Boolean = True

  ''' <summary>
  ''' Empty body: data held by the DeflateStream reaches the base stream only when Close closes the
  ''' deflater.
  ''' </summary>
  Public Overrides Sub Flush()
  End Sub

  ''' <summary>
  ''' Length, Position, Seek, SetLength and Read all throw NotSupportedException; only Write and
  ''' Close do work.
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

  Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
    Throw New NotSupportedException(Localizer.Translate("Read not supported."))
  End Function
End Class

'-------------------------------------------------------------------------
End Namespace
