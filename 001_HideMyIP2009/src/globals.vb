Imports System.Web
Imports System.Management
Imports System.IO
Imports System.Threading
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Starts disabled. Only IsEnabled can change after construction.
''' </summary>
Public Class PremiumProgram

    Private _text As String
    Private _state As Boolean
    Private _exe As String
    Private _idString As String

    Sub New(ByVal id As String, ByVal text As String, ByVal exe As String)

        _exe = exe
        _text = text
        _idString = id
        _state = False

    End Sub

    ''' <summary>
    ''' True if the program is enabled, false if not.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsEnabled() As Boolean
        Get
            Return _state
        End Get
        Set(ByVal value As Boolean)
            _state = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the executable name.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EXEName() As String
        Get
            Return _exe
        End Get
    End Property

    ''' <summary>
    ''' Returns the text displayed in the list of programs.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    ''' <summary>
    ''' Returns the ID string.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ID() As String
        Get
            Return _idString
        End Get
    End Property

    ''' <summary>
    ''' Returns the text to be used by applications that use this class.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String

        Return _text

    End Function

End Class

''' <summary>
''' Countries are keyed by their lower-case code, and sublocations by their lower-case "country.sub"
''' code.
''' </summary>
Public Class LocationList

    Private m_country As System.Collections.Hashtable
    Private m_subloc As System.Collections.Hashtable

    Sub New()

        m_country = New Hashtable
        m_subloc = New Hashtable

    End Sub

    ''' <summary>
    ''' Returns a list of supported countries.
    ''' </summary>
    ''' <returns> </returns>
    ''' <remarks></remarks>
    Public Function ListCountries() As ArrayList

        Dim t As New ArrayList
        Dim x As Country

        For Each x In m_country.Values

            t.Add(x)

        Next

        Return t

    End Function

    ''' <summary>
    ''' Returns a list of supported sublocations.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ListSubLocations() As ArrayList

        Dim t As New ArrayList
        Dim x As SubLocation

        For Each x In m_subloc.Values

            t.Add(x)

        Next

        Return t

    End Function

    ''' <summary>
    ''' Adds a country code to the list.
    ''' </summary>
    ''' <param name="code"></param>
    ''' <remarks></remarks>
    Public Sub AddCountry(ByVal code As String)

        ' Throws if the lower-cased code is already listed, so callers must check ContainsKey
        ' first.
        m_country.Add(code.ToLower, New Country(code))

    End Sub

    ''' <summary>
    ''' Updates the list with available countries and sublocations based on the API output.
    ''' Will return true if the list changed, false if not.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Public Function UpdateFromAPI(ByVal data As String) As Boolean

        ' Expects entries like "us;ny;New York|us;ca;California". Each entry needs at least three
        ' ';' fields, or indexing parts(1) or parts(2) throws.
        Dim t As String() = data.Split("|")

        'Reset the lists to prepare for the changes adding a fresh list of data entries based upon the response.
        Dim sublocationsByCountry As New System.Collections.Hashtable
        Dim references As Hashtable
        Dim subReferences As Hashtable
        Dim tempc As String
        Dim parts As String()
        Dim sl As SubLocation

        'Replace any existing data so it can be compared to the new data, and clear it from memory.
        references = m_country.Clone
        ' These are shallow copies, kept only for their keys, so the old and new sets can be
        ' compared below.
        subReferences = m_subloc.Clone
        m_country.Clear()
        m_subloc.Clear()

        Dim D As ArrayList
        Dim sublocations As ArrayList
        Dim c As Country

        For Each tempc In t

            'Parse the data out.
            parts = tempc.Split(";")

            'If the hashtable holding information about the server sublocations contains the countrycode...
            If m_country.ContainsKey(parts(0).ToLower) = True Then

                'Then add the sublocation descriptor/code combo to the ArrayList containing those combos already.
                sublocations = CType(sublocationsByCountry(parts(0).ToLower), ArrayList)

                ' AddCountry added this code on the country's first entry, so sublocationsByCountry
                ' already holds its list here.
                sublocations.Add(New SubLocation(parts(0).ToLower & "." & parts(1).ToLower, parts(2)))

                'Otherwise, we need to add both the country AND the sublocation to the hashtable of countries and the one containing the sublocations.
            Else

                'Then add those values to the Country and SubLocation lists appropriately.
                AddCountry(parts(0).ToLower)

                D = New ArrayList

                D.Add(New SubLocation(parts(0).ToLower & "." & parts(1).ToLower, parts(2)))

                sublocationsByCountry.Add(parts(0).ToLower, D)

            End If
        Next

        For Each sublocations In sublocationsByCountry.Values

            ' A country with only one sublocation gets none in m_subloc, though the country itself
            ' stays listed. For "us;ny;New York|us;ca;California|de;be;Berlin", us.ny and us.ca
            ' are added and de.be is dropped.
            If sublocations.Count > 1 Then

                For Each sl In sublocations

                    m_subloc.Add(sl.CountryCode, sl)

                Next

            End If

        Next

        ' Only codes are compared. The result is True when any country or sublocation code was
        ' added or removed, and a changed display name alone leaves it False.
        UpdateFromAPI = False

        'Then we compare the two datasets and return true if the new set does not contain same values.
        For Each c In m_country.Values

            If references.ContainsKey(c.CountryCode.ToLower) = False Then UpdateFromAPI = True

        Next

        For Each c In references.Values

            If m_country.ContainsKey(c.CountryCode.ToLower) = False Then UpdateFromAPI = True

        Next

        For Each sl In m_subloc.Values

            If subReferences.ContainsKey(sl.CountryCode.ToLower) = False Then UpdateFromAPI = True

        Next

        For Each sl In subReferences.Values

            If m_subloc.ContainsKey(sl.CountryCode.ToLower) = False Then UpdateFromAPI = True

        Next

    End Function

