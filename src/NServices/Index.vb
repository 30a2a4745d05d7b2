Namespace NServices
  Public Class Index
    Inherits service.Index

#Region "Methods"
    ''' <summary>
    ''' Adds a Basic Authorization header built from the credentials stored for this URI, so the
    ''' first request carries them instead of waiting for a server challenge.
    ''' </summary>
    Protected Overrides Function GetWebRequest(iUri As Uri) As System.Net.WebRequest
      Dim lWebRequest As System.Net.HttpWebRequest = MyBase.GetWebRequest(iUri)
      Dim lCredentials As System.Net.NetworkCredential = lWebRequest.Credentials.GetCredential(iUri, "Basic")

      ' Without Basic credentials the request is returned unchanged.
      If lCredentials IsNot Nothing Then
        Dim lAuthorizationBase64 As String = lCredentials.UserName & ":" & lCredentials.Password
        lAuthorizationBase64 = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(lAuthorizationBase64))
        lWebRequest.Headers("Authorization") = ("Basic " & lAuthorizationBase64)
      End If

      Return lWebRequest
    End Function
#End Region
  End Class
End Namespace
