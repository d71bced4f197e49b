Imports System.Net.Http
Imports Xunit

' The page methods, called as the page's script calls them.
Public Class PageMethodTests

    ''' <summary>
    ''' The stored user comes from the session, not from the sent _UsCode. A client with no session
    ''' is refused.
    ''' </summary>
    <Fact>
    Public Sub SavedReadingSetAppearsOnTheSheet()
        Dim ipNo As String = NewPatient()
        Assert.Equal("1", Save(ipNo, "VTN_PULSE=84", "VTN_RESPIRATION=18", "_UsCode=U2"))
        ' U2 was sent, but the row records U1, the user signed in through the session.
        Assert.Equal("U1", Sql("SELECT USC_CODE FROM IP_VITALS WHERE VT_SLNO = @p0", LastSlno(ipNo)))
        ' A new HttpClient carries no session cookie.
        Assert.Equal("Session has expired", Save(New HttpClient, ipNo, "VTN_PULSE=90"))
        Dim rows As List(Of SheetRow) = OpenSheet(ipNo, NewDoctor("Pulse", "Respiration"))
        ' Cells(0) holds the newest reading.
        Assert.Equal("84", SheetRow.Find(rows, "VTN_PULSE").Cells(0))
        Assert.Equal("18", SheetRow.Find(rows, "VTN_RESPIRATION").Cells(0))
    End Sub

    <Fact>
    Public Sub EditChangesTheShownValues()
        Dim ipNo As String = NewPatient()
        Save(ipNo, "VTN_PULSE=84", "VTN_WEIGHT=60")
        ' _Mode=E with the newest serial number rewrites that set in place instead of adding a
        ' second set.
        Assert.Equal("1", Save(ipNo, "_Mode=E", "_Sslno=" & LastSlno(ipNo), "VTN_PULSE=86", "VTN_WEIGHT=61"))
        Dim rows As List(Of SheetRow) = OpenSheet(ipNo, NewDoctor("Pulse", "Weight"))
        ' Blank cells are filtered out, and a single value remains, so no second set was inserted.
        Assert.Equal({"86"}, SheetRow.Find(rows, "VTN_PULSE").Cells.Where(Function(c) c <> ""))
        Assert.Equal({"61"}, SheetRow.Find(rows, "VTN_WEIGHT").Cells.Where(Function(c) c <> ""))
    End Sub

    <Fact>
    Public Sub EditOfAnotherPatientsReadingSetWritesNothing()
        Dim ipNo As String = NewPatient()
        Save(ipNo, "VTN_PULSE=84")
        ' Another patient is named with this patient's serial number; the update matches no row,
        ' so STATUS is "0".
        Assert.Equal("0", Save(NewPatient(), "_Mode=E", "_Sslno=" & LastSlno(ipNo), "VTN_PULSE=99"))
        ' The original reading is unchanged.
        Assert.Equal("84", SheetRow.Find(OpenSheet(ipNo, NewDoctor("Pulse")), "VTN_PULSE").Cells(0))
    End Sub

    <Fact>
    Public Sub RefusesAnUnreadableDateAndADateBeforeTheHospitalTime()
        Dim ipNo As String = NewPatient()
        ' yyyy-MM-dd does not match the format that HoursAgo gives by default, so parsing fails.
        ' The expected message keeps its trailing space.
        Assert.Equal("Date Format is not Valid ", Save(ipNo, "_VitalDate=" & HoursAgo(1, "yyyy-MM-dd HH:mm"), "VTN_PULSE=80"))
        ' With _HospTime 24, a date 25 hours back falls outside the allowed window.
        Assert.Equal("Vital Entry is blocked for the selected date", Save(ipNo, "_VitalDate=" & HoursAgo(25), "_HospTime=24", "VTN_PULSE=80"))
        ' Neither attempt wrote a row, so MAX(VT_SLNO) is null and LastSlno gives "".
        Assert.Equal("", LastSlno(ipNo))
    End Sub

    <Fact>
    Public Sub FetchReturnsTheReadingSetOfThePatient()
        Dim ipNo As String = NewPatient()
        Save(ipNo, "VTN_SBP=120", "VTN_DBP=80", "VTC_BOWELWASH=Y")
        Dim slno As String = LastSlno(ipNo)
        Dim answer As Object = CallPage("FetchDataAsPerVtSlno", New Dictionary(Of String, String) From {{"_VtSlno", slno}, {"_IpNo", ipNo}, {"_MhCode", "H1"}})
        ' Columns come back as text, and a vital that was never set comes back as "".
        Assert.Equal({"1", "120", "80", "Y", ""}, {answer("STATUS"), answer("VTN_SBP"), answer("VTN_DBP"), answer("VTC_BOWELWASH"), answer("VTN_PULSE")})
        Dim other As Object = CallPage("FetchDataAsPerVtSlno", New Dictionary(Of String, String) From {{"_VtSlno", slno}, {"_IpNo", NewPatient()}, {"_MhCode", "H1"}})
        ' The same serial number with another patient gives an empty answer.
        Assert.Empty(other)
        ' Without a session, STATUS carries the failure message.
        Assert.Equal("Failed To Fetch Data !", CallPage("FetchDataAsPerVtSlno", New Dictionary(Of String, String) From {{"_VtSlno", slno}, {"_IpNo", ipNo}, {"_MhCode", "H1"}}, New HttpClient)("STATUS"))
    End Sub

    <Fact>
    Public Sub KeepsATypedZeroButNotABlankBox()
        Dim ipNo As String = NewPatient()
        ' SpO2 and CVP are both 0, but only SpO2 is named in zerovalue, so CVP is stored empty
        ' like the untouched pulse.
        Save(ipNo, "VTN_SPO2=0", "VTN_CVP=0", "zerovalue=VTN_SPO2")
        Dim answer As Object = CallPage("FetchDataAsPerVtSlno", New Dictionary(Of String, String) From {{"_VtSlno", LastSlno(ipNo)}, {"_IpNo", ipNo}, {"_MhCode", "H1"}})
        Assert.Equal({"0", "", ""}, {answer("VTN_SPO2"), answer("VTN_CVP"), answer("VTN_PULSE")})
    End Sub

    <Fact>
    Public Sub ChartHoldsTheTickedVitalsOfTheDaysInRange()
        Dim ipNo As String = NewPatient()
        ' The 72-hour-old set falls before the range, which starts 48 hours back.
        Save(ipNo, "_VitalDate=" & HoursAgo(72), "VTN_PULSE=70", "VTN_SPO2=90")
        Save(ipNo, "_VitalDate=" & HoursAgo(24), "VTN_PULSE=80", "VTN_SPO2=95")
        ' This set has neither ticked vital.
        Save(ipNo, "VTN_TEMPRATURE=37")
        ' The trailing comma leaves an empty name in the column list.
        Dim request As New Dictionary(Of String, String) From {{"_VitalNameColumn", "VTN_PULSE,VTN_SPO2,"}, {"_FromDate", HoursAgo(48, "dd/MM/yyyy")}, {"_ToDate", HoursAgo(0, "dd/MM/yyyy")}, {"_Ipno", ipNo}, {"_MhCode", "H1"}, {"_DataFrom", "N"}}
        Dim chart As String = CallPage("LoadTPRChart", request)
        ' A single category appears, for the 24-hour-old set; the set with only a temperature adds
        ' none.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(chart, "<category ").Count)
        ' Each ticked vital becomes its own dataset in list order, with one value per category.
        Assert.Contains("<dataset seriesName='Pulse(/min)' color='CC0000'><set value='80' /> </dataset><dataset seriesName='SpO₂(%)' color='FFCC66'><set value='95' /> </dataset></chart>", chart)
        ' A client with no session gets a null answer.
        Assert.Null(CallPage("LoadTPRChart", request, New HttpClient))
    End Sub

End Class
