' Stand-in for the 7-Zip command line, for what the launcher asks of it:
' x "<zip>" -o"<folder>" -aoa (extract all, overwrite all), with the framework's zip classes.
' Like the tool, it prints a line for each file it extracts. A bad archive ends with a message
' and exit code 2.
Imports System.IO
Imports System.IO.Compression

Module Program
  Function Main(ByVal iArguments As String()) As Integer
    Try
      Dim lFolder As String = iArguments.First(Function(iArgument) iArgument.StartsWith("-o")).Substring(2)
      Using lArchive As ZipArchive = ZipFile.OpenRead(iArguments(1))
        For Each lEntry As ZipArchiveEntry In lArchive.Entries
          Dim lTarget As String = Path.Combine(lFolder, lEntry.FullName)
          Console.WriteLine("Extracting  " & lEntry.FullName)
          Directory.CreateDirectory(Path.GetDirectoryName(lTarget))
          If lEntry.Name <> "" Then lEntry.ExtractToFile(lTarget, True)
        Next
      End Using
      Return 0
    Catch ex As Exception
      Console.Error.WriteLine("ERROR: " & ex.Message)
      Return 2
    End Try
  End Function
End Module
