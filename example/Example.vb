''' <summary>
''' Plays the host program's part: Example.exe "&lt;location data&gt;" "&lt;saved IPs&gt;" [host:port].
''' Its own Resources.resx holds the flags, none here, so each falls back to the library's xx image.
''' </summary>
Module Example

    Sub Main(ByVal args As String())

        Dim locations As New LocationList
        locations.UpdateFromAPI(args(0))

        Dim picker As New PTComboBox(New System.ComponentModel.Container)
        picker.Width = 200

        For Each c As Country In locations.ListCountries()
            picker.PTAdd(c.CountryCode)
        Next

        For Each s As SubLocation In locations.ListSubLocations()
            picker.PTAddSubregion(s.CountryCode, s.DisplayName)
        Next

        Dim ips As New IPList
        ips.loadFromString(args(1))

        Dim box As New ListBox
        box.Top = 30
        ips.buildListBox(box)

        If args.Length > 2 Then
            Dim proxy As New ProxyServer(args(2), "", False, Nothing)
            Console.WriteLine("TestProxy: " & proxy.TestProxy() & ", ApparentIP: " & proxy.ApparentIP)
        End If

        Dim form As New Form
        form.Text = "Example"
        form.Controls.Add(picker)
        form.Controls.Add(box)
        Application.Run(form)

    End Sub

End Module
