Imports System.Text.RegularExpressions
Imports Xunit

' Opening and refreshing the sheet.
Public Class SheetTests

    <Fact>
    Public Sub ShowsReadingsInTheDepartmentOrderWithRangesAndUnits()
        Dim ipNo As String = NewPatient()
        Save(ipNo, "VTN_PULSE=72", "VTN_TEMPRATURE=36.6")
        Dim rows As List(Of SheetRow) = OpenSheet(ipNo, NewDoctor("Temperature", "Pulse"))
        ' Rows follow the department's mapping order: Temperature was mapped first, then Pulse.
        Assert.Equal({"VTN_TEMPRATURE", "VTN_PULSE"}, rows.Take(2).Select(Function(r) r.Column))
        ' The range comes from the age band that the 40-year-old patient falls in, whose pulse
        ' norm is 60 to 100.
        Assert.Equal("60 - 100 /min<br /> -", rows(1).Range.Trim())
        Assert.Equal("72", rows(1).Cells(0))
        ' The Fahrenheit line converts the Celsius norm: 36.1 × 1.8 + 32 = 96.98 and 37.2 × 1.8 +
        ' 32 = 98.96.
        Assert.Equal("36.1 - 37.2 <sup>o</sup>C<br />96.98 - 98.96 <sup>o</sup>F", rows(0).Range)
    End Sub

    <Fact>
    Public Sub HidesTheVitalsThatTheDepartmentDoesNotMap()
        Dim rows As List(Of SheetRow) = OpenSheet(NewPatient(), NewDoctor("Pulse", "Blood Pressure"))
        ' Mapped vitals get class Y, and Blood Pressure appears as the DBP row.
        Assert.Equal({"VTN_PULSE", "VTN_DBP"}, rows.Where(Function(r) r.Display = "Y").Select(Function(r) r.Column))
        ' 18 rows are rendered, all columns but SBP; with 2 shown, the other 16 stay in the markup
        ' with class N.
        Assert.Equal(16, rows.Where(Function(r) r.Display = "N").Count())
    End Sub

    <Fact>
    Public Sub ShowsTheDefaultListWhenTheDepartmentHasNoMapping()
        Dim rows As List(Of SheetRow) = OpenSheet(NewPatient(), NewDoctor())
        ' Without a mapping, every column except VTN_SBP appears in table order, with no display
        ' class.
        Assert.Equal(VitalColumns.Where(Function(c) c <> "VTN_SBP"), rows.Select(Function(r) r.Column))
        Assert.All(rows, Sub(r) Assert.Equal("", r.Display))
    End Sub

    <Fact>
    Public Sub ShowsAReadingOutsideThePanicRangeInRed()
        Dim ipNo As String = NewPatient()
        ' Older set: SBP 190 is above its panic maximum of 180. Newer set: pulse 150 is above its
        ' panic maximum of 140.
        Save(ipNo, "_VitalDate=" & HoursAgo(1), "VTN_PULSE=90", "VTN_SBP=190", "VTN_DBP=70")
        Save(ipNo, "VTN_PULSE=150", "VTN_SBP=120", "VTN_DBP=80")
        Dim rows As List(Of SheetRow) = OpenSheet(ipNo, NewDoctor("Pulse", "Blood Pressure"))
        ' Newest first: pulse 150 is red, then 90 is plain.
        Assert.Equal({"color:red;", ""}, SheetRow.Find(rows, "VTN_PULSE").Styles.Take(2))
        ' The newer 120/80 is plain; the older 190/70 is red because of its systolic value.
        Assert.Equal({"", "color:red;"}, SheetRow.Find(rows, "VTN_DBP").Styles.Take(2))
    End Sub

    <Fact>
    Public Sub OffersEditOnlyForReadingsWithinTheHospitalTime()
        Dim ipNo As String = NewPatient()
        ' SheetUrl signs in with HospTime 24, so a reading 30 hours old is outside the window.
        Save(ipNo, "_VitalDate=" & HoursAgo(30), "VTN_PULSE=70")
        Save(ipNo, "VTN_PULSE=80")
        ' The reading taken now is editable (Y), the older one is not (N), and the empty third
        ' cell carries no flag.
        Assert.Equal({"Y", "N", ""}, SheetRow.Find(OpenSheet(ipNo, NewDoctor("Pulse")), "VTN_PULSE").Editable.Take(3))
    End Sub

    <Fact>
    Public Sub RefreshPostbackRefillsTheSheet()
        Dim ipNo As String = NewPatient()
        ' The page is rendered before the save, so only the refresh postback can show the new
        ' reading.
        Dim url As String = SheetUrl(ipNo, NewDoctor("Pulse"))
        Using browser As Net.Http.HttpClient = NewBrowser()
            Dim html As String = browser.GetStringAsync(url).Result
            Save(ipNo, "VTN_PULSE=88")
            ' Posts back as the refresh button, with hdnChanged 1 marking that data changed.
            Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnRefreshpage"}, {"__EVENTARGUMENT", ""}, {"hdnChanged", "1"}}
            For Each hidden As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
                ' View state and event validation are copied from the first render so that
                ' WebForms accepts the postback.
                Dim m As Match = Regex.Match(html, "id=""" & hidden & """ value=""([^""]*)""")
                If m.Success Then form(hidden) = m.Groups(1).Value
            Next
            html = browser.PostAsync(url, New Net.Http.FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
            Assert.Equal("88", SheetRow.Find(SheetRow.Parse(html), "VTN_PULSE").Cells(0))
            ' The refresh sets hdnChanged back to 0.
            Assert.Contains("id=""hdnChanged"" type=""hidden"" value=""0""", html)
        End Using
    End Sub

    <Fact>
    Public Sub SendsAVisitorWithNoSessionToSignInAndBack()
        Dim url As String = SheetUrl(NewPatient(), NewDoctor())
        ' Redirects are not followed, so the 302 and its Location header can be checked.
        Using client As New Net.Http.HttpClient(New Net.Http.HttpClientHandler With {.AllowAutoRedirect = False})
            Dim answer As Net.Http.HttpResponseMessage = client.GetAsync(url).Result
            Assert.Equal(Net.HttpStatusCode.Found, answer.StatusCode)
            ' The return URL is the page path with its query, URL-encoded, appended to the sign-in
            ' address.
            Assert.Equal("/SignIn.ashx?ReturnUrl=" & Web.HttpUtility.UrlEncode(url.Substring(url.IndexOf("/VitalsNsNew"))), answer.Headers.Location.OriginalString)
        End Using
    End Sub

End Class
