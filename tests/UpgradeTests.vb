Imports BlackBoxCruizerUpgrade

' The upgrade job as btnStart_Click joins it, against the FTP server of .ci/ftp-server on 127.0.0.1
' (tests/App.config points My.Settings there), with a stand-in stick: a folder "E:" in the current folder.
Public Class UpgradeTests
  Implements IDisposable

  Private ReadOnly oldDir As String = Environment.CurrentDirectory
  Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

  Public Sub New()
    Environment.CurrentDirectory = dir
    ' Mono's settings provider reads no .config in a test domain, which has no entry assembly: the
    ' server address is taken from this assembly's .config (tests/App.config) here.
    Dim section = CType(Configuration.ConfigurationManager.GetSection("applicationSettings/My.MySettings"), Configuration.ClientSettingsSection)
    My.MySettings.Default("FtpServerAddress") = section.Settings.Get("FtpServerAddress").Value.ValueXml.InnerText
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Environment.CurrentDirectory = oldDir
  End Sub

  Private Sub MakeStick()
    Directory.CreateDirectory("E:/BlackBox")
    Directory.CreateDirectory("E:/upgrade")
    File.WriteAllText("E:/BlackBox/PWLM.prc", "old program")
    File.WriteAllText("E:/upgrade/old.txt", "left from the last upgrade")
  End Sub

  <Fact>
  Public Sub StartMakesTheDownloadWindowWithItsButton()
    Using form As New Download()
      Assert.Equal("BlackBox Cruizer Upgrade", form.Text)
      Assert.Contains(form.btnStart, form.Controls.Cast(Of Windows.Forms.Control)())
      Assert.StartsWith("Insert BlackBox USB Stick", form.btnStart.Text)
    End Using
  End Sub

  <Fact>
  Public Sub UpgradeFindsStickClearsItDownloadsAndUnzips()
    MakeStick()
    Assert.True(FindBB())
    Assert.Equal("E:", BlackBoxDiskDrive)
    Assert.True(ClearUpgradeFolder())
    Assert.Empty(Directory.GetFiles("E:/upgrade"))
    Directory.Delete("E:/upgrade")
    Assert.True(ClearUpgradeFolder())   ' a stick with no upgrade folder yet
    Assert.True(Directory.Exists("E:/upgrade"))

    Assert.True(FTPStub.GetUpgradeZipFile("/Cruizer/Upgrade/"))
    Dim expected As New Collections.Generic.Dictionary(Of String, String)
    Using archive As ZipArchive = ZipFile.OpenRead("E:/upgrade/upgrade.zip")
      For Each entry As ZipArchiveEntry In archive.Entries
        Using r As New StreamReader(entry.Open())
          expected(entry.Name) = r.ReadToEnd()
        End Using
      Next
    End Using
    Assert.Equal(2, expected.Count)

    Assert.True(New C1ZipUtil().ExpandAllFiles(BlackBoxDiskDrive & "/upgrade/", BlackBoxDiskDrive & "/upgrade/upgrade.zip"))
    For Each pair In expected
      Assert.Equal(pair.Value, File.ReadAllText("E:/upgrade/" & pair.Key))
    Next
  End Sub

  <Fact>
  Public Sub DownloadFromAFolderTheServerLacksFails()
    MakeStick()
    FindBB()
    Assert.False(FTPStub.GetUpgradeZipFile("/Cruizer/NoSuchFolder/"))
    Assert.False(File.Exists("E:/upgrade/upgrade.zip"))
  End Sub

  <Fact>
  Public Sub FindBBFailsWithoutTheStick()
    Assert.False(FindBB())
    Assert.Equal("", BlackBoxDiskDrive)
  End Sub

End Class
