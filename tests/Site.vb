Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Mono.Data.Sqlite
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The site that tests/run.sh serves (VITALS_URL) on a database of its own (VITALS_DB), reached as the
' page's script and a browser reach it. Each test makes its own patient and doctor.
Public Module Site
    ''' <summary>
    ''' The same 19 columns in the same order as the data layer's list. Save blanks each one, and
    ''' the default-list test compares against it.
    ''' </summary>
    Public ReadOnly VitalColumns As String() = {"VTN_TEMPRATURE", "VTN_PULSE", "VTN_RESPIRATION", "VTN_SBP", "VTN_DBP", "VTN_WEIGHT", "VTN_HEIGHT", "VTN_BMI", "VTN_SPO2", "VTN_AO2SN", "VTN_PCO2", "VTN_BO2", "VTN_CVP", "VTN_PH", "VTN_FHS", "VTN_HC", "VTN_APGAR", "VTN_ABDOMGIRTH", "VTC_BOWELWASH"}
    ''' <summary>
    ''' Page paths are appended straight onto this value, so it has to end with a slash.
    ''' </summary>
    Private ReadOnly BaseUrl As String = Environment.GetEnvironmentVariable("VITALS_URL")
    Private ReadOnly Json As New JavaScriptSerializer
    ''' <summary>
    ''' One cookie container lasts the whole run, so the session made in Sub New serves every call
    ''' that names no browser.
    ''' </summary>
    Private ReadOnly SignedIn As HttpClient = NewBrowser()

    ' Signs SignedIn in as U1 by opening a sheet, as the page's script runs in a signed-in browser.
    Sub New()
        ' Seeds the user U1, whose code the saves record, and one age band of 18 to 120 that holds
        ' every test patient at age 40.
        Sql("INSERT INTO USERS VALUES ('U1', 'Nurse Asha')")
        Sql("INSERT INTO VITALS_RANGE (AGE_FROM, AGE_TO, TEMP_NORM_MIN, TEMP_NORM_MAX, TEMP_PANIC_MIN, TEMP_PANIC_MAX, PULSE_NORM_MIN, PULSE_NORM_MAX, PULSE_PANIC_MIN, PULSE_PANIC_MAX, SBP_NORM_MIN, SBP_NORM_MAX, SBP_PANIC_MIN, SBP_PANIC_MAX, DBP_NORM_MIN, DBP_NORM_MAX, DBP_PANIC_MIN, DBP_PANIC_MAX) VALUES (18, 120, 36.1, 37.2, 35, 40, 60, 100, 40, 140, 90, 120, 70, 180, 60, 80, 40, 110)")
        ' This first request goes through the sign-in handler, which stores U1, H1 and HospTime 24
        ' in this client's session.
        SignedIn.GetStringAsync(SheetUrl(NewPatient(), NewDoctor())).Wait()
    End Sub

    ''' <summary>
    ''' Runs straight against VITALS_DB, not through the site, and returns the first column of the
    ''' first row. Nothing means no row; DBNull means a null value.
    ''' </summary>
    Public Function Sql(ByVal text As String, ByVal ParamArray values As Object()) As Object
        Using con As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("VITALS_DB")), cmd As New SqliteCommand(text, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            con.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function NewPatient() As String
        ' Eight hex characters of a new GUID keep patients apart across tests and runs.
        Dim ipNo As String = "IP" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Age 40 falls inside the seeded band.
        Sql("INSERT INTO IP_ADMISSION VALUES (@p0, 40)", ipNo)
        Return ipNo
    End Function

    ' A doctor whose department maps the given vitals, in that order.
    Public Function NewDoctor(ByVal ParamArray mapping As String()) As String
        Dim doCode As String = "D" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Both values are the code, so each doctor's mapping stays separate from other doctors'.
        Sql("INSERT INTO DOCTOR VALUES (@p0, @p0)", doCode)
        For i As Integer = 0 To mapping.Length - 1
            ' Index i is stored as the mapping's order value, which the page sorts by.
            Sql("INSERT INTO DEPT_VITALS_MAPPING VALUES (@p0, @p1, @p2)", doCode, mapping(i), i)
        Next
        Return doCode
    End Function

    Public Function SheetUrl(ByVal ipNo As String, ByVal doCode As String, Optional ByVal callFrom As String = "N") As String
        ' The sign-in handler reads UsCode, MhCode and HospTime from this query on a request that
        ' has no session.
        Return BaseUrl & "VitalsNsNew.aspx?IpNo=" & ipNo & "&DoCode=" & doCode & "&AdmitDate=01/12/2026&CallFrom=" & callFrom & "&UsCode=U1&MhCode=H1&HospTime=24"
    End Function

    Public Function NewBrowser() As HttpClient
        ' Each client's own cookie container gives it a session of its own.
        Return New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    End Function

    ' Opens the sheet as a browser does: signed in by the sign-in stand-in on the first request.
    Public Function OpenSheet(ByVal ipNo As String, ByVal doCode As String, Optional ByVal callFrom As String = "N") As List(Of SheetRow)
        Using browser As HttpClient = NewBrowser()
            ' A new browser starts with no session, so the first GET is redirected through sign-in
            ' and back before the sheet is parsed.
            Return SheetRow.Parse(browser.GetStringAsync(SheetUrl(ipNo, doCode, callFrom)).Result)
        End Using
    End Function

    ' Calls a page method from the signed-in browser, or from the one given.
    Public Function CallPage(ByVal method As String, ByVal data As Dictionary(Of String, String), Optional ByVal browser As HttpClient = Nothing) As Object
        ' Page methods take a single paramData object, so the body is {"paramData": {...}}.
        Dim body As String = Json.Serialize(New Dictionary(Of String, Object) From {{"paramData", data}})
        Dim answer As HttpResponseMessage = If(browser, SignedIn).PostAsync(BaseUrl & "VitalsNsNew.aspx/" & method, New StringContent(body, Encoding.UTF8, "application/json")).Result
        ' ASP.NET wraps a page method's JSON result in a "d" property, which is unwrapped here.
        Return Json.DeserializeObject(answer.Content.ReadAsStringAsync().Result)("d")
    End Function

    ' Calls GetSaved with every key the page's script sends: blank vitals, a new set taken now, unless
    ' "KEY=value" pairs say otherwise. Returns the answer's STATUS.
    Public Function Save(ByVal ipNo As String, ByVal ParamArray pairs As String()) As String
        Return Save(SignedIn, ipNo, pairs)
    End Function

    Public Function Save(ByVal browser As HttpClient, ByVal ipNo As String, ByVal ParamArray pairs As String()) As String
        ' Defaults: source N, hospital time 1000 hours, new mode and no serial number.
        Dim data As New Dictionary(Of String, String) From {{"_VitalDate", ""}, {"zerovalue", ""}, {"_ReqFrom", "N"}, {"_Ipno", ipNo}, {"_DoCode", "D0"}, {"_MhCode", "H1"}, {"_HospTime", "1000"}, {"_Mode", "N"}, {"_Sslno", ""}, {"VTC_VITALFROM", "NS"}}
        For Each column As String In VitalColumns
            data(column) = ""
        Next
        For Each pair As String In pairs
            ' Splits at the first "=" only, so a value may itself contain "="; a later pair
            ' overwrites an earlier value.
            data(pair.Split("="c)(0)) = pair.Substring(pair.IndexOf("="c) + 1)
        Next
        ' A blank date asks the page to stamp the current time.
        data("_ChkDateTimeNow") = If(data("_VitalDate") = "", "Y", "N")
        Return CallPage("GetSaved", data, browser)("STATUS")
    End Function

    ''' <summary>
    ''' The default format is the one the page accepts; tests pass another format to get a refusal.
    ''' </summary>
    Public Function HoursAgo(ByVal hours As Double, Optional ByVal format As String = "dd/MM/yyyy hh:mm tt") As String
        Return DateTime.Now.AddHours(-hours).ToString(format, CultureInfo.InvariantCulture)
    End Function

    Public Function LastSlno(ByVal ipNo As String) As String
        ' Gives the newest serial number; for a patient with no sets, MAX is null and the result
        ' is "".
        Return Sql("SELECT MAX(VT_SLNO) FROM IP_VITALS WHERE IPNO = @p0", ipNo).ToString()
    End Function
