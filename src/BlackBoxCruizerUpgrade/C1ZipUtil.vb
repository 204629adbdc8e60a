Option Compare Text

Imports C1.C1Zip

Namespace BlackBoxCruizerUpgrade

Public Class C1ZipUtil

    '   perform a file compress given a src filename, dst zip file
    Public Function CompressFile(ByVal dstFile As String, ByVal srcFile As String) As Boolean
        Dim zf As C1.C1Zip.C1ZipFile
        zf = New C1.C1Zip.C1ZipFile
        zf.Create(dstFile)
        zf.Open(dstFile)
        zf.Entries.Add(srcFile)
        zf.Close()
        Return True
    End Function

    '   perform a file expand given a src zip file, dst location
    Public Function ExpandAllFiles(ByVal dstLocation As String, ByVal srcFile As String) As Boolean
        Dim zf As C1.C1Zip.C1ZipFile
        Dim i As Integer
        Dim fileparts() As String

        ExpandAllFiles = True
        zf = New C1.C1Zip.C1ZipFile
        Try
            zf.Open(srcFile)
            For i = 0 To zf.Entries.Count - 1
                fileparts = zf.Entries(i).FileName.Split("/")
                zf.Entries.Extract(i, dstLocation & fileparts(fileparts.Length - 1))
            Next
            zf.Close()
        Catch
            ExpandAllFiles = False
        End Try
    End Function

    '   perform a file expand given a src zip file, dst filename
    Public Function ExpandFile(ByVal dstFile As String, ByVal srcFile As String) As Boolean
        Dim zf As C1.C1Zip.C1ZipFile
        ExpandFile = True
        zf = New C1.C1Zip.C1ZipFile
        Try
            zf.Open(srcFile)
            zf.Entries.Extract(0, dstFile)
            zf.Close()
        Catch
            ExpandFile = False
        End Try
    End Function

    '   compress the src file, create a corresponding zip file
    Public Function CompressThisFile(ByVal srcFile As String)
        Dim strNewFilename As String

        strNewFilename = Left(srcFile, srcFile.Length - 3) & "zip"
        Return Me.CompressFile(strNewFilename, srcFile)
    End Function

    '   expand the zip file to create a corresponding non zip file
    Public Function ExpandThisFile(ByVal srcFile As String)
        Dim strNewFilename As String

        strNewFilename = Left(srcFile, srcFile.Length - 3) & "xml"
        Return Me.ExpandFile(strNewFilename, srcFile)
    End Function

    '   turn an xml filename into a zip filename
    Public Function XMLToZipFilename(ByVal XMLFilename As String) As String
        '   depends on lowercase only xml / zip extensions
        If (XMLFilename <> "") Then
            Return Left(XMLFilename, XMLFilename.Length - 3) & "zip"
        Else
            Return ""
        End If
    End Function

    '   turn a zip filename into an xml filename
    Public Function ZipToXMLFilename(ByVal ZipFilename As String) As String
        If (ZipFilename <> "") Then
            Return Left(ZipFilename, ZipFilename.Length - 3) & "xml"
        Else
            Return ""
        End If
    End Function

End Class

End Namespace
