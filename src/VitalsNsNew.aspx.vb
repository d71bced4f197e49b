Imports System.Web.UI.WebControls

Public Class NS_VitalsNsNew
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager1 As System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As System.Web.UI.UpdateProgress
    Protected WithEvents hidLoadSignficdata As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents rptVitals As System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Change flag for the page. Page_Load sets it to "1" on every postback, and
    ''' btnRefreshpage_ServerClick sets it back to 0 after rebuilding the grid.
    ''' </summary>
    Protected WithEvents hdnChanged As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnsSlno As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCharthtml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnRefreshpage As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents UpdatePanel1 As System.Web.UI.UpdatePanel
    Protected WithEvents ckhTemp As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhPulse As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhResp As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhBP As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhWeight As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhHeight As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhBMI As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhBSA As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhHR As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhHC As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhBW As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhWC As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhHipC As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhMidArm As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhHeadNC As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhSPO As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhCRT As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckhBGL As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' From-date box for the chart range. On the first request it is filled directly from the
    ''' AdmitDate request value, with no parsing or format check here.
    ''' </summary>
    Protected WithEvents TxtFromDate As System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' To-date box for the chart range. It is filled with today's date in dd/MM/yyyy, which is the
    ''' same pattern LoadTPRChart parses for _FromDate and _ToDate.
    ''' </summary>
    Protected WithEvents TxttoDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents divconfirmation As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Dim _vitalDto As New Cylaza.Sysatro.CAS.Core.VitalsDto
    ''' <summary>
    ''' Instance business object used by FillVitalsSeperateDivision (department mapping),
    ''' GetMinMaxUnitValuesForVitals and rptVitals_ItemDataBound (range lookups). The Shared web
    ''' methods cannot reach instance fields, so each of them creates its own IPVitalSignsBLL and
    ''' GenFunction.
    ''' </summary>
    Dim _vitalBLL As New Cylaza.Sysatro.CAS.Domain.VitalsBLL
    ''' <summary>
    ''' Helper for date formatting, date parsing, session checks and log writes. It is used only by
    ''' instance members; the Shared web methods create their own copy.
    ''' </summary>
    Dim _genFun As New GenFunction

    ''' <summary>
    ''' Runs on every request. The first request builds the vitals grid, and later postbacks only
    ''' raise the change flag. Because Load fires before a control's click handler,
    ''' btnRefreshpage_ServerClick can still reset that flag after this runs on the same postback.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If (Not IsPostBack) Then
            ' The AdmitDate value is copied as sent. If it is absent, the box is set from whatever
            ' Request.Item returns for a missing key.
            TxtFromDate.Value = Request.Item("AdmitDate")
            TxttoDate.Value = _genFun.GetDateString(DateTime.Now.Date, "dd/MM/yyyy")
            ' The session is checked after the date boxes are filled but before any patient data
            ' is read for the grid.
            _genFun.CheckSession()
            ' The grid is built only on the first request. Later postbacks keep the repeater's
            ' existing content unless the refresh button rebuilds it.
            FillVitalsSeperateDivision()
        Else
            ' Any postback, including the refresh button itself, marks the page as changed. The
            ' refresh click handler runs later in the page cycle and resets the flag to 0.
            hdnChanged.Value = "1"
        End If
    End Sub

    ''' <summary>
    ''' Builds the repeater source. It decides which vital codes to show and in what order, fetches
    ''' recent readings, and lays them out as one row per vital with up to five readings. It then
    ''' flags rows for display and attaches normal ranges and units before binding. It always
    ''' returns True. Exceptions from the business calls are not caught here and propagate to the
    ''' caller.
    ''' </summary>
    Private Function FillVitalsSeperateDivision() As Boolean
        Dim _dtIPVitals As New DataTable
        Dim _dtDeptMapping As New DataTable
        Dim _dtVitalsMain As New DataTable
        Dim _settingsBll As New Cylaza.Sysatro.CAS.Domain.SettingsBLL
        Dim _doctorBll As New Cylaza.Sysatro.CAS.Domain.DoctorBLL
        Dim _doctSettingDTO As New Cylaza.Sysatro.CAS.Core.DoctorSettingsDto
        Dim DoctorDept As String = ""
        Dim _IpVitalBll As New Cylaza.Sysatro.CAS.Domain.IPVitalSignsBLL
        Dim _displayAll As String = ""
        Dim _remainingList As String = ""
        Dim _defaultList As String = ""
        Dim _strLCFDateTime As String
        Dim _arr As String()
        Dim myDate As Date = Date.Today
        _strLCFDateTime = myDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        _doctSettingDTO = _settingsBll.GetDoctorSettings(Request.Item("DoCode"))
        Dim im As Integer
        ' Fallback list of every vital code this page can show, in default order. It is used whole
        ' when the doctor's department has no mapping, and otherwise as the pool of codes added
        ' after the mapped ones.
        _defaultList = "VTN_TEMPRATURE,VTN_PULSE,VTN_RESPIRATION,VTN_SBP,VTN_DBP,VTN_WEIGHT,VTN_HEIGHT,VTN_BMI,VTN_SPO2,VTN_AO2SN,VTN_PCO2,VTN_BO2,VTN_CVP,VTN_PH"
        _defaultList = _defaultList + ",VTN_FHS,VTN_HC,VTN_APGAR,VTN_ABDOMGIRTH,VTC_BOWELWASH"
        _displayAll = ""
        _remainingList = ""

        Dim _vitalType As String
        ' The department is found from the DoCode request value. Its mapping rows decide which
        ' vitals lead the list and which ones get DISPLAY = "Y".
        DoctorDept = _doctorBll.GetDoctorDepartment(Request.Item("DoCode"), True)
        _dtDeptMapping = _vitalBLL.GetDeptVitalsMappingData(DoctorDept, False, True)
        If _dtDeptMapping.Rows.Count > 0 Then
            ' Joins the DVC_TYPE labels into one comma-separated string, with no comma after the
            ' last one. For example, rows "Temperature" and "Blood Pressure" become
            ' "Temperature,Blood Pressure".
            For im = 0 To _dtDeptMapping.Rows.Count - 1
                _vitalType = _dtDeptMapping.Rows(im).Item("DVC_TYPE").ToString()
                If im = _dtDeptMapping.Rows.Count - 1 Then
                    _displayAll = _displayAll & _vitalType
                Else
                    _displayAll = _displayAll & _vitalType & ","
                End If
            Next
            ' Turns the labels into column codes and adds a trailing comma. "Temperature,Blood
            ' Pressure" becomes "VTN_TEMPRATURE,VTN_SBP,VTN_DBP,". Both branches below depend on
            ' that final comma, because they remove the last character to tidy the list.
            _displayAll = GetReplacedColumnName(_displayAll) & ","

            ' Keeps a copy of the department's own codes before the defaults are added. This copy
            ' is used later to set DISPLAY, so only the department's vitals are flagged "Y".
            _remainingList = _displayAll
            ' This compares string lengths, not item counts. The defaults are merged in only when
            ' the mapped string is shorter than the default string. Otherwise the mapped list is
            ' used alone with its trailing comma removed.
            If _displayAll.Trim.Length < _defaultList.Trim.Length Then
                Dim _arrDefaultList As String() = _defaultList.Trim.Split(",")
                Dim _arrdisplayList As String() = _displayAll.Trim.Split(",")
                Dim _Default As String
                Dim _display As String
                Dim _matchFound As String
                ' Adds each default code not already in the mapped list, in default order, each
                ' followed by a comma. Continuing the example, VTN_PULSE, VTN_RESPIRATION,
                ' VTN_WEIGHT and so on are appended after VTN_DBP. The department's own codes stay
                ' in front.
                For Each _Default In _arrDefaultList
                    _matchFound = "N"
                    For Each _display In _arrdisplayList
                        If _display = _Default Then
                            _matchFound = "Y"

                        End If
                    Next
                    If _matchFound = "N" Then
                        _displayAll = _displayAll & _Default & ","
                    End If
                Next
                ' Drops the trailing comma left by the merge loop so that splitting later does not
                ' produce an empty final item.
                _displayAll = _displayAll.Trim.Remove(_displayAll.Length - 1)
            Else
                _displayAll = _displayAll.Trim.Remove(_displayAll.Length - 1)
            End If
        Else
            ' With no department mapping, every default code is shown in default order.
            ' _remainingList stays empty, so the DISPLAY step further down is skipped and that
            ' column is left unset on every row.
            _displayAll = _defaultList
        End If
        ' Only a CallFrom value of "D" passes "D" to the query. An empty value or any other value
        ' passes "N". The same code list and the value 10 are sent in every case.
        If Not Request.Item("CallFrom") = "" Then
            If Request.Item("CallFrom") = "D" Then
                _dtIPVitals = _IpVitalBll.RetrieveTopNRowsOfNSVitals(Request.Item("IpNo"), _displayAll, 10, "D")
            Else
                _dtIPVitals = _IpVitalBll.RetrieveTopNRowsOfNSVitals(Request.Item("IpNo"), _displayAll, 10, "N")
            End If
        Else
            _dtIPVitals = _IpVitalBll.RetrieveTopNRowsOfNSVitals(Request.Item("IpNo"), _displayAll, 10, "N")
        End If

        ' Wide layout: each vital row holds five reading slots. Each slot has a serial number,
        ' formatted date, entering user, display text, raw value, raw diastolic value (blood
        ' pressure only) and an editable flag. A slot with no reading stays unset.
        _dtVitalsMain.Columns.Add("VITALNAME")
        _dtVitalsMain.Columns.Add("COLOUNMNAME")
        _dtVitalsMain.Columns.Add("VTSLNO_1")
        _dtVitalsMain.Columns.Add("VTDDATE_1")
        _dtVitalsMain.Columns.Add("ENTUSER_1")
        _dtVitalsMain.Columns.Add("VALUEVIEW_1")
        _dtVitalsMain.Columns.Add("ENTVALUE_1")
        _dtVitalsMain.Columns.Add("ENTVALUEDBP_1")
        _dtVitalsMain.Columns.Add("EDITABLE_1")
        _dtVitalsMain.Columns.Add("VTSLNO_2")
        _dtVitalsMain.Columns.Add("VTDDATE_2")
        _dtVitalsMain.Columns.Add("ENTUSER_2")
        _dtVitalsMain.Columns.Add("VALUEVIEW_2")
        _dtVitalsMain.Columns.Add("ENTVALUE_2")
        _dtVitalsMain.Columns.Add("ENTVALUEDBP_2")
        _dtVitalsMain.Columns.Add("EDITABLE_2")
        _dtVitalsMain.Columns.Add("VTSLNO_3")
        _dtVitalsMain.Columns.Add("VTDDATE_3")
        _dtVitalsMain.Columns.Add("ENTUSER_3")
        _dtVitalsMain.Columns.Add("VALUEVIEW_3")
        _dtVitalsMain.Columns.Add("ENTVALUE_3")
        _dtVitalsMain.Columns.Add("ENTVALUEDBP_3")
        _dtVitalsMain.Columns.Add("EDITABLE_3")
        _dtVitalsMain.Columns.Add("VTSLNO_4")
        _dtVitalsMain.Columns.Add("VTDDATE_4")
        _dtVitalsMain.Columns.Add("ENTUSER_4")
        _dtVitalsMain.Columns.Add("VALUEVIEW_4")
        _dtVitalsMain.Columns.Add("ENTVALUE_4")
        _dtVitalsMain.Columns.Add("ENTVALUEDBP_4")
        _dtVitalsMain.Columns.Add("EDITABLE_4")
        _dtVitalsMain.Columns.Add("VTSLNO_5")
        _dtVitalsMain.Columns.Add("VTDDATE_5")
        _dtVitalsMain.Columns.Add("ENTUSER_5")
        _dtVitalsMain.Columns.Add("VALUEVIEW_5")
        _dtVitalsMain.Columns.Add("ENTVALUE_5")
        _dtVitalsMain.Columns.Add("ENTVALUEDBP_5")
        _dtVitalsMain.Columns.Add("EDITABLE_5")
        _dtVitalsMain.Columns.Add("DISPLAY")

        Dim _SelectString As String
        ' _displayAll has already lost its trailing comma, so each split item is a code. Their
        ' order sets the row order in the grid.
        _arr = _displayAll.Split(",")
        Dim rowListSbp() As DataRow
        Dim row As String
        Dim rowListDbp() As DataRow
        For Each row In _arr
            ' Systolic readings do not get their own row. They are paired with diastolic readings
            ' in the single blood pressure row built when VTN_DBP comes up. "Blood Pressure"
            ' always expands to VTN_SBP followed by VTN_DBP, so that pairing is reached.
            If row = "VTN_SBP" Then
                Continue For
            ElseIf row = "VTN_DBP" Then
                ' Systolic and diastolic readings are each sorted newest first and paired by
                ' position. Slot 1 takes the newest of each, slot 2 the second newest of each, and
                ' so on.
                _SelectString = "VITALNAME='VTN_SBP'"
                rowListSbp = _dtIPVitals.Select(_SelectString, "VTD_DATE desc")
                _SelectString = "VITALNAME='VTN_DBP'"
                rowListDbp = _dtIPVitals.Select(_SelectString, "VTD_DATE desc")
                Dim _DtvitalsRow As DataRow = _dtVitalsMain.NewRow
                ' VITALNAME is the label shown to the user. COLOUNMNAME keeps the code, which
                ' later steps use to match DISPLAY, ranges, units and highlighting. The blood
                ' pressure row is keyed as VTN_DBP.
                _DtvitalsRow("VITALNAME") = GetInterpretedColumnName(row)
                _DtvitalsRow("COLOUNMNAME") = row
                ' A slot is filled only when both lists have a reading at that position. With 3
                ' systolic and 2 diastolic readings, only slots 1 and 2 are filled. The serial
                ' number, date and user of each slot come from the systolic reading.
                If (rowListSbp.Length > 0 And rowListDbp.Length > 0) Then
                    _DtvitalsRow("VTSLNO_1") = rowListSbp(0).Item("VT_SLNO").ToString
                    _DtvitalsRow("VTDDATE_1") = _genFun.GetDateString(rowListSbp(0).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                    _DtvitalsRow("ENTUSER_1") = rowListSbp(0).Item("USC_NAME").ToString
                    ' Shown as "systolic - diastolic", for example "120 - 80". The two parts are
                    ' also stored separately in ENTVALUE_n and ENTVALUEDBP_n.
                    _DtvitalsRow("VALUEVIEW_1") = rowListSbp(0).Item("VITALVALUE").ToString & " - " & rowListDbp(0).Item("VITALVALUE").ToString
                    _DtvitalsRow("ENTVALUE_1") = rowListSbp(0).Item("VITALVALUE").ToString
                    _DtvitalsRow("ENTVALUEDBP_1") = rowListDbp(0).Item("VITALVALUE").ToString

                    ' A reading is editable ("Y") when its date is no older than the session's
                    ' HospitalTime in hours. With HospitalTime 24 and now 10:00, a reading from
                    ' 11:00 the day before is "Y", and one from 09:00 the day before is "N".
                    ' GetSaved applies the same window to new dated entries.
                    If rowListSbp(0).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                        _DtvitalsRow("EDITABLE_1") = "Y"
                    Else
                        _DtvitalsRow("EDITABLE_1") = "N"
                    End If


                    ' Each further slot n needs index n-1 in both lists, so Length - 1 must be at
                    ' least n-1 in each.
                    If (rowListSbp.Length - 1 >= 1 And rowListDbp.Length - 1 >= 1) Then
                        _DtvitalsRow("VTSLNO_2") = rowListSbp(1).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_2") = _genFun.GetDateString(rowListSbp(1).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_2") = rowListSbp(1).Item("USC_NAME").ToString
                        _DtvitalsRow("VALUEVIEW_2") = rowListSbp(1).Item("VITALVALUE").ToString & " - " & rowListDbp(1).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUE_2") = rowListSbp(1).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUEDBP_2") = rowListDbp(1).Item("VITALVALUE").ToString
                        If rowListSbp(1).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_2") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_2") = "N"
                        End If
                    End If
                    If (rowListSbp.Length - 1 >= 2 And rowListDbp.Length - 1 >= 2) Then
                        _DtvitalsRow("VTSLNO_3") = rowListSbp(2).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_3") = _genFun.GetDateString(rowListSbp(2).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_3") = rowListSbp(2).Item("USC_NAME").ToString
                        _DtvitalsRow("VALUEVIEW_3") = rowListSbp(2).Item("VITALVALUE").ToString & " - " & rowListDbp(2).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUE_3") = rowListSbp(2).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUEDBP_3") = rowListDbp(2).Item("VITALVALUE").ToString
                        If rowListSbp(2).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_3") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_3") = "N"
                        End If
                    End If
                    If (rowListSbp.Length - 1 >= 3 And rowListDbp.Length - 1 >= 3) Then
                        _DtvitalsRow("VTSLNO_4") = rowListSbp(3).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_4") = _genFun.GetDateString(rowListSbp(3).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_4") = rowListSbp(3).Item("USC_NAME").ToString
                        _DtvitalsRow("VALUEVIEW_4") = rowListSbp(3).Item("VITALVALUE").ToString & " - " & rowListDbp(3).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUE_4") = rowListSbp(3).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUEDBP_4") = rowListDbp(3).Item("VITALVALUE").ToString
                        If rowListSbp(3).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_4") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_4") = "N"
                        End If
                    End If
                    If (rowListSbp.Length - 1 >= 4 And rowListDbp.Length - 1 >= 4) Then
                        _DtvitalsRow("VTSLNO_5") = rowListSbp(4).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_5") = _genFun.GetDateString(rowListSbp(4).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_5") = rowListSbp(4).Item("USC_NAME").ToString
                        _DtvitalsRow("VALUEVIEW_5") = rowListSbp(4).Item("VITALVALUE").ToString & " - " & rowListDbp(4).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUE_5") = rowListSbp(4).Item("VITALVALUE").ToString
                        _DtvitalsRow("ENTVALUEDBP_5") = rowListDbp(4).Item("VITALVALUE").ToString
                        If rowListSbp(4).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_5") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_5") = "N"
                        End If
                    End If

                End If

                _dtVitalsMain.Rows.Add(_DtvitalsRow)

            Else
                ' Single-valued vitals: rows for this code, newest first. The filter text is built
                ' from the code itself, and the codes come from the fixed list or the replaced
                ' mapping labels.
                _SelectString = "VITALNAME='" & row & "'"
                rowListSbp = _dtIPVitals.Select(_SelectString, "VTD_DATE desc")
                Dim _DtvitalsRow As DataRow = _dtVitalsMain.NewRow
                _DtvitalsRow("VITALNAME") = GetInterpretedColumnName(row)
                _DtvitalsRow("COLOUNMNAME") = row
                If rowListSbp.Length > 0 Then
                    _DtvitalsRow("VTSLNO_1") = rowListSbp(0).Item("VT_SLNO").ToString
                    _DtvitalsRow("VTDDATE_1") = _genFun.GetDateString(rowListSbp(0).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                    _DtvitalsRow("ENTUSER_1") = rowListSbp(0).Item("USC_NAME").ToString
                    ' Temperature is shown in both scales from the stored Celsius value,
                    ' Fahrenheit with two decimals. For example, 37 becomes "37 °C - 98.60 °F",
                    ' written with <sup>o</sup> markup for the degree sign.
                    If row = "VTN_TEMPRATURE" Then
                        _DtvitalsRow("VALUEVIEW_1") = rowListSbp(0).Item("VITALVALUE").ToString & " <sup>o</sup>C  - " & FormatNumber(((rowListSbp(0).Item("VITALVALUE") * 9 / 5) + 32), 2) + " <sup>o</sup>F "
                    ElseIf row = "VTC_BOWELWASH" Then
                        If (rowListSbp(0).Item("VITALVALUE").ToString.Trim = "Y") Then
                            _DtvitalsRow("VALUEVIEW_1") = "Yes"
                        Else
                            _DtvitalsRow("VALUEVIEW_1") = "No"
                        End If
                    Else
                        _DtvitalsRow("VALUEVIEW_1") = rowListSbp(0).Item("VITALVALUE").ToString
                    End If

                    ' ENTVALUE keeps the raw stored value for every vital. Display conversions
                    ' affect only VALUEVIEW.
                    _DtvitalsRow("ENTVALUE_1") = rowListSbp(0).Item("VITALVALUE").ToString


                    If rowListSbp(0).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                        _DtvitalsRow("EDITABLE_1") = "Y"
                    Else
                        _DtvitalsRow("EDITABLE_1") = "N"
                    End If

                    ' Slots 2 to 5 repeat slot 1's rules for the next older readings. Each slot is
                    ' filled only if that many readings exist, so a vital with 2 readings leaves
                    ' slots 3 to 5 unset.
                    If (rowListSbp.Length - 1) >= 1 Then
                        _DtvitalsRow("VTSLNO_2") = rowListSbp(1).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_2") = _genFun.GetDateString(rowListSbp(1).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_2") = rowListSbp(1).Item("USC_NAME").ToString
                        If row = "VTN_TEMPRATURE" Then
                            _DtvitalsRow("VALUEVIEW_2") = rowListSbp(1).Item("VITALVALUE").ToString & " <sup>o</sup>C  - " & FormatNumber(((rowListSbp(1).Item("VITALVALUE") * 9 / 5) + 32), 2) + " <sup>o</sup>F "
                        ElseIf row = "VTC_BOWELWASH" Then
                            If (rowListSbp(1).Item("VITALVALUE").ToString.Trim = "Y") Then
                                _DtvitalsRow("VALUEVIEW_2") = "Yes"
                            Else
                                _DtvitalsRow("VALUEVIEW_2") = "No"
                            End If
                        Else
                            _DtvitalsRow("VALUEVIEW_2") = rowListSbp(1).Item("VITALVALUE").ToString
                        End If


                        _DtvitalsRow("ENTVALUE_2") = rowListSbp(1).Item("VITALVALUE").ToString

                        If rowListSbp(1).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_2") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_2") = "N"
                        End If
                    End If
                    If (rowListSbp.Length - 1) >= 2 Then
                        _DtvitalsRow("VTSLNO_3") = rowListSbp(2).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_3") = _genFun.GetDateString(rowListSbp(2).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_3") = rowListSbp(2).Item("USC_NAME").ToString
                        If row = "VTN_TEMPRATURE" Then
                            _DtvitalsRow("VALUEVIEW_3") = rowListSbp(2).Item("VITALVALUE").ToString & " <sup>o</sup>C  - " & FormatNumber(((rowListSbp(2).Item("VITALVALUE") * 9 / 5) + 32), 2) + " <sup>o</sup>F "
                        ElseIf row = "VTC_BOWELWASH" Then
                            If (rowListSbp(2).Item("VITALVALUE").ToString.Trim = "Y") Then
                                _DtvitalsRow("VALUEVIEW_3") = "Yes"
                            Else
                                _DtvitalsRow("VALUEVIEW_3") = "No"
                            End If
                        Else
                            _DtvitalsRow("VALUEVIEW_3") = rowListSbp(2).Item("VITALVALUE").ToString
                        End If
                        _DtvitalsRow("ENTVALUE_3") = rowListSbp(2).Item("VITALVALUE").ToString
                        If rowListSbp(2).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_3") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_3") = "N"
                        End If
                    End If
                    If (rowListSbp.Length - 1) >= 3 Then
                        _DtvitalsRow("VTSLNO_4") = rowListSbp(3).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_4") = _genFun.GetDateString(rowListSbp(3).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_4") = rowListSbp(3).Item("USC_NAME").ToString
                        If row = "VTN_TEMPRATURE" Then
                            _DtvitalsRow("VALUEVIEW_4") = rowListSbp(3).Item("VITALVALUE").ToString & " <sup>o</sup>C  - " & FormatNumber(((rowListSbp(3).Item("VITALVALUE") * 9 / 5) + 32), 2) + " <sup>o</sup>F "
                        ElseIf row = "VTC_BOWELWASH" Then
                            If (rowListSbp(3).Item("VITALVALUE").ToString.Trim = "Y") Then
                                _DtvitalsRow("VALUEVIEW_4") = "Yes"
                            Else
                                _DtvitalsRow("VALUEVIEW_4") = "No"
                            End If
                        Else
                            _DtvitalsRow("VALUEVIEW_4") = rowListSbp(3).Item("VITALVALUE").ToString
                        End If

                        _DtvitalsRow("ENTVALUE_4") = rowListSbp(3).Item("VITALVALUE").ToString
                        If rowListSbp(3).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_4") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_4") = "N"
                        End If
                    End If
                    If (rowListSbp.Length - 1) >= 4 Then
                        _DtvitalsRow("VTSLNO_5") = rowListSbp(4).Item("VT_SLNO").ToString
                        _DtvitalsRow("VTDDATE_5") = _genFun.GetDateString(rowListSbp(4).Item("VTD_DATE"), "dd MMM yyyy hh:mm tt")
                        _DtvitalsRow("ENTUSER_5") = rowListSbp(4).Item("USC_NAME").ToString
                        If row = "VTN_TEMPRATURE" Then

                            _DtvitalsRow("VALUEVIEW_5") = rowListSbp(4).Item("VITALVALUE").ToString & " <sup>o</sup>C  - " & FormatNumber(((rowListSbp(4).Item("VITALVALUE") * 9 / 5) + 32), 2) + " <sup>o</sup>F "

                        ElseIf row = "VTC_BOWELWASH" Then
                            If (rowListSbp(4).Item("VITALVALUE").ToString.Trim = "Y") Then
                                _DtvitalsRow("VALUEVIEW_5") = "Yes"
                            Else
                                _DtvitalsRow("VALUEVIEW_5") = "No"
                            End If
                        Else
                            _DtvitalsRow("VALUEVIEW_5") = rowListSbp(4).Item("VITALVALUE").ToString
                        End If

                        _DtvitalsRow("ENTVALUE_5") = rowListSbp(4).Item("VITALVALUE").ToString
                        If rowListSbp(4).Item("VTD_DATE") >= DateTime.Now.AddHours(-(Session.Item("HospitalTime"))) Then

                            _DtvitalsRow("EDITABLE_5") = "Y"
                        Else
                            _DtvitalsRow("EDITABLE_5") = "N"
                        End If
                    End If

                End If
                _dtVitalsMain.Rows.Add(_DtvitalsRow)
            End If
        Next

        ' Skipped when there was no department mapping. Otherwise each row gets DISPLAY "Y" if its
        ' code appears in the department's own list and "N" if it was added from the defaults. The
        ' blood pressure row matches through VTN_DBP.
        If _remainingList.Trim.Length > 0 Then

            Dim _arrRemainList As String() = _remainingList.Trim.Split(",")
            Dim _iColumn_1 As Integer
            Dim _matchFound As String
            Dim _ColoumnNameMain As String
            Dim _Remaining As String
            For _iColumn_1 = 0 To (_dtVitalsMain.Rows.Count - 1)
                _matchFound = "N"
                _ColoumnNameMain = _dtVitalsMain.Rows(_iColumn_1)("COLOUNMNAME").ToString.Trim
                For Each _Remaining In _arrRemainList
                    If _Remaining.Trim = _ColoumnNameMain.Trim Then
                        _matchFound = "Y"
                    End If
                Next
                If _matchFound = "Y" Then
                    _dtVitalsMain.Rows(_iColumn_1)("DISPLAY") = "Y"
                Else
                    _dtVitalsMain.Rows(_iColumn_1)("DISPLAY") = "N"
                End If
            Next
        End If


        ' The range and unit columns are added after every row exists, because that step looks up
        ' each row by its code.
        _dtVitalsMain = GetMinMaxUnitValuesForVitals(_dtVitalsMain)

        ' Binding raises rptVitals_ItemDataBound once for each item, which applies the red
        ' highlighting.
        rptVitals.DataSource = _dtVitalsMain
        rptVitals.DataBind()
        Return True

    End Function
    ''' <summary>
    ''' Adds NORMALMIN, NORMALMAX and UNIT columns, plus second-set columns NORMALMIN2, NORMALMAX2
    ''' and UNIT2, and fills them per vital code. Patient ranges come from row 0 of GetVitalsRange,
    ''' so that result needs at least one row. A few codes use fixed ranges instead. Codes not
    ''' listed, such as VTN_BMI and VTC_BOWELWASH, get no range or unit.
    ''' </summary>
    Private Function GetMinMaxUnitValuesForVitals(ByVal _dt As DataTable) As DataTable

        Dim _dtPatVitals As DataTable
        Dim _settingsBll As New Cylaza.Sysatro.CAS.Domain.SettingsBLL
        Dim _dtoClsHospitalSettings As New Cylaza.Sysatro.CAS.Core.HospitalSettingsDto
        ' The hospital's default temperature unit decides how the stored temperature range is
        ' read: as Celsius when it is "C", and as Fahrenheit otherwise.
        _dtoClsHospitalSettings = _settingsBll.GetHospitalSettings()
        _dtPatVitals = _vitalBLL.GetVitalsRange(Request.Item("IpNo"), "", "", "", "IP")

        ' The new columns are added to the table passed in, which is also returned. The caller's
        ' table is changed in place.
        _dt.Columns.Add("NORMALMIN")
        _dt.Columns.Add("NORMALMAX")
        _dt.Columns.Add("UNIT")

        _dt.Columns.Add("NORMALMIN2")
        _dt.Columns.Add("NORMALMAX2")
        _dt.Columns.Add("UNIT2")

        Dim TempMinCelsius As Double
        Dim TempMaxCelsius As Double
        Dim TempMinFahrenheit As Double
        Dim TempMaxFahrenheit As Double

        For iColm As Integer = 0 To _dt.Rows.Count - 1
            Dim strColumnName As String = _dt.Rows(iColm).Item("COLOUNMNAME").ToString()
            If strColumnName = "VTN_TEMPRATURE" Then
                ' In the Celsius branch, the first set holds the stored Celsius range and the
                ' second set holds the Fahrenheit conversion. With 36.5 to 37.5 stored, the result
                ' is 36.5–37.5 °C and 97.7–99.5 °F.
                If _dtoClsHospitalSettings.DefaultUnitOfTemp = "C" Then
                    _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("TEMP_NORM_MIN").ToString()
                    _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("TEMP_NORM_MAX").ToString()
                    _dt.Rows(iColm).Item("UNIT") = IIf(_dtoClsHospitalSettings.DefaultUnitOfTemp = "F", "<sup>o</sup>F", "<sup>o</sup>C")

                    TempMinCelsius = Val(_dtPatVitals.Rows(0).Item("TEMP_NORM_MIN"))
                    TempMaxCelsius = Val(_dtPatVitals.Rows(0).Item("TEMP_NORM_MAX"))

                    ' Only positive limits are converted. A zero, blank or non-numeric limit (Val
                    ' gives 0) leaves the Fahrenheit value at its starting 0.
                    If (TempMinCelsius > 0) Then
                        TempMinFahrenheit = (TempMinCelsius * 9 / 5) + 32
                    End If

                    If (TempMaxCelsius > 0) Then
                        TempMaxFahrenheit = (TempMaxCelsius * 9 / 5) + 32
                    End If

                    _dt.Rows(iColm).Item("NORMALMIN2") = TempMinFahrenheit.ToString()
                    _dt.Rows(iColm).Item("NORMALMAX2") = TempMaxFahrenheit.ToString()
                    _dt.Rows(iColm).Item("UNIT2") = "<sup>o</sup>F"
                Else
                    ' In the non-"C" branch, the stored range is taken as Fahrenheit. It goes into
                    ' the second set, and the Celsius first set is derived from it, so temperature
                    ' rows always list Celsius first.
                    _dt.Rows(iColm).Item("NORMALMIN2") = Val(_dtPatVitals.Rows(0).Item("TEMP_NORM_MIN"))
                    _dt.Rows(iColm).Item("NORMALMAX2") = Val(_dtPatVitals.Rows(0).Item("TEMP_NORM_MAX"))
                    _dt.Rows(iColm).Item("UNIT2") = "<sup>o</sup>F"

                    TempMinFahrenheit = Val(_dtPatVitals.Rows(0).Item("TEMP_NORM_MIN"))
                    TempMaxFahrenheit = Val(_dtPatVitals.Rows(0).Item("TEMP_NORM_MAX"))

                    If (TempMinFahrenheit > 0) Then
                        ' Fahrenheit is converted to Celsius by subtracting 32 and dividing by
                        ' 1.8, rounded to two decimals. For example, 97.7 gives 36.5 and 99.5
                        ' gives 37.5. Non-positive limits stay at 0.
                        TempMinCelsius = Math.Round(((TempMinFahrenheit - 32) / 1.8), 2)
                    End If

                    If (TempMaxFahrenheit > 0) Then
                        TempMaxCelsius = Math.Round(((TempMaxFahrenheit - 32) / 1.8), 2)
                    End If

                    _dt.Rows(iColm).Item("NORMALMIN") = TempMinCelsius.ToString()
                    _dt.Rows(iColm).Item("NORMALMAX") = TempMaxCelsius.ToString()
                    _dt.Rows(iColm).Item("UNIT") = "<sup>o</sup>C"
                End If
            ElseIf strColumnName = "VTN_PULSE" Then
                ' These range values are stored as they come from the patient range row, without
                ' conversion.
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("PULSE_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("PULSE_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = "/min"


            ElseIf strColumnName = "VTN_RESPIRATION" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("RESP_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("RESP_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = "/min"

            ElseIf strColumnName = "VTN_SBP" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("SBP_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("SBP_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = "mm Hg"
            ElseIf strColumnName = "VTN_DBP" Then
                ' The combined blood pressure row, keyed VTN_DBP, carries both ranges. The
                ' systolic range goes in the first set and the diastolic range in the second set.
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("SBP_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("SBP_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = "mm Hg"

                _dt.Rows(iColm).Item("NORMALMIN2") = _dtPatVitals.Rows(0).Item("DBP_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX2") = _dtPatVitals.Rows(0).Item("DBP_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT2") = "mm Hg"


            ElseIf strColumnName = "VTN_WEIGHT" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("WEIGHT_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("WEIGHT_MAX")
                _dt.Rows(iColm).Item("UNIT") = "kg"


            ElseIf strColumnName = "VTN_HEIGHT" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("HEIGHT_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("HEIGHT_MAX")
                _dt.Rows(iColm).Item("UNIT") = "cm"

            ElseIf strColumnName = "VTN_SPO2" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("SPO2_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("SPO2_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = "%"

            ElseIf strColumnName = "VTN_AO2SN" Then
                ' These codes use fixed ranges written here, not values from the patient range
                ' row.
                _dt.Rows(iColm).Item("NORMALMIN") = "0"
                _dt.Rows(iColm).Item("NORMALMAX") = "100"
                _dt.Rows(iColm).Item("UNIT") = "%"

            ElseIf strColumnName = "VTN_PCO2" Then
                _dt.Rows(iColm).Item("NORMALMIN") = "0"
                _dt.Rows(iColm).Item("NORMALMAX") = "100"
                _dt.Rows(iColm).Item("UNIT") = "%"

            ElseIf strColumnName = "VTN_BO2" Then
                _dt.Rows(iColm).Item("NORMALMIN") = "22"
                _dt.Rows(iColm).Item("NORMALMAX") = "26"
                _dt.Rows(iColm).Item("UNIT") = "%"

            ElseIf strColumnName = "VTN_CVP" Then
                _dt.Rows(iColm).Item("NORMALMIN") = "0"
                _dt.Rows(iColm).Item("NORMALMAX") = "200"
                _dt.Rows(iColm).Item("UNIT") = "mm/H<sub>2</sub>O"

            ElseIf strColumnName = "VTN_PH" Then
                _dt.Rows(iColm).Item("NORMALMIN") = "0"
                _dt.Rows(iColm).Item("NORMALMAX") = "14"
                _dt.Rows(iColm).Item("UNIT") = " " 'pH

            ElseIf strColumnName = "VTN_FHS" Then
                _dt.Rows(iColm).Item("NORMALMIN") = "100"
                _dt.Rows(iColm).Item("NORMALMAX") = "200"
                _dt.Rows(iColm).Item("UNIT") = "bpm"

            ElseIf strColumnName = "VTN_HC" Then
                ' Head circumference, Apgar and abdominal girth ranges come from their own patient
                ' range columns. Apgar has a blank unit.
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("HEADC_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("HEADC_MAX")
                _dt.Rows(iColm).Item("UNIT") = "cm"

            ElseIf strColumnName = "VTN_APGAR" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("VNN_APGAR_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("VNN_APGAR_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = " "
            ElseIf strColumnName = "VTN_ABDOMGIRTH" Then
                _dt.Rows(iColm).Item("NORMALMIN") = _dtPatVitals.Rows(0).Item("VNN_ABDOMGIRTH_NORM_MIN")
                _dt.Rows(iColm).Item("NORMALMAX") = _dtPatVitals.Rows(0).Item("VNN_ABDOMGIRTH_NORM_MAX")
                _dt.Rows(iColm).Item("UNIT") = "cm"
            End If
        Next

        Return _dt
    End Function
    ''' <summary>
    ''' Maps a column code to the label shown in the grid. Some labels contain HTML sub tags or
    ''' leading spaces. Any code not listed is returned unchanged. VTN_SBP has no entry because the
    ''' blood pressure row is labelled through VTN_DBP.
    ''' </summary>
    Private Function GetInterpretedColumnName(ByVal _ColumnName As String) As String
        If _ColumnName = "VTN_TEMPRATURE" Then
            _ColumnName = "Temperature"
        ElseIf _ColumnName = "VTN_PULSE" Then
            _ColumnName = "Pulse (/min)"
        ElseIf _ColumnName = "VTN_RESPIRATION" Then
            _ColumnName = "Resp (/min)"
        ElseIf _ColumnName = "VTN_DBP" Then
            _ColumnName = "BP (mm Hg)"
        ElseIf _ColumnName = "VTN_WEIGHT" Then
            _ColumnName = "Weight (kg)"
        ElseIf _ColumnName = "VTN_HEIGHT" Then
            _ColumnName = "Height (cm)"
        ElseIf _ColumnName = "VTN_BMI" Then
            _ColumnName = "BMI (kg/m²)"
        ElseIf _ColumnName = "VTN_SPO2" Then
            _ColumnName = "SpO<sub>2</sub>(%)"
        ElseIf _ColumnName = "VTN_AO2SN" Then
            _ColumnName = " ETCO<sub>2</sub>(%)"
        ElseIf _ColumnName = "VTN_PCO2" Then
            _ColumnName = "PCO<sub>2</sub>(%)"
        ElseIf _ColumnName = "VTN_BO2" Then
            _ColumnName = "HCO<sub>3</sub>(%)"
        ElseIf _ColumnName = "VTN_CVP" Then
            _ColumnName = " CVP (mm/H<sub>2</sub>O)"
        ElseIf _ColumnName = "VTN_PH" Then
            _ColumnName = "pH"
        ElseIf _ColumnName = "VTN_FHS" Then
            _ColumnName = " FHS (bpm)"
        ElseIf _ColumnName = "VTN_HC" Then
            _ColumnName = "  H C (cm)"
        ElseIf _ColumnName = "VTN_APGAR" Then
            _ColumnName = "A S"
        ElseIf _ColumnName = "VTN_ABDOMGIRTH" Then
            _ColumnName = " A G (cm)"
        ElseIf _ColumnName = "VTC_BOWELWASH" Then
            _ColumnName = "Bowel Washing"
        End If
        Return _ColumnName
    End Function
    ''' <summary>
    ''' Turns the department mapping labels into column codes by plain substring replacement over
    ''' the whole comma-joined string. Every replacement scans the output of the earlier ones and
    ''' matches inside longer words too. A new label or code that contains an existing pattern, such
    ''' as "PH", "AS" or "AG", would be rewritten as well, so the order of these lines matters.
    ''' </summary>
    Private Function GetReplacedColumnName(ByVal _rList As String) As String
        _rList = _rList.Replace("Temperature", "VTN_TEMPRATURE")
        _rList = _rList.Replace("Pulse", "VTN_PULSE")
        _rList = _rList.Replace("Respiration", "VTN_RESPIRATION")
        ' One label expands to two codes. This is why the later row loop skips VTN_SBP and builds
        ' a single blood pressure row at VTN_DBP.
        _rList = _rList.Replace("Blood Pressure", "VTN_SBP,VTN_DBP")
        _rList = _rList.Replace("Weight", "VTN_WEIGHT")
        _rList = _rList.Replace("Height", "VTN_HEIGHT")
        _rList = _rList.Replace("BMI", "VTN_BMI")
        _rList = _rList.Replace("SPO2", "VTN_SPO2")
        _rList = _rList.Replace("ETCO2", "VTN_AO2SN")
        _rList = _rList.Replace("PCO2", "VTN_PCO2")
        _rList = _rList.Replace("HCO3", "VTN_BO2")
        _rList = _rList.Replace("CVP", "VTN_CVP")
        _rList = _rList.Replace("PH", "VTN_PH")         'pH 
        _rList = _rList.Replace("FHS", "VTN_FHS")
        _rList = _rList.Replace("Head C", "VTN_HC")
        ' Replace here is case-sensitive. Lowercase text such as "as" in "Bowel Washing" is not
        ' changed by this line, and only uppercase "AS" is.
        _rList = _rList.Replace("AS", "VTN_APGAR")
        _rList = _rList.Replace("AG", "VTN_ABDOMGIRTH")
        _rList = _rList.Replace("Bowel Washing", "VTC_BOWELWASH")
        Return _rList
    End Function
    ''' <summary>
    ''' Rebuilds the grid from current data and resets the change flag. This overrides the "1" that
    ''' Page_Load set earlier in the same postback.
    ''' </summary>
    Protected Sub btnRefreshpage_ServerClick(sender As Object, e As EventArgs) Handles btnRefreshpage.ServerClick
        FillVitalsSeperateDivision()
        hdnChanged.Value = 0
    End Sub
    ''' <summary>
    ''' Shared web method for client script. It saves one set of vital readings from a key-value
    ''' dictionary and returns STATUS "1" on success or "0" when the save returns false. When an
    ''' exception occurs, STATUS holds the exception message instead. Every key read here must be
    ''' present, because a missing key throws and is reported through STATUS.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Shared Function GetSaved(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim _dictReturn As New Dictionary(Of String, String)
        Dim _nmInfoDto As New Cylaza.Sysatro.CAS.Core.VitalsDto
        Dim _IpVitalBll As New Cylaza.Sysatro.CAS.Domain.IPVitalSignsBLL
        Dim _genFun As New GenFunction
        Try
            ' VitalDate stays Nothing and haveDate is 0 unless the caller supplies an explicit
            ' date by sending _ChkDateTimeNow as "N".
            _nmInfoDto.VitalDate = Nothing
            If paramData("_ChkDateTimeNow").Trim() = "N" Then
                Dim _dtDate As DateTime
                ' The explicit date must match dd/MM/yyyy hh:mm tt, for example "05/03/2024 02:30
                ' PM". Any other format is rejected before anything is saved.
                If Not _genFun.ConvertToDate(paramData("_VitalDate").Trim(), _dtDate, "dd/MM/yyyy hh:mm tt") Then
                    Throw (New Exception("Date Format is not Valid "))
                End If
                _nmInfoDto.VitalDate = _dtDate
                ' Dated entries are allowed only inside the last _HospTime hours. With _HospTime
                ' "24" at 10:00, a date of 09:00 the day before is equal to or older than the
                ' cutoff and is rejected, while 10:30 the day before is accepted. A non-numeric
                ' _HospTime gives 0, so only dates later than now pass.
                Dim _dtHospitalTime As DateTime = DateTime.Now.AddHours(-(Val(paramData("_HospTime").Trim())))
                If _dtDate <= _dtHospitalTime Then 'Vital Entry is blocked for the date.
                    Throw (New Exception("Vital Entry is blocked for the selected date"))
                End If
                _nmInfoDto.haveDate = 1
            Else
                _nmInfoDto.haveDate = 0
            End If


            ' Numeric vitals go through Val, which reads leading digits. "37.5" stays 37.5, "98x"
            ' becomes 98, and a blank or non-numeric value becomes 0. The zerovalue key below is
            ' passed along separately.
            _nmInfoDto.Temperatue = Val(paramData("VTN_TEMPRATURE").Trim())
            _nmInfoDto.Pulse = Val(paramData("VTN_PULSE").Trim())
            _nmInfoDto.Respiration = Val(paramData("VTN_RESPIRATION").Trim())
            _nmInfoDto.SBP = Val(paramData("VTN_SBP").Trim())
            _nmInfoDto.DBP = Val(paramData("VTN_DBP").Trim())
            _nmInfoDto.SPO2 = Val(paramData("VTN_SPO2").Trim())
            _nmInfoDto.Weight = Val(paramData("VTN_WEIGHT").Trim())
            _nmInfoDto.Height = Val(paramData("VTN_HEIGHT").Trim())
            _nmInfoDto.BMI = Val(paramData("VTN_BMI").Trim())
            _nmInfoDto.ETCO2 = Val(paramData("VTN_AO2SN").Trim())
            _nmInfoDto.PCO2 = Val(paramData("VTN_PCO2").Trim())
            _nmInfoDto.HCO3 = Val(paramData("VTN_BO2").Trim())
            _nmInfoDto.CVP = Val(paramData("VTN_CVP").Trim())
            _nmInfoDto.pH = Val(paramData("VTN_PH").Trim())
            _nmInfoDto.FHS = Val(paramData("VTN_FHS").Trim())
            _nmInfoDto.HeadCircumference = Val(paramData("VTN_HC").Trim())
            _nmInfoDto.ApgarScore = Val(paramData("VTN_APGAR").Trim())
            _nmInfoDto.AbdominalGirth = Val(paramData("VTN_ABDOMGIRTH").Trim())
            ' Bowel washing is passed as trimmed text, not converted to a number.
            _nmInfoDto.BowelWash = paramData("VTC_BOWELWASH").Trim()


            _nmInfoDto.DataFrom = paramData("_ReqFrom").Trim()
            _nmInfoDto.IpNo = paramData("_Ipno").Trim()
            _nmInfoDto.DoCode = paramData("_DoCode").Trim()
            ' The entering user comes from the server session, not from the request data. An empty
            ' session value aborts the save with a "Session has expired" status.
            _nmInfoDto.UserCode = Convert.ToString(System.Web.HttpContext.Current.Session("UserCode"))
            If _nmInfoDto.UserCode = "" Then Throw (New Exception("Session has expired"))
            _nmInfoDto.MultiHospitalCode = paramData("_MhCode").Trim()
            _nmInfoDto.sZeroValue = paramData("zerovalue")

            ' Mode "E" passes the _Sslno serial so an existing entry is targeted. Any other mode
            ' passes an empty serial.
            If paramData("_Mode").Trim() = "E" Then
                If _IpVitalBll.SaveNSVitalSigns(_nmInfoDto, paramData("_Sslno").Trim(), paramData("VTC_VITALFROM").Trim()) Then
                    _dictReturn.Add("STATUS", "1")
                Else
                    _dictReturn.Add("STATUS", "0")
                End If

            Else
                If _IpVitalBll.SaveNSVitalSigns(_nmInfoDto, "", paramData("VTC_VITALFROM").Trim()) Then
                    _dictReturn.Add("STATUS", "1")
                Else
                    _dictReturn.Add("STATUS", "0")
                End If
            End If
            Return _dictReturn
        Catch ex As Exception
            ' Any failure above is logged and its message returned as STATUS. Callers must treat
            ' any STATUS other than "1" or "0" as an error text.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _dictReturn.Add("STATUS", ex.Message)
            Return _dictReturn
        End Try
    End Function
    ''' <summary>
    ''' Shared web method that returns the stored values of one vitals entry, found by serial
    ''' number, IP number and hospital code, keyed by column code. The client can use this to fill
    ''' an edit form.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Shared Function FetchDataAsPerVtSlno(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim _dictReturn As New Dictionary(Of String, String)
        Dim _IpVitalBll As New Cylaza.Sysatro.CAS.Domain.IPVitalSignsBLL
        Dim _genFun As New GenFunction
        Dim _dtIPVitals As New DataTable
        Try
            ' Stops with a failure status when the session has no user code.
            If Convert.ToString(System.Web.HttpContext.Current.Session("UserCode")) = "" Then Throw (New Exception("Session has expired"))
            Dim _VitalsSlno As String = paramData("_VtSlno").Trim()
            Dim _Ipno As String = paramData("_IpNo").Trim()
            Dim _MultiHospCode As String = paramData("_MhCode").Trim()
            _dtIPVitals = _IpVitalBll.FetchVitalsAsPerVtSlno(_VitalsSlno, _Ipno, _MultiHospCode)
            ' Only the first returned row is used. When nothing matches, the result is an empty
            ' dictionary with no STATUS key, which differs from both the success and failure
            ' shapes.
            If _dtIPVitals.Rows.Count > 0 Then
                _dictReturn.Add("VTN_TEMPRATURE", _dtIPVitals.Rows(0).Item("VTN_TEMPRATURE").ToString())
                _dictReturn.Add("VTN_PULSE", _dtIPVitals.Rows(0).Item("VTN_PULSE").ToString())
                _dictReturn.Add("VTN_RESPIRATION", _dtIPVitals.Rows(0).Item("VTN_RESPIRATION").ToString())
                _dictReturn.Add("VTN_SBP", _dtIPVitals.Rows(0).Item("VTN_SBP").ToString())
                _dictReturn.Add("VTN_DBP", _dtIPVitals.Rows(0).Item("VTN_DBP").ToString())
                _dictReturn.Add("VTN_WEIGHT", _dtIPVitals.Rows(0).Item("VTN_WEIGHT").ToString())
                _dictReturn.Add("VTN_HEIGHT", _dtIPVitals.Rows(0).Item("VTN_HEIGHT").ToString())
                _dictReturn.Add("VTN_SPO2", _dtIPVitals.Rows(0).Item("VTN_SPO2").ToString())
                _dictReturn.Add("VTN_PCO2", _dtIPVitals.Rows(0).Item("VTN_PCO2").ToString())
                _dictReturn.Add("VTN_AO2SN", _dtIPVitals.Rows(0).Item("VTN_AO2SN").ToString())
                _dictReturn.Add("VTN_BO2", _dtIPVitals.Rows(0).Item("VTN_BO2").ToString())
                _dictReturn.Add("VTN_CVP", _dtIPVitals.Rows(0).Item("VTN_CVP").ToString())
                _dictReturn.Add("VTN_PH", _dtIPVitals.Rows(0).Item("VTN_PH").ToString())
                _dictReturn.Add("VTN_FHS", _dtIPVitals.Rows(0).Item("VTN_FHS").ToString())
                _dictReturn.Add("VTN_BMI", _dtIPVitals.Rows(0).Item("VTN_BMI").ToString())
                _dictReturn.Add("VTN_HC", _dtIPVitals.Rows(0).Item("VTN_HC").ToString())
                _dictReturn.Add("VTN_APGAR", _dtIPVitals.Rows(0).Item("VTN_APGAR").ToString())
                _dictReturn.Add("VTN_ABDOMGIRTH", _dtIPVitals.Rows(0).Item("VTN_ABDOMGIRTH").ToString())
                _dictReturn.Add("VTC_BOWELWASH", _dtIPVitals.Rows(0).Item("VTC_BOWELWASH").ToString())
                _dictReturn.Add("STATUS", "1")
            End If
            Return _dictReturn
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Errors are logged and a fixed failure text is returned as STATUS, without the
            ' exception message.
            _dictReturn.Add("STATUS", "Failed To Fetch Data !")
            Return _dictReturn
        End Try
    End Function
    ''' <summary>
    ''' Shared web method that builds chart XML for the selected vitals over a date range. It writes
    ''' one category per qualifying entry and one dataset per selected vital. It returns an empty
    ''' string when the range has no rows and Nothing when anything fails, so the client must handle
    ''' both.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Shared Function LoadTPRChart(paramData As Dictionary(Of String, String)) As String
        Dim _IpVitalBll As New Cylaza.Sysatro.CAS.Domain.IPVitalSignsBLL
        Dim _dtIPVitals As New DataTable
        Dim _strVitalsChart As New Text.StringBuilder
        Dim _genFun As New GenFunction
        Try
            If Convert.ToString(System.Web.HttpContext.Current.Session("UserCode")) = "" Then Throw (New Exception("Session has expired"))
            Dim _stTemperature As String = ""
            Dim _stPulse As String = ""
            Dim _stRespiration As String = ""
            Dim _stSBP As String = ""
            Dim _stDBP As String = ""
            Dim _stEtco2 As String = ""
            Dim _stPco2 As String = ""
            Dim _stHco3 As String = ""
            Dim _stCvp As String = ""
            Dim _stPh As String = ""
            Dim _stWeight As String = ""
            Dim _stHeight As String = ""
            Dim _stSaO2 As String = ""
            Dim _stBMI As String = ""
            Dim _stFHS As String = ""
            Dim _stAC As String = ""
            Dim _stHC As String = ""
            Dim _stAbdomGirth As String = ""
            Dim _stBowelWash As String = ""
            Dim IsTemperature As Boolean = False
            Dim IsPulse As Boolean = False
            Dim IsRespiration As Boolean = False
            Dim IsSBP As Boolean = False
            Dim IsDBP As Boolean = False
            Dim IsHeight As Boolean = False
            Dim IsWeight As Boolean = False
            Dim IsEtCo2 As Boolean = False
            Dim IsCvp As Boolean = False
            Dim IsPco2 As Boolean = False
            Dim IsBmi As Boolean = False
            Dim IsSaO2 As Boolean = False
            Dim IsHco3 As Boolean = False
            Dim IsPH As Boolean = False
            Dim IsFHS As Boolean = False
            Dim IsHC As Boolean = False
            Dim IsAC As Boolean = False
            Dim IsAG As Boolean = False
            Dim IsBowelWash As Boolean = False
            Dim _dtFromDate As DateTime
            Dim _dtToDate As DateTime
            ' Both dates must be in dd/MM/yyyy, the format Page_Load writes into the date boxes.
            ' Either one failing to parse stops the method.
            If Not _genFun.ConvertToDate(paramData("_FromDate"), _dtFromDate, "dd/MM/yyyy") OrElse Not _genFun.ConvertToDate(paramData("_ToDate"), _dtToDate, "dd/MM/yyyy") Then
                Throw (New Exception("Date Format is not Valid "))
            End If
            Dim _columnList As String = paramData("_VitalNameColumn").Trim()
            ' The column list is expected to end with one separator, which is removed here. An
            ' empty list makes Remove fail, and the method returns Nothing.
            _columnList = _columnList.Trim.Remove(_columnList.Length - 1)
            ' Rows come for the whole date range. Filtering by the selected vitals happens below
            ' on this local table.
            _dtIPVitals = _IpVitalBll.RetrieveDataForChartViewIP(paramData("_Ipno").Trim(), paramData("_MhCode").Trim(), paramData("_DataFrom").Trim(), _dtFromDate, _dtToDate)

            If _dtIPVitals.Rows.Count > 0 Then
                ' Chart root with fixed styling attributes. It is closed only in the final append,
                ' so a partial chart is never returned.
                _strVitalsChart.Append("<chart palette='2'  hovercapbg='FFCCFF' toolTipBorder='FFFF99' divLineColor='FFFFFF' divLineAlpha='80' bgcolor='FFFFFF' showShadow='2' showValues='1' canvasBgColor='FFFFFF' canvasBorderColor='FFFFFF' canvasBorderThickness='1' canvasBaseColor='FFFFFF' zeroPlaneColor='FFFFFF' canvasBaseAlpha='50' divLineIsDashed='0' divLineDashLen='0' divLineDashGap='0' numberPrefix='' numberSuffix='' chartTopMargin='30' chartBottomMargin='40'  chartLeftMargin='40'  chartRightMargin='40' useRoundEdges='2' legendBorderAlpha='1' >")
                Dim _strCondition As String = ""
                Dim _arrColumnList As String() = _columnList.Trim().Split(",")
                ' For each recognised code, this opens its dataset, adds a non-zero test to the
                ' row filter, and sets the flag that makes the row loop write values for it.
                ' Unrecognised codes are ignored.
                For Each _ColumnName As String In _arrColumnList
                    If _ColumnName = "VTN_TEMPRATURE" Then
                        _stTemperature = "<dataset seriesName='Temperature(℃)' color='66FF33'>"
                        _strCondition = _strCondition + "Temperature<>0 or "
                        IsTemperature = True
                    ElseIf _ColumnName = "VTN_PULSE" Then
                        _stPulse = "<dataset seriesName='Pulse(/min)' color='CC0000'>"
                        _strCondition = _strCondition + "Pulse<>0 or "
                        IsPulse = True
                    ElseIf _ColumnName = "VTN_RESPIRATION" Then
                        _stRespiration = "<dataset seriesName='Respiration(/min)' color='0099FF'>"
                        _strCondition = _strCondition + "Respiration<>0 or "
                        IsRespiration = True
                    ElseIf _ColumnName = "VTN_SBP" Then
                        _stSBP = "<dataset seriesName='SBP (mm Hg)' color='FF33FF'>"
                        _strCondition = _strCondition + "SBP<>0 or "
                        IsSBP = True
                    ElseIf _ColumnName = "VTN_DBP" Then
                        _stDBP = "<dataset seriesName='DBP (mm Hg)' color='CC9900'>"
                        _strCondition = _strCondition + "DBP<>0 or "
                        IsDBP = True
                    ElseIf _ColumnName = "VTN_WEIGHT" Then
                        _stWeight = "<dataset seriesName='Weight (kg)' color='999999'>"
                        _strCondition = _strCondition + "WEIGHT<>0 or "
                        IsWeight = True
                    ElseIf _ColumnName = "VTN_HEIGHT" Then
                        _stHeight = "<dataset seriesName='Height (cm)' color='993300'>"
                        _strCondition = _strCondition + "HEIGHT<>0 or "
                        IsHeight = True
                    ElseIf _ColumnName = "VTN_BMI" Then
                        _stBMI = "<dataset seriesName='BMI (kg/m²)' color='003300'>"
                        _strCondition = _strCondition + "BMI<>0 or "
                        IsBmi = True
                    ElseIf _ColumnName = "VTN_SPO2" Then
                        _stSaO2 = "<dataset seriesName='SpO₂(%)' color='FFCC66'>"
                        _strCondition = _strCondition + "SPO2<>0 or "
                        IsSaO2 = True
                    ElseIf _ColumnName = "VTN_AO2SN" Then
                        _stEtco2 = "<dataset seriesName='ETCO₂(%)' color='0033FF'>"
                        _strCondition = _strCondition + "ETCO2<>0 or "
                        IsEtCo2 = True
                    ElseIf _ColumnName = "VTN_PCO2" Then
                        _stPco2 = "<dataset seriesName='PCO₂(%)' color='00FFFF'>"
                        _strCondition = _strCondition + "PCO2<>0 or "
                        IsPco2 = True
                    ElseIf _ColumnName = "VTN_BO2" Then
                        _stHco3 = "<dataset seriesName='HCO₃(%)' color='FF33CC'>"
                        _strCondition = _strCondition + "HCO3<>0 or "
                        IsHco3 = True
                    ElseIf _ColumnName = "VTN_CVP" Then
                        _stCvp = "<dataset seriesName='CVP (mm/H₂O)' color='8A2BE2'>"
                        _strCondition = _strCondition + "CVP<>0 or "
                        IsCvp = True
                    ElseIf _ColumnName = "VTN_PH" Then
                        _stPh = "<dataset seriesName='pH' color='#b7b707'>"
                        _strCondition = _strCondition + "PH<>0 or "
                        IsPH = True
                    ElseIf _ColumnName = "VTN_FHS" Then
                        _stFHS = "<dataset seriesName='FHS (bpm)' color='#f903f9'>"
                        _strCondition = _strCondition + "FHS<>0 or "
                        IsFHS = True
                    ElseIf _ColumnName = "VTN_HC" Then
                        _stHC = "<dataset seriesName='H C (cm)' color='#828181'>"
                        _strCondition = _strCondition + "HC<>0 or "
                        IsHC = True
                    ElseIf _ColumnName = "VTN_APGAR" Then
                        _stAC = "<dataset seriesName='A C' color='#03fb03'>"
                        _strCondition = _strCondition + "Apgar_Score<>0 or "
                        IsAC = True
                    ElseIf _ColumnName = "VTN_ABDOMGIRTH" Then
                        _stAbdomGirth = "<dataset seriesName='A G (cm)' color='#b9880e'>"
                        _strCondition = _strCondition + "AbdomGirth<>0 or "
                        IsAG = True
                    ElseIf _ColumnName = "VTC_BOWELWASH" Then
                        _stBowelWash = "<dataset seriesName='Bowel Washing' color='#820202'>"
                        ' Bowel washing is compared with the text 'N', not 0, so any value other
                        ' than "N" makes the row qualify.
                        _strCondition = _strCondition + "BowelWash<>'N' or "
                        IsBowelWash = True
                    End If
                Next
                ' Removes the final "or " from the filter. "Pulse<>0 or SBP<>0 or " becomes
                ' "Pulse<>0 or SBP<>0 ". When no code was recognised, the filter stays empty and
                ' Select returns every row.
                If _strCondition.Length > 0 Then
                    _strCondition = _strCondition.Substring(0, _strCondition.Length - 3)
                End If
                _strVitalsChart.Append("<categories>")
                Dim rowList() As DataRow
                ' Keeps the rows where at least one selected vital has a value, oldest first, so
                ' the chart's categories run left to right in time order.
                rowList = _dtIPVitals.Select(_strCondition, "VTD_DATE ASC")
                Dim _row As DataRow
                For Each _row In rowList
                    ' Each kept row adds one category labelled with its full timestamp, and one
                    ' set to every active dataset. This keeps every series aligned with the
                    ' categories.
                    _strVitalsChart.Append("<category Label='" & _genFun.GetDateString(_row.Item("VTD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "'/>")
                    If (IsTemperature) Then
                        ' Values that are not above zero are written as empty sets, so a row
                        ' recorded for other vitals leaves a gap in this series instead of
                        ' plotting 0.
                        _stTemperature = _stTemperature & "<set value='" & IIf(_row.Item("TEMPERATURE") > 0, _row.Item("TEMPERATURE"), "") & "' /> "
                    End If

                    If (IsPulse) Then
                        _stPulse = _stPulse & "<set value='" & IIf(_row.Item("PULSE") > 0, _row.Item("PULSE"), "") & "' /> "
                    End If

                    If (IsRespiration) Then
                        _stRespiration = _stRespiration & "<set value='" & IIf(_row.Item("RESPIRATION") > 0, _row.Item("RESPIRATION"), "") & "' /> "
                    End If


                    If (IsSBP) Then
                        _stSBP = _stSBP & "<set value='" & IIf(_row.Item("SBP") > 0, _row.Item("SBP"), "") & "' /> "
                    End If

                    If (IsDBP) Then
                        _stDBP = _stDBP & "<set value='" & IIf(_row.Item("DBP") > 0, _row.Item("DBP"), "") & "' /> "
                    End If

                    If (IsWeight) Then
                        _stWeight = _stWeight & "<set value='" & IIf(_row.Item("Weight") > 0, _row.Item("Weight"), "") & "' /> "
                    End If

                    If (IsHeight) Then
                        _stHeight = _stHeight & "<set value='" & IIf(_row.Item("Height") > 0, _row.Item("Height"), "") & "' /> "
                    End If

                    If (IsBmi) Then
                        _stBMI = _stBMI & "<set value='" & IIf(_row.Item("BMI") > 0, _row.Item("BMI"), "") & "' /> "
                    End If

                    If (IsSaO2) Then
                        _stSaO2 = _stSaO2 & "<set value='" & IIf(_row.Item("SPO2") > 0, _row.Item("SPO2"), "") & "' /> "
                    End If

                    If (IsEtCo2) Then
                        _stEtco2 = _stEtco2 & "<set value='" & IIf(_row.Item("ETCO2") > 0, _row.Item("ETCO2"), "") & "' /> "
                    End If

                    If (IsPco2) Then
                        _stPco2 = _stPco2 & "<set value='" & IIf(_row.Item("PCO2") > 0, _row.Item("PCO2"), "") & "' /> "
                    End If

                    If (IsHco3) Then
                        _stHco3 = _stHco3 & "<set value='" & IIf(_row.Item("HCO3") > 0, _row.Item("HCO3"), "") & "' /> "
                    End If

                    If (IsCvp) Then
                        _stCvp = _stCvp & "<set value='" & IIf(_row.Item("CVP") > 0, _row.Item("CVP"), "") & "' /> "
                    End If

                    If (IsPH) Then
                        _stPh = _stPh & "<set value='" & IIf(_row.Item("PH") > 0, _row.Item("PH"), "") & "' /> "
                    End If

                    If (IsFHS) Then
                        _stFHS = _stFHS & "<set value='" & IIf(_row.Item("FHS") > 0, _row.Item("FHS"), "") & "' /> "
                    End If

                    If (IsHC) Then
                        _stHC = _stHC & "<set value='" & IIf(_row.Item("HC") > 0, _row.Item("HC"), "") & "' /> "
                    End If

                    If (IsAC) Then
                        _stAC = _stAC & "<set value='" & IIf(_row.Item("Apgar_Score") > 0, _row.Item("Apgar_Score"), "") & "' /> "
                    End If

                    If (IsAG) Then
                        _stAbdomGirth = _stAbdomGirth & "<set value='" & IIf(_row.Item("AbdomGirth") > 0, _row.Item("AbdomGirth"), "") & "' /> "
                    End If

                    If (IsBowelWash) Then
                        ' Bowel washing values other than "N" are written as stored. "N" is
                        ' written as an empty value.
                        _stBowelWash = _stBowelWash & "<set value='" & IIf(_row.Item("BowelWash") <> "N", _row.Item("BowelWash"), "") & "' /> "
                    End If

                Next
                _strVitalsChart.Append("</categories>")
                ' Each active dataset is closed after the loop. Inactive ones remain empty strings
                ' and add nothing to the output.
                If (IsTemperature) Then
                    _stTemperature = _stTemperature & "</dataset>"
                End If

                If (IsPulse) Then
                    _stPulse = _stPulse & "</dataset>"
                End If

                If (IsRespiration) Then
                    _stRespiration = _stRespiration & "</dataset>"
                End If

                If (IsSBP) Then
                    _stSBP = _stSBP & "</dataset>"
                End If

                If (IsDBP) Then
                    _stDBP = _stDBP & "</dataset>"
                End If

                If (IsWeight) Then
                    _stWeight = _stWeight & "</dataset>"
                End If

                If (IsHeight) Then
                    _stHeight = _stHeight & "</dataset>"
                End If

                If (IsBmi) Then
                    _stBMI = _stBMI & "</dataset>"
                End If

                If (IsSaO2) Then
                    _stSaO2 = _stSaO2 & "</dataset>"
                End If

                If (IsEtCo2) Then
                    _stEtco2 = _stEtco2 & "</dataset>"
                End If

                If (IsPco2) Then
                    _stPco2 = _stPco2 & "</dataset>"
                End If

                If (IsHco3) Then
                    _stHco3 = _stHco3 & "</dataset>"
                End If

                If (IsCvp) Then
                    _stCvp = _stCvp & "</dataset>"
                End If
                If (IsPH) Then
                    _stPh = _stPh & "</dataset>"
                End If

                If (IsFHS) Then
                    _stFHS = _stFHS & "</dataset>"
                End If

                If (IsHC) Then
                    _stHC = _stHC & "</dataset>"
                End If

                If (IsAC) Then
                    _stAC = _stAC & "</dataset>"
                End If

                If (IsAG) Then
                    _stAbdomGirth = _stAbdomGirth & "</dataset>"
                End If

                If (IsBowelWash) Then
                    _stBowelWash = _stBowelWash & "</dataset>"
                End If

                ' Datasets are appended in this fixed order, whatever order the caller listed the
                ' codes in.
                _strVitalsChart.Append(_stTemperature & _stPulse & _stRespiration & _stSBP & _stDBP & _stWeight & _stHeight & _stBMI & _stSaO2 & _stEtco2 & _stPco2 & _stHco3 & _stCvp & _stPh & _stFHS & _stHC & _stAC & _stAbdomGirth & _stBowelWash & "</chart>")

            End If

            ' When the date range returned no rows, nothing was appended and the result is an
            ' empty string.
            Return _strVitalsChart.ToString()

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Returns Nothing after logging, for a bad date, an empty column list, an expired
            ' session or a data error.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Colours a reading cell red when its value is outside the patient's panic range for that
    ''' vital. It checks slots 1 to 5 of each data item, using the item's hidden column code and
    ''' value fields. Header, footer and separator items are skipped.
    ''' </summary>
    Protected Sub rptVitals_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles rptVitals.ItemDataBound
        Dim _dtPatVitals As DataTable


        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            ' The range row is fetched again for every data item, so a grid of N vitals makes N
            ' range lookups.
            _dtPatVitals = _vitalBLL.GetVitalsRange(Request.Item("IpNo"), "", "", "", "IP")
            Dim _strMinColor As String = ""
            Dim _strMaxColor As String = ""
            Dim _strDBPMinColor As String = ""
            Dim _strDBPMaxColor As String = ""
            ' With no range row, no highlighting is applied. Vitals with no panic columns here,
            ' such as BMI or bowel washing, keep empty limits and are never coloured.
            If (_dtPatVitals.Rows.Count > 0) Then
                ' The item's hidden column code selects which panic columns to read. Null limits
                ' leave the limit text empty, which Val reads as 0 and which turns checking off
                ' below.
                If CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_TEMPRATURE" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("TEMP_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("TEMP_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("TEMP_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("TEMP_PANIC_MAX"))
                    End If

                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_PULSE" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("PULSE_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("PULSE_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("PULSE_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("PULSE_PANIC_MAX"))
                    End If


                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_RESPIRATION" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("RESP_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("RESP_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("RESP_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("RESP_PANIC_MAX"))
                    End If

                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SBP" Or CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_DBP" Then
                    ' The blood pressure row reads both pairs: systolic limits into the first pair
                    ' and diastolic limits into the separate DBP pair.
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("SBP_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("SBP_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("SBP_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("SBP_PANIC_MAX"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("DBP_PANIC_MIN")) = False) Then
                        _strDBPMinColor = (_dtPatVitals.Rows(0).Item("DBP_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("DBP_PANIC_MAX")) = False) Then
                        _strDBPMaxColor = (_dtPatVitals.Rows(0).Item("DBP_PANIC_MAX"))
                    End If

                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_WEIGHT" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("WEIGHT_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("WEIGHT_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("WEIGHT_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("WEIGHT_PANIC_MAX"))
                    End If


                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_HEIGHT" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("HEIGHT_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("HEIGHT_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("HEIGHT_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("HEIGHT_PANIC_MAX"))
                    End If


                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SPO2" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("SPO2_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("SPO2_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("SPO2_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("SPO2_PANIC_MAX"))
                    End If

                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_HC" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("HEADC_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("HEADC_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("HEADC_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("HEADC_PANIC_MAX"))
                    End If

                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_APGAR" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("VNN_APGAR_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("VNN_APGAR_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("VNN_APGAR_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("VNN_APGAR_PANIC_MAX"))
                    End If

                ElseIf CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_ABDOMGIRTH" Then
                    If (IsDBNull(_dtPatVitals.Rows(0).Item("VNN_ABDOMGIRTH_PANIC_MIN")) = False) Then
                        _strMinColor = (_dtPatVitals.Rows(0).Item("VNN_ABDOMGIRTH_PANIC_MIN"))
                    End If

                    If (IsDBNull(_dtPatVitals.Rows(0).Item("VNN_ABDOMGIRTH_PANIC_MAX")) = False) Then
                        _strMaxColor = (_dtPatVitals.Rows(0).Item("VNN_ABDOMGIRTH_PANIC_MAX"))
                    End If

                End If

                ' For blood pressure, a slot is checked when its systolic value and both systolic
                ' limits are positive, or when its diastolic value and both diastolic limits are
                ' positive. The cell turns red if either checked part is out of range. For
                ' example, with limits 90–180 systolic and 50–110 diastolic, the reading 120/40 is
                ' red because of the diastolic value.
                If (CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SBP" Or CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_DBP") Then
                    Dim _valPanic1 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                        _valPanic1 = 1
                    Else
                        _valPanic1 = 0
                    End If
                    Dim _valDBPPanic1 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnDBPValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnDBPValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strDBPMinColor) > 0) AndAlso (Val(_strDBPMaxColor) > 0) Then
                        _valDBPPanic1 = 1
                    Else
                        _valDBPPanic1 = 0
                    End If
                    If (_valPanic1 = 1 Or _valDBPPanic1 = 1) Then
                        If (_valPanic1 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor)))) Or (_valDBPPanic1 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnDBPValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strDBPMinColor)) Or (Val(CType(e.Item.FindControl("hdnDBPValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strDBPMaxColor)))) Then
                            CType(e.Item.FindControl("tdValue1"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                        End If
                    End If
                Else
                    ' Other vitals are checked only when the value and both limits are above zero.
                    ' For example, with pulse limits 40–140, a value of 150 turns tdValue1 red,
                    ' while 0 or a blank value is not checked.
                    If IsDBNull(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                        If ((Val(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue1"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor))) Then
                            CType(e.Item.FindControl("tdValue1"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                        End If
                    End If
                End If

                ' Slots 2 to 5 repeat the slot 1 rules on their own hidden values and cells. An
                ' empty slot has a blank value, Val reads it as 0, and it is never coloured.
                If (CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SBP") Or CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_DBP" Then
                    Dim _valPanic2 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                        _valPanic2 = 1
                    Else
                        _valPanic2 = 0
                    End If
                    Dim _valDBPPanic2 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnDBPValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnDBPValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strDBPMinColor) > 0) AndAlso (Val(_strDBPMaxColor) > 0) Then
                        _valDBPPanic2 = 1
                    Else
                        _valDBPPanic2 = 0
                    End If
                    If (_valPanic2 = 1 Or _valDBPPanic2 = 1) Then
                        If (_valPanic2 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor)))) Or (_valDBPPanic2 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnDBPValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strDBPMinColor)) Or (Val(CType(e.Item.FindControl("hdnDBPValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strDBPMaxColor)))) Then
                            CType(e.Item.FindControl("tdValue2"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                        End If
                    End If
                ElseIf IsDBNull(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                    ' The single-value check for slot 2 uses the same limits as slot 1, because a
                    ' vital has one panic range for all of its readings.
                    If ((Val(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue2"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor))) Then
                        CType(e.Item.FindControl("tdValue2"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                    End If
                End If


                If (CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SBP") Or CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_DBP" Then
                    Dim _valPanic3 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                        _valPanic3 = 1
                    Else
                        _valPanic3 = 0
                    End If
                    Dim _valDBPPanic3 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnDBPValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnDBPValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strDBPMinColor) > 0) AndAlso (Val(_strDBPMaxColor) > 0) Then
                        _valDBPPanic3 = 1
                    Else
                        _valDBPPanic3 = 0
                    End If
                    If (_valPanic3 = 1 Or _valDBPPanic3 = 1) Then
                        If (_valPanic3 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor)))) Or (_valDBPPanic3 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnDBPValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strDBPMinColor)) Or (Val(CType(e.Item.FindControl("hdnDBPValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strDBPMaxColor)))) Then
                            CType(e.Item.FindControl("tdValue3"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                        End If
                    End If
                ElseIf IsDBNull(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                    If ((Val(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue3"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor))) Then
                        CType(e.Item.FindControl("tdValue3"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                    End If
                End If


                If (CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SBP") Or CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_DBP" Then
                    Dim _valPanic4 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                        _valPanic4 = 1
                    Else
                        _valPanic4 = 0
                    End If

                    Dim _valDBPPanic4 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnDBPValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnDBPValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strDBPMinColor) > 0) AndAlso (Val(_strDBPMaxColor) > 0) Then
                        _valDBPPanic4 = 1
                    Else
                        _valDBPPanic4 = 0
                    End If
                    If (_valPanic4 = 1 Or _valDBPPanic4 = 1) Then
                        If (_valPanic4 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor)))) Or (_valDBPPanic4 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnDBPValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strDBPMinColor)) Or (Val(CType(e.Item.FindControl("hdnDBPValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strDBPMaxColor)))) Then
                            CType(e.Item.FindControl("tdValue4"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                        End If
                    End If
                ElseIf IsDBNull(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                    If ((Val(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue4"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor))) Then
                        CType(e.Item.FindControl("tdValue4"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                    End If
                End If

                If (CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_SBP") Or CType(e.Item.FindControl("hidColumnName"), System.Web.UI.HtmlControls.HtmlInputHidden).Value = "VTN_DBP" Then
                    Dim _valPanic5 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                        _valPanic5 = 1
                    Else
                        _valPanic5 = 0
                    End If
                    Dim _valDBPPanic5 As Integer
                    If IsDBNull(CType(e.Item.FindControl("hdnDBPValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnDBPValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strDBPMinColor) > 0) AndAlso (Val(_strDBPMaxColor) > 0) Then
                        _valDBPPanic5 = 1
                    Else
                        _valDBPPanic5 = 0
                    End If
                    If (_valPanic5 = 1 Or _valDBPPanic5 = 1) Then
                        If (_valPanic5 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor)))) Or (_valDBPPanic5 = 1 AndAlso ((Val(CType(e.Item.FindControl("hdnDBPValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strDBPMinColor)) Or (Val(CType(e.Item.FindControl("hdnDBPValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strDBPMaxColor)))) Then
                            CType(e.Item.FindControl("tdValue5"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                        End If
                    End If

                ElseIf IsDBNull(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) = False AndAlso (Val(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > 0) AndAlso (Val(_strMinColor) > 0) AndAlso (Val(_strMaxColor) > 0) Then
                    If ((Val(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) < Val(_strMinColor)) Or (Val(CType(e.Item.FindControl("hdnValue5"), System.Web.UI.HtmlControls.HtmlInputHidden).Value) > Val(_strMaxColor))) Then
                        CType(e.Item.FindControl("tdValue5"), System.Web.UI.HtmlControls.HtmlTableCell).Style.Add("color", "red")
                    End If
                End If

            End If

        End If


    End Sub
End Class
