' Helpers that drive the launcher as its own start does: arguments through "<exe>.arguments",
' the service stand-in on the settings' URL.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Launcher
  ''' <summary>
  ''' The launcher's side files (.arguments, .settings, .log) sit beside this path and are shared by
  ''' all tests, which is why the assembly attribute runs tests one at a time.
  ''' </summary>
  Public ReadOnly _executable As String = New Uri(GetType(WelviRa.Routine).Assembly.CodeBase).LocalPath
  ''' <summary>
  ''' Climbs four folders up from the test output folder to reach the stubs folder, so this depends
  ''' on the output folder's depth.
  ''' </summary>
  Public ReadOnly _served As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "Served")
  Public ReadOnly _servedZip As String = Path.Combine(_served, "BRIGHT-Support", "Downloads", "BRIGHT-Support-Desktop.zip")

  Public Function mNewRoot() As String
    Dim lRoot As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
    Directory.CreateDirectory(lRoot)
    Return lRoot
  End Function

  Public Sub mWriteArguments(ByVal ParamArray iArguments As String())
    File.WriteAllLines(_executable & ".arguments", iArguments)
  End Sub

  ' Runs the routine with the given arguments and returns the labels of its steps.
  Public Function mRun(ByVal ParamArray iArguments As String()) As List(Of String)
    mWriteArguments(iArguments)
    Dim lLabels As New List(Of String)
    ' Runs the routine on the calling thread. The list keeps the text of each StateChange event in
    ' order and drops the percentage.
    Dim lRoutine As New WelviRa.Routine(New Form)
    AddHandler lRoutine.StateChange, Sub(iPercentage, iText) lLabels.Add(iText)
    lRoutine.mExecute()
    Return lLabels
  End Function

  ' Runs iAction while the service stand-in serves iFolder.
  Public Sub mWithService(ByVal iFolder As String, ByVal iAction As Action)
    Dim lUri As New Uri(New WelviRa.service.Index().Url)
    Dim lServer As Process = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Service.exe"), """" & lUri.ToString & """ """ & iFolder & """")
    Try
      ' Tries a TCP connect up to 50 times, 200 ms apart (about 10 seconds); if none succeeds,
      ' iAction still runs and fails on its own.
      For lTry As Integer = 1 To 50
        Try
          Using lClient As New Net.Sockets.TcpClient(lUri.Host, lUri.Port)
          End Using
          Exit For
        Catch ex As Net.Sockets.SocketException
          Threading.Thread.Sleep(200)
        End Try
      Next
      iAction()
    Finally
      ' Runs in Finally so the listener stops even when iAction throws; WaitForExit frees the port
      ' before the next test starts its own.
      lServer.Kill()
      lServer.WaitForExit()
    End Try
  End Sub

  Public Function mMd5(ByVal iFile As String) As String
    Using lMd5 = Security.Cryptography.MD5.Create()
      Return BitConverter.ToString(lMd5.ComputeHash(File.ReadAllBytes(iFile))).Replace("-", "")
    End Using
  End Function

  Public Function mWaitForFile(ByVal iFile As String) As String
    For lTry As Integer = 1 To 100
      ' Up to 100 tries, 100 ms apart; a file that exists but is still empty counts as not written
      ' yet, and after about 10 seconds the result is Nothing.
      If File.Exists(iFile) AndAlso New FileInfo(iFile).Length > 0 Then Return File.ReadAllText(iFile)
      Threading.Thread.Sleep(100)
    Next
    Return Nothing
  End Function
End Module
