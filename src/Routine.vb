Imports System.IO
Imports WelviRa.NLibrary

''' <summary>
''' Runs the launcher sequence: it resolves the root folder, extracts helper tools, downloads and
''' unpacks the application when needed, keeps a starter copy of itself, then starts the
''' application. Progress and failures are reported through StateChange.
''' </summary>
Public Class Routine
#Region "Declares"
  ''' <summary>
  ''' Win32 window lookup, used by mFocus when the process reports no main window handle.
  ''' </summary>
  Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

  Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Long
#End Region


#Region "Constructors"
  ''' <summary>
  ''' The form is kept so the folder dialog can be marshalled onto its UI thread when mExecute runs
  ''' on a worker thread.
  ''' </summary>
  Public Sub New(ByVal iForm As Form)
    _form = iForm
  End Sub
#End Region

#Region "Initializing Functions"
  ''' <summary>
  ''' Steps run in a fixed order: executable paths come first because permission restart and
  ''' argument parsing use them, and the root must be known before the application, starter and tool
  ''' paths that are combined with it.
  ''' </summary>
  Public Sub mExecute()
    Try
      RaiseEvent StateChange(5, "Loading executable information..")
      mLoadExecutable()

      RaiseEvent StateChange(1, "Load permissions..")
      mLoadPermissions()

      ' When an elevated copy was started, this instance does no work and only reports ready; the
      ' caller can then block in mWaitProcessFinish.
      If Not _permissionRestarted Then
        RaiseEvent StateChange(10, "Checking for wait process..")
        mLoadWait()

        RaiseEvent StateChange(20, "Loading root location..")
        mLoadRoot()

        RaiseEvent StateChange(25, "Loading application info..")
        mLoadApplication()

        RaiseEvent StateChange(30, "Loading starter info..")
        mLoadStarter()

        RaiseEvent StateChange(35, "Loading tools info..")
        mLoadTools()

        ' Example: on a first run the application exe does not exist yet, so the zip is
        ' downloaded, the starter copied and the archive extracted; later runs skip this unless
        ' /update is passed.
        If (Not _applicationFile.Exists) OrElse mGetArguments().ContainsKey("update") Then
          RaiseEvent StateChange(40, "Loading download info..")
          mLoadDownload()

          RaiseEvent StateChange(50, "Updating starter..")
          mUpdateStarter()

          RaiseEvent StateChange(70, "Updating application..")
          mUpdateApplication()
        End If

        RaiseEvent StateChange(80, "Starting application..")
        mStartApplication()
      End If

      ' Only a run that reaches this point sets pResultClose; a failure leaves it False.
      mSetReady()
      RaiseEvent StateChange(100, "Ready..")

    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
      _resultExeption = ex
      ' A percentage of -1 signals a fatal failure, with the exception available through
      ' pResultException.
      RaiseEvent StateChange(-1, Nothing)
    End Try
  End Sub
#End Region

#Region "Functions"
  Public Sub mWaitProcessFinish()
    ' Blocks only when this instance launched an elevated copy and got a Process object back.
    If _permissionRestarted AndAlso _permissionProcess IsNot Nothing Then
      _permissionProcess.WaitForExit()
    End If
  End Sub

  Private Sub mLoadExecutable()
    ' CodeBase is a file URI; LocalPath turns it into a normal file system path.
    Dim lUri As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
    Dim lExecutableFile As String = lUri.LocalPath

    _executableFile = New FileInfo(lExecutableFile)
    _executableDirectory = _executableFile.Directory

    ' The settings and arguments files sit beside the executable, e.g.
    ' C:\App\Starter.exe.settings.
    _executableSettings = New FileInfo(lExecutableFile & ".settings")
    _executableArguments = New FileInfo(lExecutableFile & ".arguments")
  End Sub

  ''' <summary>
  ''' Relaunches this executable through the runas verb to get elevation, passing the same arguments
  ''' plus /runas. Any failure, such as a declined elevation prompt, is swallowed, so the run
  ''' continues unelevated.
  ''' </summary>
  Private Sub mLoadPermissions()
    Try
      If mIsAdministrator() Then Exit Sub
      ' The /runas marker stops an elevated copy from relaunching itself again even if it still
      ' lacks the administrator role.
      If mGetCommandLineArgs.Contains("/runas") Then Exit Sub

      Dim lArguments As List(Of String) = mGetCommandLineArgs()
      lArguments.Add("/runas")

      Dim lProcessStartInfo As New ProcessStartInfo
      lProcessStartInfo.WorkingDirectory = Environment.CurrentDirectory
      lProcessStartInfo.FileName = _executableFile.FullName
      lProcessStartInfo.Arguments = mJoinArguments(lArguments)
      lProcessStartInfo.UseShellExecute = True
      lProcessStartInfo.Verb = "runas"
      _permissionProcess = Process.Start(lProcessStartInfo)
      _permissionRestarted = True
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' /wait:&lt;pid&gt; makes this run wait up to 30 seconds for that process to end; mUpdateStarter
  ''' passes it to a temporary copy so the original can release the starter file first. An unknown
  ''' id or non-numeric value throws and is only logged.
  ''' </summary>
  Private Sub mLoadWait()
    Try
      Dim lArguments = mGetArguments()
      If Not lArguments.ContainsKey("wait") Then Exit Sub
      Dim lProcessInfo = Process.GetProcessById(CType(lArguments.Item("wait"), Integer))
      If lProcessInfo Is Nothing Then Exit Sub
      lProcessInfo.WaitForExit(30000)
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Tries three sources in order: the /root argument, the settings file, then a folder dialog.
  ''' Each block uses Exit Try to skip once a valid directory is known. The result is written back
  ''' to the settings file so later runs skip the dialog.
  ''' </summary>
  Private Sub mLoadRoot()
    'Load root from arguments information
    Try
      If _rootDirectory IsNot Nothing AndAlso _rootDirectory.Exists Then Exit Try
      Dim lArguments As IDictionary(Of String, String) = mGetArguments()

      If lArguments.ContainsKey("root") Then
        _rootDirectory = New DirectoryInfo(lArguments.Item("root"))
        ' A root argument pointing to a missing folder is dropped so the settings file is tried
        ' next.
        If Not _rootDirectory.Exists Then _rootDirectory = Nothing
      End If
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try

    'Load root from configuration
    Try
      If _rootDirectory IsNot Nothing AndAlso _rootDirectory.Exists Then Exit Try
      If Not _executableSettings.Exists Then Exit Try

      Using lReader As New StreamReader(_executableSettings.FullName)
        ' Trim removes the line break that WriteLine adds when the root is saved below.
        _rootDirectory = New DirectoryInfo(lReader.ReadToEnd.Trim)
        If Not _rootDirectory.Exists Then _rootDirectory = Nothing
      End Using
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try

    'Select the root manually
    Try
      If _rootDirectory IsNot Nothing AndAlso _rootDirectory.Exists Then Exit Try

      Dim lFolderName As String = mGetFolder("Please select the BRIGHT folder..", "C:\BRIGHT")
      ' A cancelled dialog returns Nothing, leaving the root unset.
      If lFolderName IsNot Nothing Then _rootDirectory = New DirectoryInfo(lFolderName)
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try

    ' Reached when all three sources failed, which aborts mExecute with state -1.
    If _rootDirectory Is Nothing Then
      Throw New Exception("No BRIGHT folder selected")
    End If

    ' Only the dialog choice is kept without an existence check, so only that path can need
    ' creating here.
    If Not _rootDirectory.Exists Then
      _rootDirectory.Create()
    End If

    'Safe root locaton
    Try
      Using lWriter As New StreamWriter(_executableSettings.FullName)
        lWriter.WriteLine(_rootDirectory.FullName)
      End Using
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the embedded archive and download tools into a tool folder under the root on every run,
  ''' deleting old copies first. Extraction failures are only logged, so callers must check the
  ''' FileInfo state afterwards.
  ''' </summary>
  Private Sub mLoadTools()
    'Load tools
    Dim lToolDirectory As String = System.IO.Path.Combine(_rootDirectory.FullName, "BRIGHT-Tool")
    _toolDirectory = New DirectoryInfo(lToolDirectory)
    If Not _toolDirectory.Exists Then _toolDirectory.Create()

    Dim lToolFileZip As String = Path.Combine(lToolDirectory, "7za.exe")
    Dim lToolFileWget As String = Path.Combine(lToolDirectory, "wget.exe")

    _toolFileZip = New FileInfo(lToolFileZip)
    _toolFileWget = New FileInfo(lToolFileWget)

    Try
      ' mDelete waits until the file is really gone so File.Create below does not collide with a
      ' pending delete.
      If _toolFileZip.Exists Then mDelete(_toolFileZip.FullName)
      If _toolFileWget.Exists Then mDelete(_toolFileWget.FullName)

      Dim lAssembly = Reflection.Assembly.GetExecutingAssembly
      Using lBinaryReader = lAssembly.GetManifestResourceStream("WelviRa.7za.exe")
        Using lBinaryWriter = File.Create(_toolFileZip.FullName)
          Dim lBuffer(8192) As Byte
          ' Copies the resource stream in chunks until Read returns zero at its end.
          While True
            Dim lRead As Integer = lBinaryReader.Read(lBuffer, 0, lBuffer.Length)
            If lRead <= 0 Then Exit While
            lBinaryWriter.Write(lBuffer, 0, lRead)
          End While
        End Using
      End Using

      Using lBinaryReader = lAssembly.GetManifestResourceStream("WelviRa.wget.exe")
        Using lBinaryWriter = File.Create(_toolFileWget.FullName)
          Dim lBuffer(8192) As Byte
          While True
            Dim lRead As Integer = lBinaryReader.Read(lBuffer, 0, lBuffer.Length)
            If lRead <= 0 Then Exit While
            lBinaryWriter.Write(lBuffer, 0, lRead)
          End While
        End Using
      End Using
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try


    ' FileInfo caches its state from construction; Refresh makes Exists reflect the files just
    ' written.
    _toolFileZip.Refresh()
    _toolFileWget.Refresh()
  End Sub

  ''' <summary>
  ''' Requests the application zip from the web service, sending the MD5 of any local copy. A
  ''' response without content means the local copy is current. Failures raise a non-fatal
  ''' StateChange and mExecute continues with the existing files.
  ''' </summary>
  Private Sub mLoadDownload()
    Try
      ' Installed process-wide: only server certificates without any policy error are accepted.
      System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf mValidCertificate)

      Dim lUsingProxy As Boolean = False
      Try
        Dim lURL = My.Settings.URL
        ' GetProxy returns the URL itself when no proxy applies, so any other result means a proxy
        ' is in use.
        lUsingProxy = Not Object.Equals(System.Net.WebRequest.DefaultWebProxy.GetProxy(New Uri(lURL)), lURL)
      Catch ex As Exception
        NLibrary.NControllers.Log.mWrite(ex)
      End Try

      Dim lDirectory As String = System.IO.Path.Combine(System.IO.Path.Combine(_rootDirectory.FullName, "BRIGHT-Install"), "Download")
      _downloadDirectory = New System.IO.DirectoryInfo(lDirectory)
      If Not _downloadDirectory.Exists Then _downloadDirectory.Create()

      Dim lFilePath As String = Path.Combine(lDirectory, "BRIGHT-Support-Desktop.zip")
      Dim lFileServerPath As String = "BRIGHT-Support\Downloads\BRIGHT-Support-Desktop.zip"

      _downloadFile = New FileInfo(lFilePath)
      ' With no local zip the hash stays Nothing and the server is asked without one.
      If _downloadFile.Exists Then _downloadVersion = mGetMd5(lFilePath)

      Dim lService As New NServices.Index
      lService.Url = My.Settings.URL
      lService.Credentials = New System.Net.NetworkCredential("BRIGHT", "SERVICE_PASSWORD")
      ' The Basic header is added by NServices.Index.GetWebRequest from these credentials.
      lService.PreAuthenticate = True

      If (lUsingProxy AndAlso (MsgBox("There is a proxy used, this can cause slow downloads, do you wan`t to coninue without a proxy?", vbYesNo) = MsgBoxResult.Yes)) Then
        ' An empty WebProxy has no address, so requests go direct.
        lService.Proxy = New System.Net.WebProxy()
      End If

      Dim lRequest As New service.GetFile_Request
      lRequest.pLicenseDealer = 0
      lRequest.pLicenseNumber = 0
      lRequest.pFilePath = lFileServerPath
      lRequest.pFileMd5 = _downloadVersion
      Dim lResponse As service.GetFile_Response = lService.mGetFile(lRequest)

      ' pExists is parsed from text; a value other than True or False throws and ends in the catch
      ' below.
      If lResponse Is Nothing OrElse lResponse.pFile Is Nothing OrElse Not Boolean.Parse(lResponse.pFile.pExists) Then
        Throw New Exception("Failed downloading file '" & lFileServerPath & "' with md5 '" & _downloadVersion & "'.")
      ElseIf lResponse.pFile.pContent Is Nothing Then
        'Is already downloaded..
      Else
        ' FileMode.Create truncates any older zip before the new bytes are written.
        Using lWriteStream As New IO.FileStream(lFilePath, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.None, 8192)
          lWriteStream.Write(lResponse.pFile.pContent, 0, lResponse.pFile.pContent.Length)
          lWriteStream.Flush()
        End Using

        _downloadFile.Refresh()
        If _downloadFile.Exists Then
          ' The stored hash is recomputed from the written file, so mUpdateApplication compares
          ' against what is really on disk.
          _downloadVersion = mGetMd5(lFilePath)
        End If
      End If
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
      _resultExeption = ex
      ' Handlers can read pResultException only during this event; it is cleared right after so a
      ' later success is not reported as failed.
      RaiseEvent StateChange(Nothing, "Failed download update..")
      _resultExeption = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Sets the starter path under the root and writes a Start menu shortcut to it, overwriting the
  ''' shortcut on every run.
  ''' </summary>
  Private Sub mLoadStarter()
    Dim lDirectory As String = System.IO.Path.Combine(_rootDirectory.FullName, "BRIGHT-Support")
    Dim lFile As String = System.IO.Path.Combine(lDirectory, "BRIGHT-Support.exe")

    _starterDirectory = New DirectoryInfo(lDirectory)
    _starterFile = New FileInfo(lFile)

    If Not _starterDirectory.Exists Then _starterDirectory.Create()
    Dim lStartMenu As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
    lStartMenu = System.IO.Path.Combine(lStartMenu, "Programs\BRIGHT Software B.V")
    If Not System.IO.Directory.Exists(lStartMenu) Then System.IO.Directory.CreateDirectory(lStartMenu)
    Dim lShortcut As String = System.IO.Path.Combine(lStartMenu, "BRIGHT-Support.lnk")

    Using lShellLink As New NControllers.ShellLink
      lShellLink.pPath = _starterFile.FullName
      lShellLink.pArguments = ""
      lShellLink.pHotkey = 1602
      lShellLink.mSaveTo(lShortcut)
    End Using
  End Sub

  ''' <summary>
  ''' Sets the application paths and reads the hash recorded by the last extraction; without
  ''' Version.md5 the version stays Nothing.
  ''' </summary>
  Private Sub mLoadApplication()
    'Load directory and files
    Dim lDirectory As String = System.IO.Path.Combine(_rootDirectory.FullName, "BRIGHT-Support\Application")
    _applicationDirectory = New DirectoryInfo(lDirectory)
    If Not _applicationDirectory.Exists Then _applicationDirectory.Create()

    Dim lFile As String = System.IO.Path.Combine(lDirectory, "BRIGHT-Support-Desktop-Application.exe")
    _applicationFile = New FileInfo(lFile)

    Dim lVersion As String = System.IO.Path.Combine(_applicationDirectory.FullName, "Version.md5")
    If System.IO.File.Exists(lVersion) Then
      Using lReader As New StreamReader(lVersion)
        ' Read without trimming; mUpdateApplication writes it with Write, so no line break is
        ' added.
        _applicationVersion = lReader.ReadToEnd
      End Using
    End If
  End Sub

  ''' <summary>
  ''' Copies the running executable over the starter unless both are the same file, then places its
  ''' config and settings beside the starter.
  ''' </summary>
  Private Sub mUpdateStarter()
    If Not String.Equals(_executableFile.FullName, _starterFile.FullName, StringComparison.InvariantCultureIgnoreCase) Then
      'Copy Executable
      If _starterFile.Exists Then
        Try
          mDelete(_starterFile.FullName)
        Catch ex As UnauthorizedAccessException
          Dim lTemp As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".exe")

          If File.Exists(_executableFile.FullName) Then
            File.Copy(_executableFile.FullName, lTemp)
          End If

          If File.Exists(_executableFile.FullName & ".config") Then
            File.Copy(_executableFile.FullName & ".config", lTemp & ".config")
          End If

          If File.Exists(_executableFile.FullName & ".settings") Then
            File.Copy(_executableFile.FullName & ".settings", lTemp & ".settings")
          End If

          Process.Start(lTemp, "/wait:" & Process.GetCurrentProcess().Id)
          Application.Exit()
        End Try
      End If

      ' The whole executable is read into memory, sized from its file length.
      Dim lDataOrginal As Byte() = New Byte(_executableFile.Length - 1) {}
      Using lStreamReader As FileStream = _executableFile.OpenRead()
        lStreamReader.Read(lDataOrginal, 0, lDataOrginal.Length)
      End Using

      Using lStreamWriter As New FileStream(_starterFile.FullName, FileMode.Create)
        lStreamWriter.Write(lDataOrginal, 0, lDataOrginal.Length)
      End Using
    End If

    _starterFile.Refresh()

    'Copy configuration
    Dim lConfigOrginal As String = _executableFile.FullName & ".config"
    Dim lConfigCopy As String = _starterFile.FullName & ".config"
    ' The config is copied so the starter runs with the same application settings; nothing happens
    ' when both paths are the same.
    If Not String.Equals(lConfigOrginal, lConfigCopy, System.StringComparison.InvariantCultureIgnoreCase) AndAlso IO.File.Exists(lConfigOrginal) Then
      File.Copy(lConfigOrginal, lConfigCopy, True)
    End If

    'Copy settings
    Dim lSettingsOrginal As String = _executableSettings.FullName
    Dim lSettingsCopy As String = _starterFile.FullName & ".settings"
    ' The settings file carries the root path, so the starter finds the root without showing the
    ' dialog.
    If Not String.Equals(lSettingsOrginal, lSettingsCopy, System.StringComparison.InvariantCultureIgnoreCase) AndAlso IO.File.Exists(lSettingsOrginal) Then
      File.Copy(lSettingsOrginal, lSettingsCopy, True)
    End If
  End Sub

  ''' <summary>
  ''' Extracts the zip when it is flagged corrupt or its hash differs from Version.md5. Example:
  ''' hash AB12... against a missing version file gives Nothing, the strings differ and extraction
  ''' runs. When both are Nothing nothing is extracted.
  ''' </summary>
  Private Sub mUpdateApplication()
    If _applicationCorrupt OrElse Not String.Equals(_downloadVersion, _applicationVersion) Then
      Dim lProcess As New Process
      lProcess.StartInfo.CreateNoWindow = True
      lProcess.StartInfo.UseShellExecute = False
      lProcess.StartInfo.RedirectStandardOutput = True
      lProcess.StartInfo.RedirectStandardError = True
      lProcess.StartInfo.FileName = _toolFileZip.FullName
      ' x extracts with paths into the -o folder; -aoa overwrites existing files without asking.
      lProcess.StartInfo.Arguments = "x """ & _downloadFile.FullName & """ -o""" & _applicationDirectory.FullName & """ -aoa"
      lProcess.Start()
      ' Both output streams are read asynchronously so the tool cannot stall on a full pipe; no
      ' handler is attached, so the lines are discarded.
      lProcess.BeginOutputReadLine()
      lProcess.BeginErrorReadLine()
      lProcess.WaitForExit()

      Dim lFileVersion As String = Path.Combine(_applicationDirectory.FullName, "Version.md5")
      ' The hash is recorded only after the tool has exited, so the next run compares against it.
      Using lStreamWriter As New StreamWriter(lFileVersion)
        lStreamWriter.Write(_downloadVersion)
      End Using
    End If
  End Sub

  ''' <summary>
  ''' Starts the application with this process's arguments plus /root:&lt;path&gt;, waits until it
  ''' is idle, then brings it to the front. On any failure the archive is re-extracted and the start
  ''' tried once more; a second failure goes up to mExecute.
  ''' </summary>
  Private Sub mStartApplication()
    Dim lArguments As List(Of String) = mGetCommandLineArgs()
    lArguments.Add("/root:" & _rootDirectory.FullName)

    Dim lProcessStartInfo As New ProcessStartInfo
    lProcessStartInfo.WorkingDirectory = _applicationDirectory.FullName
    lProcessStartInfo.FileName = _applicationFile.FullName
    lProcessStartInfo.Arguments = mJoinArguments(lArguments)
    lProcessStartInfo.UseShellExecute = True

    Try
      Dim lProcess As Process = Process.Start(lProcessStartInfo)
      lProcess.WaitForInputIdle()
      mFocus(lProcess)
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
      _applicationCorrupt = True
      mUpdateApplication()

      Dim lProcess As Process = Process.Start(lProcessStartInfo)
      lProcess.WaitForInputIdle()
      mFocus(lProcess)
    End Try
  End Sub

  Private Sub mSetReady()
    _resultClose = True
  End Sub
