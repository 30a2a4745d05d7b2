Public Class RoutineTests

  <Fact>
  Public Sub mRootComesFromArgumentsFileThenFromSettings()
    Dim lRoot As String = mNewRoot()
    mRun("/root:" & lRoot)
    ' The routine must delete the arguments file once read and store the root in the settings
    ' file. The second run, with no arguments, must find the root there and rebuild the removed
    ' tools folder.
    Assert.False(File.Exists(_executable & ".arguments"))
    Assert.Equal(lRoot, File.ReadAllText(_executable & ".settings").Trim)

    Directory.Delete(Path.Combine(lRoot, "BRIGHT-Tool"), True)
    mRun()
    Assert.True(File.Exists(Path.Combine(lRoot, "BRIGHT-Tool", "7za.exe")))
  End Sub

  <Fact>
  Public Sub mWaitWaitsForTheProcessToEnd()
    ' A process that lives six seconds; HasExited just after mRun shows that "/wait:<id>" held the
    ' routine until that process ended.
    Dim lProcess As Process = Process.Start("sleep", "6")
    mRun("/root:" & mNewRoot(), "/wait:" & lProcess.Id)
    Assert.True(lProcess.HasExited)
  End Sub

  <Fact>
  Public Sub mRunWritesStartMenuShortcut()
    Dim lRoot As String = mNewRoot()
    ' The backslash stays inside one path segment as written. With the stub link object the
    ' shortcut is plain text, so ReadAllText can check its target and hotkey.
    Dim lFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.StartMenu), "Programs\BRIGHT Software B.V")
    Dim lShortcut As String = Path.Combine(lFolder, "BRIGHT-Support.lnk")
    If File.Exists(lShortcut) Then File.Delete(lShortcut)

    Assert.Contains("Loading tools info..", mRun("/root:" & lRoot))
    Dim lText As String = File.ReadAllText(lShortcut)
    Assert.Contains(Path.Combine(lRoot, "BRIGHT-Support", "BRIGHT-Support.exe"), lText)
    Assert.Contains("1602", lText)
  End Sub

  <Fact>
  Public Sub mFirstUpdateInstallsAndStartsApplication()
    ' A root name containing a space checks that the paths handed to the tools and to the started
    ' application survive quoting.
    Dim lRoot As String = Directory.CreateDirectory(Path.Combine(mNewRoot(), "BRIGHT Root")).FullName
    mWithService(_served, Sub() mRun("/root:" & lRoot, "/update"))

    Dim lZip As String = Path.Combine(lRoot, "BRIGHT-Install", "Download", "BRIGHT-Support-Desktop.zip")
    Dim lApplication As String = Path.Combine(lRoot, "BRIGHT-Support", "Application")
    Dim lStarter As String = Path.Combine(lRoot, "BRIGHT-Support", "BRIGHT-Support.exe")
    ' The downloaded zip must match the served one byte for byte. Version.md5 must hold its MD5 in
    ' the uppercase hex that mMd5 produces. The starter must be a copy of the launcher itself,
    ' with its config and settings files beside it.
    Assert.Equal(mMd5(_servedZip), mMd5(lZip))
    Assert.Equal(mMd5(lZip), File.ReadAllText(Path.Combine(lApplication, "Version.md5")))
    Assert.Equal(mMd5(_executable), mMd5(lStarter))
    Assert.True(File.Exists(lStarter & ".config"))
    Assert.True(File.Exists(lStarter & ".settings"))
    Assert.True(New FileInfo(Path.Combine(lRoot, "BRIGHT-Tool", "7za.exe")).Length > 0)
    Assert.True(New FileInfo(Path.Combine(lRoot, "BRIGHT-Tool", "wget.exe")).Length > 0)
    Assert.Contains("/root:" & lRoot, mWaitForFile(Path.Combine(lApplication, "BRIGHT-Support-Desktop-Application.exe.commandline")))
  End Sub

  <Fact>
  Public Sub mUpdateUnpacksArchiveWithManyFiles()
    Dim lServed As String = mNewRoot()
    Dim lZip As String = Path.Combine(lServed, "BRIGHT-Support", "Downloads", "BRIGHT-Support-Desktop.zip")
    Directory.CreateDirectory(Path.GetDirectoryName(lZip))
    File.Copy(_servedZip, lZip)
    Using lArchive As New Compression.ZipArchive(File.Open(lZip, FileMode.Open), Compression.ZipArchiveMode.Update)
      For lIndex As Integer = 1 To 1000
        ' A thousand empty entries with 100-character names make the extraction output long. The
        ' 60-second wait below turns a routine that never finishes into a test failure rather than
        ' a stuck run.
        lArchive.CreateEntry("Data/" & lIndex.ToString.PadLeft(100, "0"c))
      Next
    End Using

    Dim lRoot As String = mNewRoot()
    mWithService(lServed, Sub() Assert.True(Task.Run(Sub() mRun("/root:" & lRoot, "/update")).Wait(60000)))
    Assert.Equal(mMd5(lZip), File.ReadAllText(Path.Combine(lRoot, "BRIGHT-Support", "Application", "Version.md5")))
  End Sub

  <Fact>
  Public Sub mSecondUpdateWithUnchangedZipDownloadsNothing()
    Dim lRoot As String = mNewRoot()
    Dim lZip As String = Path.Combine(lRoot, "BRIGHT-Install", "Download", "BRIGHT-Support-Desktop.zip")
    Dim lLabels As List(Of String) = Nothing
    mWithService(_served, Sub()
                            mRun("/root:" & lRoot, "/update")
                            ' Backdating the zip shows whether it was fetched again: a second
                            ' download would replace the file and with it this write time.
                            File.SetLastWriteTimeUtc(lZip, New DateTime(2000, 1, 1))
                            lLabels = mRun("/root:" & lRoot, "/update")
                          End Sub)

    Assert.Equal(New DateTime(2000, 1, 1), File.GetLastWriteTimeUtc(lZip))
    Assert.DoesNotContain("Failed download update..", lLabels)
    Assert.Contains("Ready..", lLabels)
  End Sub

  <Fact>
  Public Sub mMissingFileOnServerReportsAndGoesOn()
    Dim lLabels As List(Of String) = Nothing
    mWithService(mNewRoot(), Sub() lLabels = mRun("/root:" & mNewRoot(), "/update"))

    ' With an empty served folder the download step fails. An index above zero means it was not
    ' the first step, and the next label must be the starter update, so the routine reports and
    ' carries on.
    Dim lFailed As Integer = lLabels.IndexOf("Failed download update..")
    Assert.True(lFailed > 0)
    Assert.Equal("Updating starter..", lLabels(lFailed + 1))
  End Sub

  <Fact>
  Public Sub mGetFileAsyncRaisesCompletedWithResult()
    Dim lArgs As WelviRa.service.mGetFileCompletedEventArgs = Nothing
    mWithService(_served, Sub()
                            Dim lService As New WelviRa.NServices.Index
                            lService.Credentials = New Net.NetworkCredential("BRIGHT", "SERVICE_PASSWORD")
                            Dim lDone As New Threading.ManualResetEvent(False)
                            AddHandler lService.mGetFileCompleted, Sub(iSender, iArgs)
                                                                     lArgs = iArgs
                                                                     lDone.Set()
                                                                   End Sub
                            lService.mGetFileAsync(New WelviRa.service.GetFile_Request With {.pFilePath = "BRIGHT-Support\Downloads\BRIGHT-Support-Desktop.zip"})
                            ' Waits at most 20 seconds; if the event never fires, lArgs stays
                            ' Nothing and the final assert throws NullReferenceException.
                            lDone.WaitOne(20000)
                          End Sub)

    Assert.Equal(mMd5(_servedZip), lArgs.Result.pFile.pMd5)
  End Sub
End Class
