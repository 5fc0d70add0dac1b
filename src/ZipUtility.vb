''' <summary>
''' Decompresses a gzip file holding one file into a destination path; on any failure it deletes the
''' partial output and rethrows, so callers see the original exception.
''' </summary>
Public Class ZipUtility

    '更新檔是以 gzip 壓縮的單一檔案
    Public Sub DecompressFile(ByVal SourceFile As String, ByVal DestinationFile As String)
        Try
            Using Source As FileStream = File.OpenRead(SourceFile),
                  Unzip As New GZipStream(Source, CompressionMode.Decompress),
                  Destination As FileStream = File.Create(DestinationFile)
                Unzip.CopyTo(Destination)
            End Using
        Catch
            If File.Exists(DestinationFile) Then File.Delete(DestinationFile)
            Throw
        End Try
    End Sub

End Class