#End Region

#Region "Functions"
#Region "Files"
  ''' <summary>
  ''' Returns the MD5 of a file as uppercase hex, two characters per byte (0x0A gives 0A), or
  ''' Nothing when the file is missing or cannot be read. The same format is sent to the service and
  ''' stored in Version.md5, so they compare as plain strings.
  ''' </summary>
  Private Function mGetMd5(ByVal iPath As String) As String
    Dim lMd5String As String = Nothing
    Try
      If File.Exists(iPath) Then
        Dim lMd5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Using lFileStream As System.IO.Stream = New System.IO.FileStream(iPath, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
          lMd5.ComputeHash(lFileStream)
        End Using
        Dim lHash As Byte() = lMd5.Hash
        Dim lStringBuilder As New System.Text.StringBuilder
        For Each lByte As Byte In lHash
          lStringBuilder.Append(String.Format("{0:X2}", lByte))
        Next
        lMd5String = lStringBuilder.ToString()
      End If
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try
    Return lMd5String
  End Function

#End Region

#Region "Controls"
  ''' <summary>
  ''' Called off the UI thread, it re-invokes itself on the form's thread; there InvokeRequired is
  ''' False and the dialog is shown. On the worker thread InvokeRequired stays True, so the second
  ''' block is skipped and the invoked result returned. Cancel gives Nothing.
  ''' </summary>
  Private Function mGetFolder(ByVal iDescription As String, ByVal iDefault As String) As String
    Dim lResultText As String = Nothing
    If _form.InvokeRequired Then
      lResultText = _form.Invoke(
      New dGetFolder(AddressOf mGetFolder),
      iDescription, iDefault
      )
    End If

    If Not _form.InvokeRequired Then
      Dim lDialog As New FolderBrowserDialog
      lDialog.Description = iDescription
      lDialog.SelectedPath = iDefault

      If lDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
        lResultText = lDialog.SelectedPath
      End If
    End If

    Return lResultText
  End Function
