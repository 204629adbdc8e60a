Namespace C1.C1Zip
'-------------------------------------------------------------------------
''' <summary>
''' One entry of a zip file: its name, method, time, CRC-32, sizes and where its local header lies.
''' </summary>
Public Class C1ZipEntry

  Friend _zipFile As C1ZipFile
  Friend _fileName As String
  Friend _flags As Integer
  Friend _method As Integer
  Friend _lastModifiedTime As Long      ' DOS time
  Friend _lastModifiedDate As Long      ' DOS date
  Friend _crc32Value As Long
  Friend _compressedSize As Long
  Friend _uncompressedSize As Long
  Friend _localHeaderOffset As Long

  Friend Sub New(ByVal zf As C1ZipFile)
    _zipFile = zf
  End Sub

  Public ReadOnly Property FileName() As String
    Get
      Return _fileName
    End Get
  End Property

  Public ReadOnly Property IsEncrypted() As Boolean
    Get
      Return (_flags And 1) <> 0
    End Get
  End Property

  ' A new deflated entry named entryFileName for the file fileName; encrypted when the zip file has a password.
  Friend Sub InitializeFromFile(ByVal fileName As String, ByVal entryFileName As String)
    _fileName = entryFileName.Replace("\"c, "/"c)
    Dim t As Date = IO.File.GetLastWriteTime(fileName)
    _lastModifiedTime = (t.Hour << 11) Or (t.Minute << 5) Or (t.Second \ 2)
    _lastModifiedDate = ((t.Year - 1980) << 9) Or (t.Month << 5) Or t.Day
    _method = 8
    ' bit 11: the name is UTF-8; bits 0 and 3: encrypted, its check byte taken from the time
    _flags = &H800 Or If(String.IsNullOrEmpty(_zipFile.Password), 0, 9)
  End Sub

  Friend Sub WriteLocalHeader(ByVal s As IO.Stream)
    Dim w As New IO.BinaryWriter(s)
    w.Write(&H4034B50UI)
    WriteCommonFields(w)
    w.Write(Text.Encoding.UTF8.GetBytes(_fileName))
    w.Flush()
  End Sub

  Friend Sub WriteCentralHeader(ByVal s As IO.Stream)
    Dim w As New IO.BinaryWriter(s)
    w.Write(&H2014B50UI)
    w.Write(20US)                 ' version made by
    WriteCommonFields(w)
    w.Write(New Byte(9) {})       ' comment length, disk number, attributes
    w.Write(CUInt(_localHeaderOffset))
    w.Write(Text.Encoding.UTF8.GetBytes(_fileName))
    w.Flush()
  End Sub

  ' The fields that the local and the central header share, from "version needed" to the extra field length.
  Private Sub WriteCommonFields(ByVal w As IO.BinaryWriter)
    w.Write(20US)
    w.Write(CUShort(_flags))
    w.Write(CUShort(_method))
    w.Write(CUShort(_lastModifiedTime))
    w.Write(CUShort(_lastModifiedDate))
    w.Write(CUInt(_crc32Value))
    w.Write(CUInt(_compressedSize))
    w.Write(CUInt(_uncompressedSize))
    w.Write(CUShort(Text.Encoding.UTF8.GetByteCount(_fileName)))
    w.Write(0US)
  End Sub

  Friend Sub ReadCentralHeader(ByVal r As IO.BinaryReader)
    If r.ReadUInt32() <> &H2014B50UI Then
      Throw New IO.IOException(Localizer.Translate("Zip file is corrupted (wrong entry headers)."))
    End If
    r.ReadBytes(4)                ' versions made by and needed
    _flags = r.ReadUInt16()
    _method = r.ReadUInt16()
    _lastModifiedTime = r.ReadUInt16()
    _lastModifiedDate = r.ReadUInt16()
    _crc32Value = r.ReadUInt32()
    _compressedSize = r.ReadUInt32()
    _uncompressedSize = r.ReadUInt32()
    Dim nameLength As Integer = r.ReadUInt16()
    Dim otherLength As Integer = CInt(r.ReadUInt16()) + r.ReadUInt16()    ' extra field and comment
    r.ReadBytes(8)                ' disk number, attributes
    _localHeaderOffset = r.ReadUInt32()
    _fileName = Text.Encoding.UTF8.GetString(r.ReadBytes(nameLength))
    r.ReadBytes(otherLength)
  End Sub
End Class

'-------------------------------------------------------------------------
End Namespace
