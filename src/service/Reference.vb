' Calls a remote SOAP operation that fetches a file and defines the XML-serializable types it
' exchanges. A caller fills a GetFile_Request with license and file fields. It then either calls
' mGetFile and blocks for a GetFile_Response, or calls mGetFileAsync. The async completion passes
' through OnmGetFileOperationCompleted into the mGetFileCompleted event as
' mGetFileCompletedEventArgs. The endpoint comes from application settings at construction. The
' constructor, Url and UseDefaultCredentials share one flag that decides whether leaving a local
' endpoint turns default credentials back off.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace service
    
    ''' <summary>
    ''' The XmlInclude attributes make the serializer aware of the General_* base types, so derived
    ''' request and response objects are accepted where a base type is declared.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BasicHttpBinding_IIndex", [Namespace]:="http://services.vendor.example/webservice"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(General_Response)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(General_Request))>  _
    Public Class Index
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first async call and then reused, so repeated calls do not allocate a new
        ''' delegate each time.
        ''' </summary>
        Private mGetFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while the constructor itself switched default credentials on for a local
        ''' endpoint. Any assignment through UseDefaultCredentials sets it True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.WelviRa.My.MySettings.Default.URL
            ' Assigning Me.Url here runs the shadowing setter below, not the base property
            ' directly.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must follow the previous line, because the UseDefaultCredentials setter has just
                ' set the flag True. Resetting it marks the credentials as automatic rather than
                ' the caller's choice.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Setting this records an explicit choice, so later Url changes never override it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only for calls started with mGetFileAsync. Handlers attached after a call has
        ''' completed see nothing from it.
        ''' </summary>
        Public Event mGetFileCompleted As mGetFileCompletedEventHandler
        
        ''' <summary>
        ''' Invoke serializes the request as the wrapped literal SOAP body and returns the decoded
        ''' response parts. Element 0 is the single response, which can be Nothing because the
        ''' element is nillable. A SOAP fault or transport error surfaces as an exception from
        ''' Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.vendor.example/webservice/IIndex/mGetFile", RequestNamespace:="http://services.vendor.example/webservice", ResponseNamespace:="http://services.vendor.example/webservice", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mGetFile(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal iRequest As GetFile_Request) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> GetFile_Response
            Dim results() As Object = Me.Invoke("mGetFile", New Object() {iRequest})
            Return CType(results(0),GetFile_Response)
        End Function
        
        Public Overloads Sub mGetFileAsync(ByVal iRequest As GetFile_Request)
            Me.mGetFileAsync(iRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is handed back in the completion args and identifies this call to CancelAsync.
        ''' Completion is delivered through the shared callback field, which is set up on first use.
        ''' </summary>
        Public Overloads Sub mGetFileAsync(ByVal iRequest As GetFile_Request, ByVal userState As Object)
            If (Me.mGetFileOperationCompleted Is Nothing) Then
                Me.mGetFileOperationCompleted = AddressOf Me.OnmGetFileOperationCompleted
            End If
            Me.InvokeAsync("mGetFile", New Object() {iRequest}, Me.mGetFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the base class's InvokeCompletedEventArgs. mGetFileCompletedEvent is the event's
        ''' backing delegate, so no args object is built when nobody is subscribed. Results, Error,
        ''' Cancelled and UserState are passed through unchanged.
        ''' </summary>
        Private Sub OnmGetFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.mGetFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mGetFileCompleted(Me, New mGetFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call that was started with the same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Adds the file's MD5 text and path to the inherited license fields. Both strings are always
    ''' written, and Nothing goes out as a nil element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5485"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WelviRa_Webservice.NActions.N" &  _
        "GetFile.NModels")>  _
    Public Class GetFile_Request
        Inherits General_Request
        
        Private pFileMd5Field As String
        
        Private pFilePathField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pFileMd5() As String
            Get
                Return Me.pFileMd5Field
            End Get
            Set
                Me.pFileMd5Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pFilePath() As String
            Get
                Return Me.pFilePathField
            End Get
            Set
                Me.pFilePathField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' XmlInclude lets a GetFile_Request be serialized where this base type is declared, keeping
    ''' its derived type information in the XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5485"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(GetFile_Request)),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WelviRa_Webservice.NGeneral.NMode" & _ 
        "ls")>  _
    Public Class General_Request
        
        Private pLicenseDealerField As Integer
        
        ''' <summary>
        ''' XmlSerializer writes pLicenseDealer only when pLicenseDealerSpecified is True. A caller
        ''' that forgets the flag sends no dealer value, even a nonzero one. On reading, the flag
        ''' becomes True when the element is present.
        ''' </summary>
        Private pLicenseDealerFieldSpecified As Boolean
        
        Private pLicenseNumberField As Integer
        
        Private pLicenseNumberFieldSpecified As Boolean
        
        Public Property pLicenseDealer() As Integer
            Get
                Return Me.pLicenseDealerField
            End Get
            Set
                Me.pLicenseDealerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML, so it acts only as the presence switch
        ''' for pLicenseDealer.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property pLicenseDealerSpecified() As Boolean
            Get
                Return Me.pLicenseDealerFieldSpecified
            End Get
            Set
                Me.pLicenseDealerFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Follows the same Specified rule: it is sent only when pLicenseNumberSpecified is True.
        ''' </summary>
        Public Property pLicenseNumber() As Integer
            Get
                Return Me.pLicenseNumberField
            End Get
            Set
                Me.pLicenseNumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property pLicenseNumberSpecified() As Boolean
            Get
                Return Me.pLicenseNumberFieldSpecified
            End Get
            Set
                Me.pLicenseNumberFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes the returned file. Its content arrives base64-encoded, and its existence, MD5,
    ''' name and version are kept as the strings the service sent. pSize is meaningful only when
    ''' pSizeSpecified is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5485"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WelviRa_Webservice.NActions.N" &  _
        "GetFile.NModels.NResponse")>  _
    Public Class GetFile_Response_File
        
        Private pContentField() As Byte
        
        Private pExistsField As String
        
        Private pMd5Field As String
        
        Private pNameField As String
        
        Private pSizeField As Integer
        
        Private pSizeFieldSpecified As Boolean
        
        Private pVersionField As String
        
        ''' <summary>
        ''' The base64Binary element text is decoded into these bytes. A nil or missing element
        ''' leaves the property Nothing, so callers must check before using its length.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
        Public Property pContent() As Byte()
            Get
                Return Me.pContentField
            End Get
            Set
                Me.pContentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pExists() As String
            Get
                Return Me.pExistsField
            End Get
            Set
                Me.pExistsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pMd5() As String
            Get
                Return Me.pMd5Field
            End Get
            Set
                Me.pMd5Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pName() As String
            Get
                Return Me.pNameField
            End Get
            Set
                Me.pNameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' When the response has no size element, this stays 0 and pSizeSpecified stays False. A
        ''' real zero-byte size can be told apart from absence only through the flag.
        ''' </summary>
        Public Property pSize() As Integer
            Get
                Return Me.pSizeField
            End Get
            Set
                Me.pSizeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property pSizeSpecified() As Boolean
            Get
                Return Me.pSizeFieldSpecified
            End Get
            Set
                Me.pSizeFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pVersion() As String
            Get
                Return Me.pVersionField
            End Get
            Set
                Me.pVersionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This is an empty base type, so on its own it carries no data. XmlInclude lets the serializer
    ''' produce a GetFile_Response where this type is declared.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5485"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(GetFile_Response)),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WelviRa_Webservice.NGeneral.NMode" & _ 
        "ls")>  _
    Public Class General_Response
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5485"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WelviRa_Webservice.NActions.N" &  _
        "GetFile.NModels")>  _
    Public Class GetFile_Response
        Inherits General_Response
        
        ''' <summary>
        ''' Can be Nothing when the service returns a nil file element.
        ''' </summary>
        Private pFileField As GetFile_Response_File
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property pFile() As GetFile_Response_File
            Get
                Return Me.pFileField
            End Get
            Set
                Me.pFileField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of an mGetFileAsync call to mGetFileCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mGetFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This is the response-part array from the async invocation. Element 0 holds the response
        ''' when the call succeeded.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As GetFile_Response
            Get
                ' Must run before the array is indexed. On failure it throws, wrapping the call's
                ' error, and on cancellation it throws instead of returning a missing result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),GetFile_Response)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signature of mGetFileCompleted handlers. sender is the Index instance that ran the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub mGetFileCompletedEventHandler(ByVal sender As Object, ByVal e As mGetFileCompletedEventArgs)
End Namespace