#End Region

#Region "Processes"
  ''' <summary>
  ''' Focus failures are logged and ignored, so they never fail the start sequence.
  ''' </summary>
  Public Sub mFocus(ByVal iProcess As Process)
    Try
      Dim lHandle As IntPtr = iProcess.MainWindowHandle
      If lHandle = IntPtr.Zero Then
        lHandle = FindWindow(Nothing, iProcess.Handle)
      End If

      SetForegroundWindow(lHandle)
    Catch ex As Exception
      NLibrary.NControllers.Log.mWrite(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Drops the first element, the executable path, and returns a new list so callers can append
  ''' without affecting each other.
  ''' </summary>
  Private Function mGetCommandLineArgs() As IList(Of String)
    Dim lList As New List(Of String)
    Dim lFirst = True
    For Each lArgument As String In Environment.GetCommandLineArgs()
      If lFirst Then
        lFirst = False
      Else
        lList.Add(lArgument)
      End If
    Next
    Return lList
  End Function

  ' Quotes each argument, doubling trailing backslashes so they don't escape the closing quote.
  Private Function mJoinArguments(ByVal iArguments As IList(Of String)) As String
    ' Example: C:\dir\ becomes "C:\dir\\".
    Return String.Join(" ", iArguments.Select(Function(iArgument) """" & Text.RegularExpressions.Regex.Replace(iArgument, "(\\+)$", "$1$1") & """").ToArray())
  End Function
#End Region

#Region "Arguments"
  ''' <summary>
  ''' Built once and cached: merges command-line arguments with the lines of the arguments file,
  ''' then parses /name:value pairs at the first colon and /flag without a value. Entries without a
  ''' leading slash are ignored; a repeated name throws in Add and is logged, so the first one wins.
  ''' The arguments file is deleted after reading, so it applies to one run only.
  ''' </summary>
  Private Function mGetArguments() As IDictionary(Of String, String)
    If _arguments Is Nothing Then
      _arguments = New Dictionary(Of String, String)
      Dim lArguments As List(Of String) = mGetCommandLineArgs()

      Try
        If _executableArguments.Exists Then
          Using lStreamReader As New StreamReader(_executableArguments.OpenRead)
            Do
              Dim lLine As String = lStreamReader.ReadLine
              If lLine Is Nothing Then Exit Do
              lArguments.Add(lLine)
            Loop
          End Using
        End If
      Catch ex As Exception
        NLibrary.NControllers.Log.mWrite(ex)
      End Try

      For Each lArgument As String In lArguments
        Try
          If lArgument.StartsWith("/") = False Then Continue For
          lArgument = lArgument.Substring(1)


          If Not lArgument.Contains(":") Then
            _arguments.Add(lArgument, Nothing)
          Else
            ' Example: /root:C:\Data gives name root and value C:\Data, because only the first
            ' colon splits.
            Dim lName As String = lArgument.Substring(0, lArgument.IndexOf(":"))
            Dim lValue As String = lArgument.Substring(lArgument.IndexOf(":") + 1)
            _arguments.Add(lName, lValue)
          End If
        Catch ex As Exception
          NLibrary.NControllers.Log.mWrite(ex)
        End Try
      Next

      If _executableArguments.Exists Then _executableArguments.Delete()
    End If
    Return _arguments
  End Function
#End Region

#Region "File Access"
  ''' <summary>
  ''' Polls every 100 ms for up to 30 seconds until the deleted file is gone, and returns after that
  ''' time even if it still exists.
  ''' </summary>
  Private Sub mDelete(ByVal iFile As String)
    IO.File.Delete(iFile)

    Dim lWaitUntil As DateTime = DateTime.Now.AddSeconds(30)
    While (IO.File.Exists(iFile) AndAlso Date.Compare(Date.Now, lWaitUntil) < 0)
      Threading.Thread.Sleep(100)
    End While
  End Sub
#End Region

  Private Function mValidCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
    Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
  End Function

  ''' <summary>
  ''' Checks the current process token, so an administrator running unelevated does not count.
  ''' </summary>
  Private Function mIsAdministrator() As Boolean
    Dim lIdentity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent
    Dim lPrincipal As New System.Security.Principal.WindowsPrincipal(lIdentity)
    Return lPrincipal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
  End Function
