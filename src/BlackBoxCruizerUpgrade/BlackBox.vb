Option Compare Text

Imports System.IO

Namespace BlackBoxCruizerUpgrade

''' <summary>
''' Holds the drive-detection result that the download form and the FTP helper share; both build
''' every BlackBox path from BlackBoxDiskDrive.
''' </summary>
Friend Module BlackBox

    Public BlackBoxDiskDriveFound As Boolean
    Public BlackBoxDiskDrive As String

    ''' <summary>
    ''' Scans drive letters C through Z (character codes 67 to 90) for BlackBox/PWLM.prc, and the
    ''' first drive where Dir finds it wins, for example "E:".
    ''' </summary>
    Public Function FindBB() As Boolean
        ' Drives that are empty or not ready can raise errors inside Dir; this skips them so the
        ' scan goes on.
        On Error Resume Next
        For i = 67 To 90
            Dim fname As String = Chr(i) & ":/BlackBox/PWLM.prc"
            Dim filename As String = Dir(fname, FileAttribute.Normal)
            If filename <> "" Then
                BlackBoxDiskDriveFound = True
                BlackBoxDiskDrive = Chr(i) & ":"
                Return BlackBoxDiskDriveFound
            End If
        Next
        ' When no drive matches, the drive is left empty and the caller stops before it builds any
        ' path.
        BlackBoxDiskDriveFound = False
        BlackBoxDiskDrive = ""
        Return BlackBoxDiskDriveFound
    End Function

    ''' <summary>
    ''' Creates the upgrade folder if it is missing, then deletes each file directly inside it;
    ''' subfolders are not touched. Any exception returns False.
    ''' </summary>
    Public Function ClearUpgradeFolder() As Boolean
        Dim FilesArray() As String
        Dim Index As Integer

        Try
            ' make sure the upgrade directory exists
            Directory.CreateDirectory(BlackBoxDiskDrive & "/upgrade")
            FilesArray = Directory.GetFiles(BlackBoxDiskDrive & "/upgrade")
            For Index = 0 To FilesArray.Length - 1
                File.Delete(FilesArray(Index))
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Module

End Namespace
