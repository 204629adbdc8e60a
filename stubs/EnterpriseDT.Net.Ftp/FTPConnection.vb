' Stand-in for EnterpriseDT.Net.Ftp's FTPConnection (outside code that no registry serves): only the
' members that FTPStub calls, handing the FTP work on to FluentFTP.
Imports FluentFTP

Namespace EnterpriseDT.Net.Ftp

Public Enum FTPConnectMode
  ACTIVE
  PASV
End Enum

Public Class FTPConnection

  Private client As FtpClient

  Public Property ServerAddress As String
  Public Property ConnectMode As FTPConnectMode = FTPConnectMode.PASV
  Public Property UserName As String
  Public Property Password As String

  Public Sub Connect()
    ' The port is fixed at 21 in this stub, whereas the library's FTPConnection takes it from its
    ' ServerPort property.
    client = New FtpClient(ServerAddress, UserName, Password, 21)
    client.Config.DataConnectionType = If(ConnectMode = FTPConnectMode.ACTIVE, FtpDataConnectionType.PORT, FtpDataConnectionType.PASV)
    client.Connect()
  End Sub

  Public Property ServerDirectory As String
    Get
      Return client.GetWorkingDirectory()
    End Get
    Set(ByVal value As String)
      client.SetWorkingDirectory(value)
    End Set
  End Property

  Public Function GetFiles() As String()
    Return client.GetNameListing()
  End Function

  Public Sub DownloadFile(ByVal localPath As String, ByVal remoteFile As String)
    If client.DownloadFile(localPath, remoteFile) = FtpStatus.Failed Then
      Throw New System.IO.IOException("Download failed: " & remoteFile)
    End If
  End Sub

  Public Sub Close()
    client.Dispose()
  End Sub

End Class

End Namespace
