''' <summary>
''' What the application knows of itself through the check server.
''' </summary>
Public Class AppAPI

    ''' <summary>
    ''' Any type above Normal sets ProxyServer.ForceProxyField.
    ''' </summary>
    Public Enum ProxyType

        Normal = 0
        ForceProxy = 1

    End Enum

    ''' <summary>
    ''' This machine's own address as the check server sees it, asked with no proxy at all.
    ''' </summary>
    Public ReadOnly Property PublicIP() As String

        Get

            Dim request As HttpWebRequest = DirectCast(WebRequest.Create("http://www.proxycheck.example/quickip.cgi"), HttpWebRequest)
            request.Timeout = 15000
            request.Proxy = Nothing

            Dim wr As WebResponse = request.GetResponse()
            Dim tr As New System.IO.StreamReader(wr.GetResponseStream())
            Dim response As String = tr.ReadToEnd()
            wr.Close()

            Dim MyReg As Regex = New Regex("IP: +(.*?)$", RegexOptions.Multiline)

            Return MyReg.Match(response).Groups(1).Value

        End Get

    End Property

End Class