End Class

Public Class Country

    Private m_code As String

    Sub New(ByVal code As String)

        m_code = code

    End Sub

    Public Property CountryCode() As String

        Get

            Return m_code

        End Get

        Set(ByVal value As String)

            m_code = value

        End Set

    End Property

End Class

Public Class SubLocation

    Private m_code As String
    Private m_display As String

    Sub New(ByVal code As String, ByVal name As String)

        m_code = code
        m_display = name

    End Sub

    Public Property CountryCode() As String

        Get

            Return m_code

        End Get

        Set(ByVal value As String)

            m_code = value

        End Set

    End Property

    Public ReadOnly Property DisplayName() As String

        Get

            Return m_display

        End Get

    End Property

End Class

''' <summary>
''' Describes one proxy host. ApparentIP stays Nothing until a test page reports the address it saw.
''' </summary>
Public Class ProxyServer

    Private m_ssl As Boolean
    Private m_country As String
    Private m_server As String
    Private m_port As Integer
    Private m_open As Boolean
    Private m_premium As Boolean
    Private m_type As AppAPI.ProxyType
    Private m_apparent As String
    Private m_subloc As String

    Public Sub New(ByVal server As String, ByVal port As Integer, ByVal country As String, ByVal SSL As Boolean)

        m_server = server
        m_port = port
        m_ssl = SSL
        m_country = country
        m_subloc = Nothing

    End Sub

    Public Sub New(ByVal server As String, ByVal country As String, ByVal SSL As Boolean, ByVal SubLocation As String)

        Dim portsplit() As String = server.Split(":")
        m_server = portsplit(0)
        ' Server must be "host:port". With no ':' portsplit(1) throws, and a non-numeric port
        ' fails the implicit conversion to Integer.
        m_port = portsplit(1)
        m_ssl = SSL
        m_country = country
        m_open = False
        m_premium = False
        m_apparent = Nothing
        m_subloc = SubLocation

    End Sub

    Public ReadOnly Property SSL() As Boolean

        Get

            Return m_ssl

        End Get

    End Property

    Public Property Type() As AppAPI.ProxyType

        Get

            Return m_type

        End Get

        Set(ByVal Value As AppAPI.ProxyType)

            m_type = Value

        End Set

    End Property

    Public ReadOnly Property Country() As String

        Get

            Return m_country

        End Get

    End Property

    Public ReadOnly Property SubLocation() As String

        Get

            Return m_subloc

        End Get

    End Property

    Public ReadOnly Property ApparentIP() As String

        Get

            Return m_apparent

        End Get

    End Property

    Public ReadOnly Property Server() As String

        Get

            Return m_server

        End Get

    End Property

    Public ReadOnly Property Port() As Integer

        Get

            Return m_port

        End Get

    End Property

    Public ReadOnly Property ProxyString() As String

        Get

            Return m_server & ":" & m_port

        End Get

    End Property

    Public ReadOnly Property ForceProxyField() As Boolean

        Get

            Return m_type > AppAPI.ProxyType.Normal

        End Get

    End Property

    ''' <summary>
    ''' True if the host is premium, false otherwise.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Premium() As Boolean

        Get

            Return m_premium

        End Get

        Set(ByVal Value As Boolean)

            m_premium = Value

        End Set

    End Property

    Public Function TestProxy(Optional ByVal doNotAllowCoDeen As Boolean = False) As Boolean

        Try

            ' The page is given this machine's public IP in the query, and the request goes
            ' through this proxy below.
            Dim url As String = "http://www.proxycheck.example/xprox.cgi?quick=1&ip=" & globals.myAPI.PublicIP
            Dim response As String
            Dim myReg As Regex
            ' Create a new Regex object.
            myReg = New Regex("HMIP Elite Proxy Test")
            Dim m As Match

            'Create a HTTPWebRequest object.
            Dim HWR As HttpWebRequest

            'Create a WebRequest object.
            Dim wr As WebResponse
            HWR = DirectCast(WebRequest.Create(url), HttpWebRequest)
            ' Timeout is in milliseconds, so this is 15 seconds.
            HWR.Timeout = 15000


            'Use the proxy by creating it here...
            HWR.Proxy = New WebProxy(m_server, m_port)
            'And sending it by fetching the 'response stream' -- this sends a 'GET' request to the server.
            wr = HWR.GetResponse()

            Dim tr As New System.IO.StreamReader(wr.GetResponseStream())
            response = tr.ReadToEnd()
            wr.Close()

            m = myReg.Match(response)

            ' Passing needs three things in order: the test page marker, "ELITE: YES", and a
            ' REMOTE_ADDR line. Missing any of them returns False.
            If m.Success Then

                myReg = New Regex("ELITE: +YES")

                m = myReg.Match(response)


                If m.Success Then

                    myReg = New Regex("REMOTE_ADDR: +(.*?)\<BR\>", RegexOptions.Multiline)
                    m = myReg.Match(response)

                    If m.Success Then

                        m_apparent = m.Groups(1).Value

                    Else

                        Return False

                    End If

                    Return True

                End If

            End If

            Return False

        Catch ex As System.Net.WebException

            ' Only WebException is turned into False. Any other exception reaches the caller.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Uses the same page and checks as TestProxy, but with no Proxy assigned, so the request takes
    ''' the default connection path. It does not record an apparent IP.
    ''' </summary>
    Public Function TestLSPProxy() As Boolean

        Try

            Dim TestSite As String = "http://www.proxycheck.example/xprox.cgi?quick=1&ip=" & globals.myAPI.PublicIP
            Dim response As String
            Dim myReg As Regex
            ' Create a new Regex object.
            myReg = New Regex("HMIP Elite Proxy Test")
            Dim m As Match

            'Create a HTTPWebRequest object.
            Dim request As HttpWebRequest

            'Create a WebRequest object.
            Dim wr As WebResponse
            request = DirectCast(WebRequest.Create(TestSite), HttpWebRequest)
            request.Timeout = 15000

            'And sending it by fetching the 'response stream' -- this sends a 'GET' request to the server.
            wr = request.GetResponse()

            Dim tr As New System.IO.StreamReader(wr.GetResponseStream())
            response = tr.ReadToEnd()
            wr.Close()

            m = myReg.Match(response)

            If m.Success Then

                myReg = New Regex("ELITE: +YES")

                m = myReg.Match(response)


                If m.Success Then

                    Return True

                End If


            End If

            Return False

        Catch ex As System.Net.WebException

            Return False

        End Try

    End Function

    Public Sub RefreshApparentIP()

        Try

            Dim TestSite As String = "http://www.proxycheck.example/quickip.cgi"
            Dim response As String
            Dim m As Match

            'Create a HTTPWebRequest object.
            Dim request As HttpWebRequest

            'Create a WebRequest object.
            Dim wr As WebResponse
            request = DirectCast(WebRequest.Create(TestSite), HttpWebRequest)
            ' 25 seconds, longer than the 15 used by the tests.
            request.Timeout = 25000

            'Use the proxy by creating it here...
            request.Proxy = New WebProxy(m_server, m_port)
            'And sending it by fetching the 'response stream' -- this sends a 'GET' request to the server.
            wr = request.GetResponse()

            Dim tr As New System.IO.StreamReader(wr.GetResponseStream())
            response = tr.ReadToEnd()
            wr.Close()

            Dim MyReg As Regex = New Regex("IP: +(.*?)$", RegexOptions.Multiline)
            m = MyReg.Match(response)

            ' On no match or a network failure, m_apparent keeps its previous value.
            If m.Success Then

                m_apparent = m.Groups(1).Value

            End If

        Catch ex As System.Net.WebException

            Exit Sub

        End Try

    End Sub

End Class

Public Module globals

    Public myAPI As New AppAPI

End Module
