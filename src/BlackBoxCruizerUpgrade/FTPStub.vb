Imports EnterpriseDT.Net.Ftp

Namespace BlackBoxCruizerUpgrade

Friend Class FTPStub

    ''' <summary>
    ''' Connects in active mode to the configured server and changes to foldername. If that folder
    ''' lists any file, it downloads upgrade.zip into the BlackBox upgrade folder. It returns False
    ''' for an empty folder or for any exception, and Finally closes the connection in every case.
    ''' </summary>
    Public Shared Function GetUpgradeZipFile(ByVal foldername As String) As Boolean
        Dim f As FTPConnection = Nothing
        Try

            f = New FTPConnection
            f.ServerAddress = My.Settings.FtpServerAddress
            f.ConnectMode = FTPConnectMode.ACTIVE
            f.UserName = "YOUR_FTP_USER"
            f.Password = "YOUR_FTP_PASSWORD"
            f.Connect()
            f.ServerDirectory = foldername

            Dim files() As String

            files = f.GetFiles()
            If files.Length <> 0 Then
                f.DownloadFile(BlackBoxDiskDrive & "/upgrade/upgrade.zip", "upgrade.zip")
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            f.Close()
        End Try
    End Function

End Class

End Namespace
