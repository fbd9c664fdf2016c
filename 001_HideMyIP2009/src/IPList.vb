Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Keeps each IP once, keyed by its own text. Enumeration follows hash order, so list boxes and
''' saved strings do not keep the order in which IPs were added.
''' </summary>
Public Class IPList

    Dim m_list As Hashtable

    Sub New()

        m_list = New Hashtable

    End Sub

    ''' <summary>
    ''' Fills a list box with the listed IPs.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Public Sub buildListBox(ByVal obj As ListBox)

        obj.Items.Clear()

        Dim temp As String

        For Each temp In m_list.Values

            obj.Items.Add(temp)

        Next

    End Sub

    ''' <summary>
    ''' Returns an array of objects listed.  If no objects are listed, returns null.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function listIPS() As String()

        Dim objcount As Integer = 0
        Dim listed As String
        ' Stays Nothing until the first value arrives, so an empty list returns Nothing rather
        ' than an empty array.
        Dim ips As String()

        For Each listed In m_list.Values

            ReDim Preserve ips(objcount)

            ips(objcount) = listed

            objcount += 1

        Next

        Return ips

    End Function

    Public Sub addIP(ByVal ip As String)

        ' Repeats are dropped quietly, since Hashtable.Add would throw on a key that is already
        ' present.
        If m_list.ContainsKey(ip) = True Then

            Exit Sub

        End If

        m_list.Add(ip, ip)

    End Sub

    Public Sub syncListBox(ByVal obj As ListBox)

        Dim temp As String

        m_list.Clear()

        ' Each item must be a distinct string, because a repeated item makes Add throw here.
        For Each temp In obj.Items

            m_list.Add(temp, temp)

        Next

    End Sub

    ''' <summary>
    ''' Loads the list from the same string stored in the prefs file by saveToString.  Any "" entries will be ignored.
    ''' </summary>
    ''' <param name="progsReg"></param>
    ''' <remarks></remarks>
    Public Sub loadFromString(ByVal progsReg As String)

        If progsReg = "" Then Exit Sub

        Dim parts() As String = progsReg.Split(";")

        Dim p As String

        For Each p In parts

            ' A repeated entry makes Add throw. Catching it skips that duplicate and keeps loading
            ' the rest.
            Try

                If p <> "" Then

                    m_list.Add(p, p)

                End If


            Catch ex As Exception

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Returns a string delimited by semicolons by saved objects.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function saveToString() As String

        Dim objcount As Integer = 0
        Dim listed As String
        Dim ips(0) As String

        For Each listed In m_list.Values

            ReDim Preserve ips(objcount + 1)

            ips(objcount) = listed

            objcount += 1

        Next

        Return String.Join(";", ips)

    End Function


End Class
