Namespace C1.C1Zip
'-------------------------------------------------------------------------
''' <summary>
''' The entries of an open C1ZipFile: files are added to the zip and extracted from it here.
''' </summary>
Public Class C1ZipEntryCollection

  Private zf As C1ZipFile

  Friend Sub New(ByVal zf As C1ZipFile)
    Me.zf = zf
  End Sub

  Public ReadOnly Property Count() As Integer
    Get
      Return zf.entryList.Count
    End Get
  End Property

  Default Public ReadOnly Property Item(ByVal index As Integer) As C1ZipEntry
    Get
      Return zf.entryList(index)
    End Get
  End Property

  Public Function IndexOf(ByVal name As String) As Integer
    Return zf.entryList.FindIndex(Function(e) String.Equals(e.FileName, name, StringComparison.OrdinalIgnoreCase))
  End Function

  ''' <summary>
  ''' Compresses the file into the zip as an entry named like the file; an entry of that name is replaced.
  ''' </summary>
  Public Sub Add(ByVal fileName As String)
    Using src As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
      Dim w As New TempEntryWriter(zf, fileName, IO.Path.GetFileName(fileName), False)
      Try
        src.CopyTo(w)
      Catch
        w.Discard()
        Throw
      Finally
        w.Close()
      End Try
    End Using
  End Sub

  ''' <summary>
  ''' Writes the data of entry index, stored or deflated, to dstFile; a folder entry makes the folder.
  ''' </summary>
  Public Sub Extract(ByVal index As Integer, ByVal dstFile As String)
    Dim e As C1ZipEntry = zf.entryList(index)
    If e.FileName.EndsWith("/") Then
      IO.Directory.CreateDirectory(dstFile)
      Return
    End If
    Dim data() As Byte
    Using zs As New IO.FileStream(zf.FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
      Dim r As New IO.BinaryReader(zs)
      zs.Position = e._localHeaderOffset
      If r.ReadUInt32() <> &H4034B50UI Then
        Throw New IO.IOException(Localizer.Translate("Zip file is corrupted (wrong entry headers)."))
      End If
      zs.Position = e._localHeaderOffset + 26
      Dim skip As Integer = CInt(r.ReadUInt16()) + r.ReadUInt16()      ' the name and extra field
      zs.Position += skip
      data = r.ReadBytes(CInt(e._compressedSize))
    End Using

    Dim src As IO.Stream = New IO.MemoryStream(data)
    If e.IsEncrypted Then
      If String.IsNullOrEmpty(zf.Password) Then
        Throw New IO.IOException(Localizer.Translate("Password not set: can't decrypt data."))
      End If
      Dim header(11) As Byte
      src = New ZipCryptoStream(e, src)
      src.Read(header, 0, 12)
      ' The check byte is the high byte of the CRC, or of the time where flag bit 3 is set.
      Dim check As Long = If((e._flags And 8) <> 0, e._lastModifiedTime << 16, e._crc32Value)
      If header(11) <> ((check >> 24) And &HFF) Then
        Throw New IO.IOException(Localizer.Translate("Invalid password: can't decrypt data."))
      End If
    End If
    If e._method = 8 Then
      src = New IO.Compression.DeflateStream(src, IO.Compression.CompressionMode.Decompress)
    ElseIf e._method <> 0 Then
      Throw New IO.IOException(Localizer.Translate("Compression method not supported by C1Zip."))
    End If
    Dim dst As New IO.MemoryStream()
    C1ZipFile.CopyStream(dst, src, e._uncompressedSize)
    data = dst.ToArray()
    If New ZLib.Crc32Checksum().UpdateChecksum(0, data, 0, data.Length) <> e._crc32Value Then
      Throw New IO.IOException(Localizer.Translate("Error extracting entry from Zip file."))
    End If
    IO.File.WriteAllBytes(dstFile, data)
  End Sub
End Class

'-------------------------------------------------------------------------
End Namespace
