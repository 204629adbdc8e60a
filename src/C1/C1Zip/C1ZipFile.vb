Namespace C1.C1Zip
'-------------------------------------------------------------------------
''' <summary>
''' A zip file on disk: Create writes a new empty one, Open reads its central directory into the
''' entry list, and Entries adds and extracts entries.
''' </summary>
Public Class C1ZipFile

  Friend entryList As New Collections.Generic.List(Of C1ZipEntry)
  Friend centralDirPos As Long
  Friend centralDirSize As Long
  Friend tempFileOnDisk As String     ' temp file for compressing new entries; Nothing takes a new one
  Private _fileName As String
  Private _entries As C1ZipEntryCollection

  Public Property CompressionLevel As IO.Compression.CompressionLevel = IO.Compression.CompressionLevel.Optimal
  ' Entries added while it is set are encrypted with it; encrypted entries need it to extract.
  Public Property Password As String

  Public Sub New()
    _entries = New C1ZipEntryCollection(Me)
  End Sub

  Public ReadOnly Property FileName() As String
    Get
      Return _fileName
    End Get
  End Property

  Public ReadOnly Property Entries() As C1ZipEntryCollection
    Get
      Return _entries
    End Get
  End Property

  Public Sub Create(ByVal fileName As String)
    Close()
    Using zs As New IO.FileStream(fileName, IO.FileMode.Create)
      WriteCentralDir(zs)
    End Using
    _fileName = fileName
  End Sub

  Public Sub Open(ByVal fileName As String)
    Close()
    If Not IO.File.Exists(fileName) Then
      Throw New IO.FileNotFoundException(String.Format(Localizer.Translate("File not found: '{0}'."), fileName))
    End If
    Using zs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
      ' the end record (22 bytes and a comment of up to 65535) closes the file
      Dim r As New IO.BinaryReader(zs)
      zs.Position = Math.Max(0, zs.Length - 22 - 65535)
      Dim tailPos As Long = zs.Position
      Dim tail() As Byte = r.ReadBytes(CInt(zs.Length - tailPos))
      Dim i As Integer = tail.Length - 22
      Do While i >= 0 AndAlso BitConverter.ToUInt32(tail, i) <> &H6054B50UI
        i -= 1
      Loop
      If i < 0 Then Throw New IO.IOException(Localizer.Translate("Central dir not found."))
      If BitConverter.ToUInt32(tail, i + 4) <> 0 Then
        Throw New IO.IOException(Localizer.Translate("Disk spanning not supported."))
      End If
      Dim count As Integer = BitConverter.ToUInt16(tail, i + 10)
      centralDirSize = BitConverter.ToUInt32(tail, i + 12)
      centralDirPos = BitConverter.ToUInt32(tail, i + 16)
      If centralDirPos + centralDirSize <> tailPos + i Then
        Throw New IO.IOException(Localizer.Translate("Zip file format unrecognized (bytesBeforeZip != 0)."))
      End If
      zs.Position = centralDirPos
      For n As Integer = 1 To count
        Dim e As New C1ZipEntry(Me)
        e.ReadCentralHeader(r)
        entryList.Add(e)
      Next
    End Using
    _fileName = fileName
  End Sub

  Public Sub Close()
    entryList.Clear()
    centralDirPos = 0
    centralDirSize = 0
    _fileName = Nothing
  End Sub

  ' The entry leaves the central directory; its bytes stay in the file unused until the zip is written anew.
  Friend Sub DeleteEntryByIndex(ByVal index As Integer)
    entryList.RemoveAt(index)
  End Sub

  Friend Function GetZipStream(ByVal fileName As String) As IO.Stream
    Return New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.ReadWrite)
  End Function

  Friend Sub ReleaseZipStream(ByVal zs As IO.Stream)
    If zs IsNot Nothing Then zs.Close()
  End Sub

  ' Writes the central directory at the current position (centralDirPos), then the end record,
  ' and cuts the file there.
  Friend Sub WriteCentralDir(ByVal zs As IO.Stream)
    Dim w As New IO.BinaryWriter(zs)
    ' An entry flagged with bit 3 (encrypted here) whose data ends here gets its data descriptor first.
    For Each e As C1ZipEntry In entryList
      If (e._flags And 8) <> 0 AndAlso e._localHeaderOffset + 30 + Text.Encoding.UTF8.GetByteCount(e._fileName) + e._compressedSize = centralDirPos Then
        w.Write(&H8074B50UI)
        w.Write(CUInt(e._crc32Value))
        w.Write(CUInt(e._compressedSize))
        w.Write(CUInt(e._uncompressedSize))
        w.Flush()
        centralDirPos = zs.Position
      End If
    Next
    For Each e As C1ZipEntry In entryList
      e.WriteCentralHeader(zs)
    Next
    centralDirSize = zs.Position - centralDirPos
    w.Write(&H6054B50UI)
    w.Write(0UI)                  ' this disk, disk of the central directory
    w.Write(CUShort(entryList.Count))
    w.Write(CUShort(entryList.Count))
    w.Write(CUInt(centralDirSize))
    w.Write(CUInt(centralDirPos))
    w.Write(0US)                  ' comment length
    w.Flush()
    zs.SetLength(zs.Position)
  End Sub

  Friend Shared Sub CopyStream(ByVal dst As IO.Stream, ByVal src As IO.Stream, ByVal count As Long)
    Dim buf(32767) As Byte
    Do While count > 0
      Dim n As Integer = src.Read(buf, 0, CInt(Math.Min(buf.Length, count)))
      If n <= 0 Then
        Throw New IO.IOException(Localizer.Translate("Error reading data from Zip file (file may be corrupted)."))
      End If
      dst.Write(buf, 0, n)
      count -= n
    Loop
  End Sub
End Class

'-------------------------------------------------------------------------
End Namespace
