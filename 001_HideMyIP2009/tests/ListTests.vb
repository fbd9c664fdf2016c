''' <summary>
''' Tests for IPList, PremiumProgram and LocationList that check behaviour through public calls and
''' a ListBox. IPList must keep each address once, survive a saveToString and loadFromString round
''' trip, and move its contents to and from a ListBox. PremiumProgram must show its display name as
''' list text and start disabled. LocationList.UpdateFromAPI must parse pipe-separated records and
''' report whether the data changed.
''' </summary>
Public Class IPListTests

    ''' <summary>
    ''' Sorts the array in place and returns that same array, so assertions don't depend on the
    ''' order listIPS gives.
    ''' </summary>
    Private Shared Function Sorted(ByVal ips As String()) As String()

        Array.Sort(ips)
        Return ips

    End Function

    <Fact>
    Public Sub KeepsEachIPOnceAndLoadsBackWhatItSaved()

        Dim ips As New IPList
        ' A list with no entries is expected to return Nothing, not an empty array.
        Assert.Null(ips.listIPS())

        ips.addIP("203.0.113.5")
        ips.addIP("198.51.100.7")
        ips.addIP("203.0.113.5")

        Dim loaded As New IPList
        ' The extra semicolons around the saved text check that loading skips empty entries.
        loaded.loadFromString(";" & ips.saveToString() & ";;")

        Assert.Equal({"198.51.100.7", "203.0.113.5"}, Sorted(ips.listIPS()))
        Assert.Equal({"198.51.100.7", "203.0.113.5"}, Sorted(loaded.listIPS()))

    End Sub

    <Fact>
    Public Sub FillsAListBoxAndReadsAnEditedOneBack()

        Dim ips As New IPList
        ips.loadFromString("203.0.113.5;198.51.100.7")

        Dim box As New ListBox
        ips.buildListBox(box)
        Assert.Equal({"198.51.100.7", "203.0.113.5"}, box.Items.Cast(Of String).OrderBy(Function(ip) ip))

        box.Items.Remove("203.0.113.5")
        box.Items.Add("192.0.2.9")
        ' The expected result is exactly the box's current items, so the removed address must be
        ' dropped and the added one kept.
        ips.syncListBox(box)
        Assert.Equal({"192.0.2.9", "198.51.100.7"}, Sorted(ips.listIPS()))

    End Sub

End Class

Public Class PremiumProgramTests

    <Fact>
    Public Sub ShowsItsTextInAListAndStartsDisabled()

        Dim program As New PremiumProgram("fx", "Firefox", "firefox.exe")
        Dim box As New ListBox
        box.Items.Add(program)

        Assert.Equal("Firefox", box.GetItemText(box.Items(0)))
        Assert.False(program.IsEnabled)

    End Sub

End Class

Public Class LocationListTests

    ''' <summary>
    ''' Three country;region;name records separated by pipes, two of them under "us".
    ''' </summary>
    Private Const Data As String = "us;ny;New York|us;ca;California|de;be;Berlin"

    <Fact>
    Public Sub UpdateFromAPIListsTheCodesAndTellsWhenTheyChange()

        Dim locations As New LocationList

        Assert.True(locations.UpdateFromAPI(Data))
        Assert.Equal({"de", "us"}, locations.ListCountries().Cast(Of Country).Select(Function(c) c.CountryCode).OrderBy(Function(c) c))
        ' A SubLocation code joins country and region with a dot, so "us" and "ny" give "us.ny".
        Assert.Equal({"us.ca", "us.ny"}, locations.ListSubLocations().Cast(Of SubLocation).Select(Function(s) s.CountryCode).OrderBy(Function(c) c))

        ' Loading the same data again must report no change, while dropping the Berlin record must
        ' report one.
        Assert.False(locations.UpdateFromAPI(Data))
        Assert.True(locations.UpdateFromAPI("us;ny;New York|us;ca;California"))

    End Sub

End Class
