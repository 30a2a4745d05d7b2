' Stand-in for the vendor's SOAP web service. It answers mGetFile (SOAP 1.1, document/literal
' wrapped) with the files of one folder: Service.exe <url to listen on> <folder to serve>
Imports System.IO
Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' Serves mGetFile over HTTP: a request without a Basic authorization header gets 401, others are
''' answered from the given folder, leaving out the file content when the request's MD5 already
''' matches, and a failure gives 500.
''' </summary>
Module Program
  Private ReadOnly _soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
  Private ReadOnly _service As XNamespace = "http://services.vendor.example/webservice"
  Private ReadOnly _models As XNamespace = "http://schemas.datacontract.org/2004/07/WelviRa_Webservice.NActions.NGetFile.NModels"
  Private ReadOnly _file As XNamespace = _models.NamespaceName & ".NResponse"

  Sub Main(ByVal iArguments As String())
    Dim lListener As New HttpListener
    lListener.Prefixes.Add(New Uri(iArguments(0)).GetLeftPart(UriPartial.Authority) & "/")
    lListener.Start()
    Do
      Dim lContext As HttpListenerContext = lListener.GetContext()
      Try
        mAnswer(lContext, iArguments(1))
      Catch ex As Exception
        Console.Error.WriteLine(ex)
        lContext.Response.StatusCode = 500
      End Try
      lContext.Response.Close()
    Loop
  End Sub

  Private Sub mAnswer(ByVal iContext As HttpListenerContext, ByVal iFolder As String)
    Dim lAuthorization As String = iContext.Request.Headers("Authorization")
    If lAuthorization Is Nothing OrElse Not lAuthorization.StartsWith("Basic ") Then
      iContext.Response.StatusCode = 401
      iContext.Response.AddHeader("WWW-Authenticate", "Basic")
      Exit Sub
    End If

    Dim lRequest As XElement = XDocument.Load(iContext.Request.InputStream).Descendants(_service + "iRequest").Single()
    Dim lPath As String = CStr(lRequest.Element(_models + "pFilePath")).Replace("\"c, Path.DirectorySeparatorChar)
    Dim lFile As New FileInfo(Path.Combine(iFolder, lPath))

    Dim lResult As New XElement(_models + "pFile", New XElement(_file + "pExists", lFile.Exists.ToString.ToLower))
    If lFile.Exists Then
      Dim lContent As Byte() = File.ReadAllBytes(lFile.FullName)
      Dim lMd5 As String = String.Concat(System.Security.Cryptography.MD5.Create().ComputeHash(lContent).Select(Function(iByte) iByte.ToString("X2")))
      If lMd5 <> CStr(lRequest.Element(_models + "pFileMd5")) Then lResult.Add(New XElement(_file + "pContent", Convert.ToBase64String(lContent)))
      lResult.Add(New XElement(_file + "pMd5", lMd5), New XElement(_file + "pName", lFile.Name), New XElement(_file + "pSize", lContent.Length))
    End If

    iContext.Response.ContentType = "text/xml; charset=utf-8"
    Dim lBody As New XElement(_service + "mGetFileResponse", New XElement(_service + "mGetFileResult", lResult))
    Call New XDocument(New XElement(_soap + "Envelope", New XElement(_soap + "Body", lBody))).Save(iContext.Response.OutputStream)
  End Sub
End Module
