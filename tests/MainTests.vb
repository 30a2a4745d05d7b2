''' <summary>
''' Shows the launcher window on a separate STA thread and checks its labels, progress bar and text
''' box from the test thread, polling until a failure appears or the thread ends. The arguments file
''' written before mShow decides the path. An empty root fails at the start step with the download
''' error. No arguments and no settings file open a folder picker. A root with the application
''' already in place lets the window close on its own. Each test either closes the form or waits for
''' it to close, so the window thread ends.
''' </summary>
Public Class MainTests

  ' Runs the launcher's window on its own thread, as the program's start does.
  Private Function mShow(ByRef oForm As WelviRa.Main) As Threading.Thread
    Dim lForm As New WelviRa.Main
    ' The apartment state is set before Start because it cannot change once the thread runs;
    ' Application.Run gives the form its message loop on that thread.
    Dim lThread As New Threading.Thread(Sub() Application.Run(lForm))
    lThread.SetApartmentState(Threading.ApartmentState.STA)
    lThread.Start()
    oForm = lForm
    Return lThread
  End Function

  Private Function mControl(ByVal iForm As WelviRa.Main, ByVal iName As String) As Control
    Return iForm.Controls.Find(iName, True)(0)
  End Function

  <Fact>
  Public Sub mFailureShowsErrorAndWaitsForClose()
    mWriteArguments("/root:" & mNewRoot())
    Dim lForm As WelviRa.Main = Nothing
    Dim lThread As Threading.Thread = mShow(lForm)
    Dim lState As Control = mControl(lForm, "wLblState")
    ' Polls up to 300 times, 100 ms apart (about 30 seconds), for the failed suffix; a timeout
    ' then shows up as a text mismatch in the assert below.
    For lTry As Integer = 1 To 300
      If lState.Text.EndsWith(" - Failed") Then Exit For
      Threading.Thread.Sleep(100)
    Next

    Assert.Equal("Starting application.. - Failed", lState.Text)
    ' The start step is expected to stop the bar at 80 when it fails.
    Assert.Equal(80, CType(mControl(lForm, "wPgbState"), ProgressBar).Value)
    Dim lText As Control = mControl(lForm, "wTxtState")
    Assert.True(lText.Visible)
    Assert.Contains("Failed download update..", lText.Text)
    ' The last line that starts with "System." is taken as the exception text, and the same text
    ' must appear in the log beside the executable.
    Dim lError As String = lText.Text.Split({vbCrLf}, StringSplitOptions.None).Last(Function(iLine) iLine.StartsWith("System."))
    Assert.Contains(lError, File.ReadAllText(_executable & ".log"))
    Assert.True(lThread.IsAlive)

    ' The click goes through Invoke so it runs on the window's own thread; the window stays open
    ' after a failure until the close button ends the thread.
    lForm.Invoke(Sub() CType(mControl(lForm, "wBtnClose"), Button).PerformClick())
    Assert.True(lThread.Join(10000))
  End Sub

  <Fact>
  Public Sub mCancelledFolderPickerFails()
    File.Delete(_executable & ".settings")
    mWriteArguments()
    Dim lForm As WelviRa.Main = Nothing
    Dim lThread As Threading.Thread = mShow(lForm)
    Dim lState As Control = mControl(lForm, "wLblState")
    For lTry As Integer = 1 To 300
      ' Any open form other than the launcher is taken to be the folder picker. Closing it on its
      ' own thread counts as cancelling, and the next poll finds the failure.
      Dim lPicker As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(iForm) iForm IsNot lForm)
      If lPicker IsNot Nothing Then lPicker.Invoke(Sub() lPicker.Close())
      If lState.Text.EndsWith(" - Failed") Then Exit For
      Threading.Thread.Sleep(100)
    Next

    Assert.Equal("Loading root location.. - Failed", lState.Text)
    Assert.Contains("No BRIGHT folder selected", mControl(lForm, "wTxtState").Text)
    lForm.Invoke(Sub() lForm.Close())
    Assert.True(lThread.Join(10000))
  End Sub

  <Fact>
  Public Sub mReadyClosesWindow()
    Dim lRoot As String = mNewRoot()
    Dim lApplication As String = Path.Combine(lRoot, "BRIGHT-Support", "Application")
    Directory.CreateDirectory(lApplication)
    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRIGHT-Support-Desktop-Application.exe"), Path.Combine(lApplication, "BRIGHT-Support-Desktop-Application.exe"))
    mWriteArguments("/root:" & lRoot)
    Dim lForm As WelviRa.Main = Nothing
    Dim lThread As Threading.Thread = mShow(lForm)
    Dim lState As Control = mControl(lForm, "wLblState")
    Dim lVersion As Control = mControl(lForm, "wLblVersion")

    ' Nothing closes the window here: after "Ready.." it must close by itself within 30 seconds,
    ' which ends its thread.
    Assert.True(lThread.Join(30000))
    Assert.Equal("Ready..", lState.Text)
    Assert.Equal("v" & FileVersionInfo.GetVersionInfo(_executable).FileVersion, lVersion.Text)
  End Sub
End Class
