' Stand-in for the application that the launcher starts: it records the arguments it was
' started with, one a line, in "<exe>.commandline" beside itself.
Module Program
  Sub Main(ByVal iArguments As String())
    IO.File.WriteAllLines(Reflection.Assembly.GetExecutingAssembly.Location & ".commandline", iArguments)
  End Sub
End Module
