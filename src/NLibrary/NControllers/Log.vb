Namespace NLibrary.NControllers
''' <summary>
''' Appends errors to "&lt;exe&gt;.log" beside the executable. Writing the log never throws.
''' </summary>
Public Class Log

#Region "Functions"
    Public Shared Sub mWrite(ByVal iException As Exception)
        Try
            Dim lFile As String = New Uri(Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath & ".log"
            IO.File.AppendAllText(lFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & iException.ToString & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
