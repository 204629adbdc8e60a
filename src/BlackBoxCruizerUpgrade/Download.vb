Imports System.IO

Namespace BlackBoxCruizerUpgrade

Public Class Download

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Runs the whole upgrade in one click: it finds the BlackBox, empties its upgrade folder,
    ''' downloads upgrade.zip over FTP, unzips it in place and deletes the archive. Each End
    ''' statement closes the application at once, including after success.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' Hiding the button stops a second run while this handler blocks the UI thread.
        btnStart.Visible = False
        btnStart.Refresh()
        If FindBB() Then
            lblFindBB.Text = "BlackBox Found On Drive " & BlackBoxDiskDrive
            lblFindBB.Refresh()
            lblDownloadTitle.Visible = True
            lblDownloadTitle.Refresh()
        Else
            MsgBox("BlackBox Not Connected To This PC.")
            End
        End If

        ' Refresh and DoEvents repaint the status label before the next blocking step starts.
        lblDownloadTitle.Text = "Emptying upgrade folder. Please Wait..."
        lblDownloadTitle.Refresh()
        Application.DoEvents()
        If ClearUpgradeFolder() Then
            ' The bootinstall folder is only created here, and a failure to create it is ignored
            ' rather than stopping the upgrade.
            Try
                ' make sure the bootinstall directory exists
                Directory.CreateDirectory(BlackBoxDiskDrive & "/bootinstall")
            Catch
            End Try

            Try
                lblDownloadTitle.Text = "Downloading upgrade. Please Wait..."
                lblDownloadTitle.Refresh()
                Application.DoEvents()
                ' GetUpgradeZipFile saves upgrade.zip into the upgrade folder emptied above, which
                ' is the exact path that ExpandAllFiles reads below.
                If FTPStub.GetUpgradeZipFile("/Cruizer/Upgrade/") = False Then
                    MsgBox("Unable to download the upgrade files")
                    End
                End If
            Catch
                MsgBox("The program was unable to download the upgrade.")
                End
            End Try

            lblDownloadTitle.Text = "Unzipping files. Please Wait..."
            lblDownloadTitle.Refresh()
            Application.DoEvents()
            Try
                Dim zip As New C1ZipUtil()
                If zip.ExpandAllFiles(BlackBoxDiskDrive & "/upgrade/", BlackBoxDiskDrive & "/upgrade/upgrade.zip") = False Then
                    MsgBox("The program was unable to unzip the upgrade file.")
                    End
                End If
                ' Removing the archive after extraction leaves only the unpacked files in the
                ' upgrade folder.
                File.Delete(BlackBoxDiskDrive & "/upgrade/upgrade.zip")
            Catch ex As Exception
                MsgBox("The program was unable to unzip the upgrade file.")
                End
            End Try

            MsgBox("Upgraded software downloaded to your BlackBox.")

        Else
            ' Reached when ClearUpgradeFolder returned False; the End that follows closes the
            ' program in both branches.
            MsgBox("The program was unable to empty the upgrade folder on your BlackBox.")
        End If
        End
    End Sub
End Class

End Namespace
