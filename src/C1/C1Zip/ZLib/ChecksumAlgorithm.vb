Namespace C1.C1Zip.ZLib
' Base of the checksums (Adler-32, CRC-32) that the zip streams keep over their data
MustInherit Class ChecksumAlgorithm
End Class
End Namespace
