Imports Xunit

' How the data layer picks and the page shows readings on the sheet.
Public Class ReadingRuleTests

    <Fact>
    Public Sub ShowsTheLatestFiveReadingsNewestFirst()
        Dim ipNo As String = NewPatient()
        ' Pulse is 60 plus the hours back, so readings run from 71 at 11 hours back to 61 at 1
        ' hour back.
        For hours As Integer = 11 To 1 Step -1
            Save(ipNo, "_VitalDate=" & HoursAgo(hours), "VTN_PULSE=" & (60 + hours))
        Next
        ' This newer set has no pulse, so it takes none of pulse's five cells.
        Save(ipNo, "VTN_SPO2=97")
        ' Only the five newest pulse readings show, newest first.
        Assert.Equal({"61", "62", "63", "64", "65"}, SheetRow.Find(OpenSheet(ipNo, NewDoctor("Pulse")), "VTN_PULSE").Cells)
    End Sub

    <Fact>
    Public Sub ShowsOnlyTheReadingsEnteredFromTheCaller()
        Dim ipNo As String = NewPatient()
        Dim doCode As String = NewDoctor("Pulse")
        ' _ReqFrom sets the data source of each set, and the sheet opened with each CallFrom shows
        ' only that source's reading.
        Save(ipNo, "VTN_PULSE=70", "_ReqFrom=D")
        Save(ipNo, "VTN_PULSE=75", "_ReqFrom=N")
        Assert.Equal("75", SheetRow.Find(OpenSheet(ipNo, doCode, "N"), "VTN_PULSE").Cells(0))
        Assert.Equal("70", SheetRow.Find(OpenSheet(ipNo, doCode, "D"), "VTN_PULSE").Cells(0))
    End Sub

    <Fact>
    Public Sub ShowsBloodPressureAsOneRowOfSystolicAndDiastolic()
        Dim ipNo As String = NewPatient()
        Save(ipNo, "VTN_SBP=118", "VTN_DBP=76")
        Dim rows As List(Of SheetRow) = OpenSheet(ipNo, NewDoctor("Blood Pressure"))
        ' Blood Pressure renders as the DBP row alone, with systolic and diastolic joined by " -
        ' ".
        Assert.DoesNotContain(rows, Function(r) r.Column = "VTN_SBP")
        Assert.Equal("118 - 76", SheetRow.Find(rows, "VTN_DBP").Cells(0))
    End Sub

    <Fact>
    Public Sub ShowsBowelWashingAsYesOrNo()
        Dim ipNo As String = NewPatient()
        ' The older set is Y and the newer N, so newest-first gives No, then Yes.
        Save(ipNo, "_VitalDate=" & HoursAgo(1), "VTC_BOWELWASH=Y")
        Save(ipNo, "VTC_BOWELWASH=N")
        Assert.Equal({"No", "Yes"}, SheetRow.Find(OpenSheet(ipNo, NewDoctor("Bowel Washing")), "VTC_BOWELWASH").Cells.Take(2))
    End Sub

    <Fact>
    Public Sub ShowsTemperatureInCelsiusAndFahrenheit()
        Dim ipNo As String = NewPatient()
        Save(ipNo, "VTN_TEMPRATURE=37.5")
        ' 37.5 × 9/5 + 32 = 99.50, shown to two decimals.
        Assert.Equal("37.5 <sup>o</sup>C  - 99.50 <sup>o</sup>F", SheetRow.Find(OpenSheet(ipNo, NewDoctor("Temperature")), "VTN_TEMPRATURE").Cells(0))
    End Sub

End Class
