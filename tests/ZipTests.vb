Imports BlackBoxCruizerUpgrade
Imports C1.C1Zip

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute runs tests one at a time, so the culture switch and translation reload in
''' the ja-JP test cannot overlap tests that expect English messages.
''' </summary>
Public Class ZipTests

  ''' <summary>
  ''' xUnit makes a new instance for each test, so every test gets its own random temp folder.
  ''' </summary>
  Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
  Private ReadOnly zip As New C1ZipUtil()

  Private Function MakeFile(ByVal name As String, ByVal text As String) As String
    Dim p As String = Path.Combine(dir, name)
    File.WriteAllText(p, text)
    Return p
  End Function

  <Fact>
  Public Sub CompressThisFileWritesAZipThatZipArchiveReads()
    ' 200 copies of a 24-character string, 4800 characters, so the deflate path has repeated data
    ' to compress.
    Dim text As String = String.Concat(Linq.Enumerable.Repeat("<item>compress me</item>", 200))
    Dim src As String = MakeFile("data.xml", text)
    Assert.True(zip.CompressThisFile(src))
    ' CompressThisFile puts data.zip beside data.xml, and the entry holds only the file name,
    ' without its folder.
    Using archive As ZipArchive = ZipFile.OpenRead(Path.Combine(dir, "data.zip"))
      Assert.Equal(1, archive.Entries.Count)
      Assert.Equal("data.xml", archive.Entries(0).FullName)
      Using r As New StreamReader(archive.Entries(0).Open())
        Assert.Equal(text, r.ReadToEnd())
      End Using
    End Using
  End Sub

  <Fact>
  Public Sub ExpandAllFilesReadsDeflatedAndStoredEntriesOfZipArchive()
    Dim zipPath As String = Path.Combine(dir, "other.zip")
    Dim deflated As String = String.Concat(Linq.Enumerable.Repeat("deflate ", 500))
    ' Builds the zip with System.IO.Compression, so C1Zip must read another writer's headers, one
    ' entry at Optimal and one at NoCompression.
    Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
      Using w As New StreamWriter(archive.CreateEntry("a.txt", CompressionLevel.Optimal).Open())
        w.Write(deflated)
      End Using
      Using w As New StreamWriter(archive.CreateEntry("sub/b.txt", CompressionLevel.NoCompression).Open())
        w.Write("stored")
      End Using
    End Using
    ' The folder ends in "/" because the expected paths are built by joining the folder and the
    ' file name directly.
    Dim outDir As String = Directory.CreateDirectory(Path.Combine(dir, "out")).FullName & "/"
    Assert.True(zip.ExpandAllFiles(outDir, zipPath))
    Assert.Equal(deflated, File.ReadAllText(outDir & "a.txt"))
    ' The entry is sub/b.txt, yet the file is expected directly in outDir.
    Assert.Equal("stored", File.ReadAllText(outDir & "b.txt"))
  End Sub

  <Fact>
  Public Sub ExpandThisFileRestoresTheXmlAndRefusesWhatIsNoZip()
    Dim src As String = MakeFile("round.xml", "<a>round trip</a>")
    zip.CompressThisFile(src)
    ' Deleting the source means only ExpandThisFile can bring round.xml back.
    File.Delete(src)
    Assert.True(zip.ExpandThisFile(Path.Combine(dir, "round.zip")))
    Assert.Equal("<a>round trip</a>", File.ReadAllText(src))

    ' The 33-byte text has no end-record signature, so C1ZipFile.Open throws "Central dir not
    ' found." and ExpandFile is expected to return False; a missing file fails in Open too.
    Assert.False(zip.ExpandFile(Path.Combine(dir, "x.xml"), MakeFile("plain.zip", "not a zip at all, just some text")))
    Assert.False(zip.ExpandFile(Path.Combine(dir, "x.xml"), Path.Combine(dir, "missing.zip")))
  End Sub

  <Fact>
  Public Sub ExtractRefusesDataWhoseCrcDoesNotMatch()
    Dim zipPath As String = Path.Combine(dir, "bad.zip")
    zip.CompressFile(zipPath, MakeFile("c.txt", "some text that will be damaged"))
    Dim bytes() As Byte = File.ReadAllBytes(zipPath)
    ' bytes.Length - 6 is the central directory offset in the 22-byte end record (no comment); 16
    ' bytes further, past signature, versions, flags, method, time and date, lies the entry's
    ' CRC-32.
    Dim crcAt As Integer = BitConverter.ToInt32(bytes, bytes.Length - 6) + 16   ' in the central directory
    ' Only the central copy changes, and Extract compares against that copy, so the CRC check
    ' fails and ExpandFile returns False.
    bytes(crcAt) = bytes(crcAt) Xor CByte(1)
    File.WriteAllBytes(zipPath, bytes)
    Assert.False(zip.ExpandFile(Path.Combine(dir, "c2.txt"), zipPath))
  End Sub

  <Fact>
  Public Sub EncryptedEntryNeedsThePasswordToExtract()
    Dim zipPath As String = Path.Combine(dir, "secret.zip")
    Dim zf As New C1ZipFile()
    zf.Create(zipPath)
    ' Password is set before Add, so the entry is written with flags bits 0 and 3.
    zf.Password = "s3cret"
    zf.Entries.Add(MakeFile("s.txt", "hidden text"))
    zf.Close()

    ' A fresh C1ZipFile has no Password, so Extract refuses before decrypting.
    zf = New C1ZipFile()
    zf.Open(zipPath)
    Assert.True(zf.Entries(0).IsEncrypted)
    Dim ex As IOException = Assert.Throws(Of IOException)(Sub() zf.Entries.Extract(0, Path.Combine(dir, "s1.txt")))
    Assert.Equal("Password not set: can't decrypt data.", ex.Message)
    zf.Password = "s3cret"
    zf.Entries.Extract(0, Path.Combine(dir, "s2.txt"))
    Assert.Equal("hidden text", File.ReadAllText(Path.Combine(dir, "s2.txt")))
  End Sub

  <Fact>
  Public Sub ErrorsComeBackInJapaneseUnderJaJP()
    ' The culture is saved so that the Finally block can restore it and reload the translations
    ' for the tests that follow.
    Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Try
      Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
      Localizer.LoadTranslations()
      ' "no zip" is 6 bytes, so the search starts at 6 - 22 = -16, the loop never runs, and Open
      ' throws the translated "Central dir not found.".
      Dim ex As IOException = Assert.Throws(Of IOException)(Sub() Call New C1ZipFile().Open(MakeFile("no.zip", "no zip")))
      Assert.Equal("中央のディレクトリが見つかりません。", ex.Message)
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
      Localizer.LoadTranslations()
    End Try
  End Sub

  <Fact>
  Public Sub FileNamesSwapXmlAndZip()
    Assert.Equal("c:/data/route.zip", zip.XMLToZipFilename("c:/data/route.xml"))
    Assert.Equal("c:/data/route.xml", zip.ZipToXMLFilename("c:/data/route.zip"))
    Assert.Equal("", zip.XMLToZipFilename(""))
    Assert.Equal("", zip.ZipToXMLFilename(""))
  End Sub

End Class
