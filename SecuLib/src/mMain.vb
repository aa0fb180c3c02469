' Keeps proxy settings shared across the module; when bProxy is set, each web request the
' licensing library makes goes through an HTTP proxy built from those settings.
Imports LogicNP.CryptoLicensing
Imports System.Net

Module mMain
  Friend isoLang As Byte = 1
  Friend sProxyAddress As String
  Friend sProxyPort As String
  Friend sProxyUser As String
  Friend sProxyPass As String
  Friend bProxy As Boolean = False
  Friend bChecked As Boolean = False
  Friend Class CustomCryptoLicense
    Inherits CryptoLicense
    Public Overrides Sub InitWebRequest(ByVal request As System.Net.HttpWebRequest)
      If bProxy Then
        Dim wProxy As New WebProxy("http://" + sProxyAddress + ":" + sProxyPort)
        ' A user name that is empty or Nothing counts as "" in VB, so the proxy is used without
        ' credentials.
        If sProxyUser <> "" Then wProxy.Credentials = New NetworkCredential(sProxyUser, sProxyPass)
        request.Proxy = wProxy
      End If
    End Sub
  End Class
End Module