End Module

' One row of the sheet's repeater, as rendered.
Public Class SheetRow
    ''' <summary>
    ''' Column is the hidden input's value, Display the row's class, and Range the markup of the
    ''' second cell.
    ''' </summary>
    Public Column, Display, Range As String
    ''' <summary>
    ''' Cells, Styles and Editable are index-aligned, one entry per reading cell, newest first.
    ''' </summary>
    Public Cells As New List(Of String)
    Public Styles As New List(Of String)
    Public Editable As New List(Of String)

    Public Shared Function Parse(ByVal html As String) As List(Of SheetRow)
        Dim rows As New List(Of SheetRow)
        ' Singleline lets "." cross line breaks, and the lazy quantifiers keep each match inside a
        ' single row.
        For Each m As Match In Regex.Matches(html, "<tr class='(?<d>\w*)'>.*?value=""(?<c>\w+)"" /></td>\s*<td>(?<r>.*?)</td>(?<cells>.*?)</tr>", RegexOptions.Singleline)
            Dim row As New SheetRow With {.Column = m.Groups("c").Value, .Display = m.Groups("d").Value, .Range = m.Groups("r").Value}
            ' A reading cell has an id of tdValue, a digit, an underscore and a number, then an
            ' optional style, the value before <small>, and an edit link whose class suffix is the
            ' editable flag.
            For Each cell As Match In Regex.Matches(m.Groups("cells").Value, "tdValue\d_\d+""(?: style=""(?<s>[^""]*)"")?>(?<v>.*?)<small>.*?class='edit(?<e>\w*)'", RegexOptions.Singleline)
                ' Line breaks are removed and the text trimmed, so multi-line cells compare as
                ' plain text.
                row.Cells.Add(cell.Groups("v").Value.Replace("<br />", "").Trim())
                row.Styles.Add(cell.Groups("s").Value)
                row.Editable.Add(cell.Groups("e").Value)
            Next
            rows.Add(row)
        Next
        Return rows
    End Function

    Public Shared Function Find(ByVal rows As List(Of SheetRow), ByVal column As String) As SheetRow
        ' Single throws when the column is missing or repeated, which fails the test.
        Return rows.Single(Function(r) r.Column = column)
    End Function
End Class