#End Region

#Region "Properties"
  ''' <summary>
  ''' True once mExecute completed every step.
  ''' </summary>
  Public ReadOnly Property pResultClose() As Boolean
    Get
      Return _resultClose
    End Get
  End Property

  ''' <summary>
  ''' Set on fatal failure, and briefly during a failed download's event.
  ''' </summary>
  Public ReadOnly Property pResultException() As Exception
    Get
      Return _resultExeption
    End Get
  End Property
#End Region

#Region "Control"
  Private _form As Form
#End Region

#Region "Fields"
  ''' <summary>
  ''' Set by mLoadRoot; every other path is built under this folder.
  ''' </summary>
  Dim _rootDirectory As DirectoryInfo

  Dim _executableDirectory As DirectoryInfo
  Dim _executableFile As FileInfo
  Dim _executableSettings As FileInfo
  Dim _executableArguments As FileInfo

  Dim _toolDirectory As DirectoryInfo
  Dim _toolFileZip As FileInfo
  Dim _toolFileWget As FileInfo

  Dim _downloadDirectory As DirectoryInfo
  Dim _downloadFile As FileInfo
  ''' <summary>
  ''' MD5 of the local zip, or Nothing when none exists.
  ''' </summary>
  Dim _downloadVersion As String

  Dim _starterDirectory As DirectoryInfo
  Dim _starterFile As FileInfo

  Dim _applicationDirectory As DirectoryInfo
  Dim _applicationFile As FileInfo
  ''' <summary>
  ''' Hash stored in Version.md5 after the last extraction.
  ''' </summary>
  Dim _applicationVersion As String
  ''' <summary>
  ''' Set when starting the application fails, forcing re-extraction even if the hashes match.
  ''' </summary>
  Dim _applicationCorrupt As Boolean

  ''' <summary>
  ''' True when an elevated copy was started; mExecute then skips all work.
  ''' </summary>
  Dim _permissionRestarted As Boolean
  Dim _permissionProcess As Process

  Dim _resultClose As Boolean
  Dim _resultExeption As Exception

  ''' <summary>
  ''' Cache for mGetArguments; Nothing until its first call.
  ''' </summary>
  Dim _arguments As IDictionary(Of String, String)
#End Region

#Region "Events"
  ''' <summary>
  ''' Percentage 0 to 100 for progress, -1 for a fatal failure, Nothing for a non-fatal message.
  ''' </summary>
  Public Event StateChange(ByVal iPercentage As Integer?, ByVal iText As String)
  ''' <summary>
  ''' Matches mGetFolder so it can be passed to Form.Invoke.
  ''' </summary>
  Private Delegate Function dGetFolder(ByVal iDescription As String, ByVal iDefault As String) As String
#End Region
End Class
