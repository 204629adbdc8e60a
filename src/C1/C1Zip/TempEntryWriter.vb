Namespace C1.C1Zip
'-------------------------------------------------------------------------

Friend Class TempEntryWriter
  Inherits C1ZStreamWriter

  Private zf As C1ZipFile
  Private entryFileName As String
  Private tempFileName As String
  Private fileName As String
  Private isDiscarded As Boolean

  Friend Sub New(ByVal zf As C1ZipFile, ByVal fileName As String, ByVal entryFileName As String, ByVal memStreamMode As Boolean)
    Dim stream As System.IO.Stream
    ' case 147808
    If memStreamMode Then
      Me.tempFileName = Nothing
      stream = New System.IO.MemoryStream()
    Else
      Me.tempFileName = zf.tempFileOnDisk
      If Me.tempFileName Is Nothing OrElse Me.tempFileName.Length = 0 Then
        Me.tempFileName = System.IO.Path.GetTempFileName()
      End If
      stream = New System.IO.FileStream(Me.tempFileName, IO.FileMode.Create, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
    End If
    Me.zf = zf
    Me.entryFileName = entryFileName
    Me.fileName = fileName    ' raw fileName (not as stored inside the zip)
    isDiscarded = False

    ' Keep the temp stream open after the base Close, because UpdateZipFile still has to read the
    ' compressed data from it.
    Me.InitStream(stream, zf.CompressionLevel, False, True)
    Me.OwnsBaseStream = False
  End Sub

  ''' <summary>
  ''' Close then skips adding the entry, but it still closes the temp stream and deletes any temp
  ''' file.
  ''' </summary>
  Public Sub Discard()
    isDiscarded = True
  End Sub

  Public Overrides Sub Close()
    ' Close the compressor first so all compressed bytes, sizes and the checksum are final before
    ' they are copied.
    MyBase.Close()
    Try
      If Not isDiscarded Then
        BaseStream.Position = 0
        Me.UpdateZipFile()
      End If
    Finally
      BaseStream.Close()
      Dim fs As System.IO.FileStream = TryCast(BaseStream, System.IO.FileStream)
      ' Only a file-backed temp stream leaves something to delete; a memory stream just needs
      ' closing.
      If fs IsNot Nothing Then
        System.IO.File.Delete(Me.tempFileName)
      End If
    End Try
  End Sub

  Private Sub UpdateZipFile()
    Dim e As New C1ZipEntry(zf)

    ' do the basic assignments and verification
    e.InitializeFromFile(Me.fileName, Me.entryFileName)

    ' look for existing entries with the same name
    Dim i As Integer = zf.Entries.IndexOf(e.FileName)
    ' Remove an entry with the same name first so the archive never holds two entries with that
    ' name.
    If i >= 0 Then
      zf.DeleteEntryByIndex(i)
    End If

    Dim zs As System.IO.Stream = Nothing
    Try
      zs = zf.GetZipStream(zf.FileName)

      ' add new entry and write its header where the central directory was
      zf.entryList.Add(e)
      e._localHeaderOffset = CUInt(zf.centralDirSize + zf.centralDirPos)
      ' Truncating here drops the old central directory, which is written again after the new
      ' data.
      zs.SetLength(e._localHeaderOffset)
      zs.Position = e._localHeaderOffset
      ' Sizes and CRC are not known yet; the header is rewritten below once they are.
      e.WriteLocalHeader(zs)

      ' copy compressed data from temp file to zip file
      Dim st As IO.Stream = Me.BaseStream
      st.Position = 0
      If e.IsEncrypted Then
        ' case 138270
        Dim encrypStream As New ZipCryptoStream(e, zs)
        ' The 12-byte encryption header comes before the data, which is why 12 is added to the
        ' compressed size.
        Dim headerBytes(11) As Byte
        Dim fileTime As Long = (e._lastModifiedTime << 16)
        encrypStream.WriteEncryptionHeader(fileTime, headerBytes)
        zs.Write(headerBytes, 0, headerBytes.Length)
        C1ZipFile.CopyStream(encrypStream, st, CUInt(st.Length))
        e._compressedSize = Me.SizeCompressed + 12
      Else
        C1ZipFile.CopyStream(zs, st, CUInt(st.Length))
        e._compressedSize = Me.SizeCompressed
      End If
      e._uncompressedSize = Me.SizeUncompressed
      e._crc32Value = Me.Checksum
      ' For dv 4736: update file header when updating an existing entry in a file
      zs.Position = e._localHeaderOffset
      e.WriteLocalHeader(zs)

      ' update zip file size and write central directory
      zs.Position = zs.Length
      ' The central directory goes after the new entry's data, and its new position is recorded.
      zf.centralDirPos = CUInt(zs.Position)
      zf.WriteCentralDir(zs)

    Finally
      zf.ReleaseZipStream(zs)
    End Try
  End Sub

End Class

'-------------------------------------------------------------------------
End Namespace
