' Stand-in for Wget: downloads the one URL given on its command line into the current folder.
Module Program
  Sub Main(ByVal iArguments As String())
    Dim lUri As New Uri(iArguments(0))
    Using lClient As New Net.WebClient
      lClient.DownloadFile(lUri, IO.Path.GetFileName(lUri.LocalPath))
    End Using
  End Sub
End Module
