Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Every method builds its SQL from VitalColumns, so that array's order decides parameter
    ''' positions and the order of chart columns.
    ''' </summary>
    Public Class IPVitalSignsBLL

        ' The vital columns of IP_VITALS, and the names that the chart data gives them, in the same order.
        Private Shared ReadOnly VitalColumns As String() = {"VTN_TEMPRATURE", "VTN_PULSE", "VTN_RESPIRATION", "VTN_SBP", "VTN_DBP", "VTN_WEIGHT", "VTN_HEIGHT", "VTN_BMI", "VTN_SPO2", "VTN_AO2SN", "VTN_PCO2", "VTN_BO2", "VTN_CVP", "VTN_PH", "VTN_FHS", "VTN_HC", "VTN_APGAR", "VTN_ABDOMGIRTH", "VTC_BOWELWASH"}
        ''' <summary>
        ''' Pairs with VitalColumns by index; ETCO2 and HCO3 are the chart names for VTN_AO2SN and
        ''' VTN_BO2.
        ''' </summary>
        Private Shared ReadOnly ChartNames As String() = {"TEMPERATURE", "PULSE", "RESPIRATION", "SBP", "DBP", "WEIGHT", "HEIGHT", "BMI", "SPO2", "ETCO2", "PCO2", "HCO3", "CVP", "PH", "FHS", "HC", "Apgar_Score", "AbdomGirth", "BowelWash"}

        ' For each column of the list, the patient's latest n readings of it that were entered from _dataFrom.
        Public Function RetrieveTopNRowsOfNSVitals(ByVal _ipNo As String, ByVal _columnList As String, ByVal _topN As Integer, ByVal _dataFrom As String) As DataTable
            Dim _sql As New Text.StringBuilder
            For Each _column As String In _columnList.Split(","c)
                ' Names that are not in VitalColumns, including the empty entry left by a trailing
                ' comma, are skipped, so only listed column names reach the SQL text.
                If Array.IndexOf(VitalColumns, _column) < 0 Then
                    Continue For
                End If
                ' Each column becomes its own sub-select, joined with UNION ALL into one long
                ' table of VITALNAME/VITALVALUE rows.
                If _sql.Length > 0 Then
                    _sql.Append(" UNION ALL ")
                End If
                ' Wrapping the inner select makes its ORDER BY and LIMIT apply per column, not to
                ' the whole union. The TEXT cast lets numbers and the bowel-wash letter share
                ' VITALVALUE. The LEFT JOIN keeps readings with no matching user, leaving USC_NAME
                ' null.
                _sql.Append("SELECT * FROM (SELECT '" & _column & "' AS VITALNAME, CAST(V." & _column & " AS TEXT) AS VITALVALUE, V.VTD_DATE, V.VT_SLNO, U.USC_NAME FROM IP_VITALS V LEFT JOIN USERS U ON U.USC_CODE = V.USC_CODE")
                ' Null readings are left out, so a set without this vital takes none of its n
                ' places. Equal dates are ordered by the higher VT_SLNO first. Example: with 11
                ' pulse readings and _topN 5, the five newest come back.
                _sql.Append(" WHERE V.IPNO = @p0 AND V.VTC_DATAFROM = @p1 AND V." & _column & " IS NOT NULL ORDER BY V.VTD_DATE DESC, V.VT_SLNO DESC LIMIT @p2)")
            Next
            ' Every sub-select reuses the same three values.
            Return DataAccess.GetDataTable(_sql.ToString(), _ipNo, _dataFrom, _topN)
        End Function

        ' Inserts a reading set (_slno blank) or updates reading set _slno of the patient. A reading of 0 is
        ' stored empty unless its column is in sZeroValue, the list of boxes where a 0 was typed.
        Public Function SaveNSVitalSigns(ByVal _dto As VitalsDto, ByVal _slno As String, ByVal _vitalFrom As String) As Boolean
            ' These 18 values follow the first 18 entries of VitalColumns, so index _i pairs a
            ' value with its column name; VTC_BOWELWASH, the 19th, is text and is added after the
            ' loop.
            Dim _values As Double() = {_dto.Temperatue, _dto.Pulse, _dto.Respiration, _dto.SBP, _dto.DBP, _dto.Weight, _dto.Height, _dto.BMI, _dto.SPO2, _dto.ETCO2, _dto.PCO2, _dto.HCO3, _dto.CVP, _dto.pH, _dto.FHS, _dto.HeadCircumference, _dto.ApgarScore, _dto.AbdominalGirth}
            ' Convert.ToString turns Nothing into "", which splits into one empty entry that
            ' matches no column.
            Dim _zeroList As String() = Convert.ToString(_dto.sZeroValue).Split(","c)
            Dim _params As New List(Of Object)
            For _i As Integer = 0 To _values.Length - 1
                ' A 0 can be a blank box or a typed 0, so it is kept only when its column is in
                ' the list. Example: SPO2 0 with list "VTN_SPO2" stores 0; CVP 0 without it stores
                ' null.
                If _values(_i) = 0 AndAlso Array.IndexOf(_zeroList, VitalColumns(_i)) < 0 Then
                    _params.Add(DBNull.Value)
                Else
                    _params.Add(_values(_i))
                End If
            Next
            _params.Add(If(String.IsNullOrEmpty(_dto.BowelWash), DBNull.Value, CObj(_dto.BowelWash)))
            ' These seven follow the 19 vital values and take @p19 to @p25, so IPNO is @p25.
            _params.AddRange({If(_dto.haveDate = 1, _dto.VitalDate, DateTime.Now), _dto.DataFrom, _vitalFrom, _dto.DoCode, _dto.UserCode, _dto.MultiHospitalCode, _dto.IpNo})

            Dim _columns As New List(Of String)(VitalColumns)
            ' _columns mirrors _params entry for entry, so column _i binds to @p_i.
            _columns.AddRange({"VTD_DATE", "VTC_DATAFROM", "VTC_VITALFROM", "DOC_CODE", "USC_CODE", "MHC_CODE", "IPNO"})
            Dim _sql As String
            If _slno = "" Then
                _sql = "INSERT INTO IP_VITALS (" & String.Join(", ", _columns) & ") VALUES (" & String.Join(", ", _columns.Select(Function(_c, _i) "@p" & _i)) & ")"
            Else
                ' Drops IPNO from the SET list. Its value, still last in _params at @p25, becomes
                ' the WHERE key, and _slno is appended as @p26. A serial number that belongs to
                ' another patient therefore matches no row.
                _columns.RemoveAt(_columns.Count - 1)
                _sql = "UPDATE IP_VITALS SET " & String.Join(", ", _columns.Select(Function(_c, _i) _c & " = @p" & _i)) & " WHERE IPNO = @p" & _columns.Count & " AND VT_SLNO = @p" & (_columns.Count + 1)
                _params.Add(_slno)
            End If
            ' False when no row changed, such as an edit whose serial number and patient do not
            ' match.
            Return DataAccess.ExecuteNonQuery(_sql, _params.ToArray()) > 0
        End Function

        ''' <summary>
        ''' Filters on patient and hospital code as well as the serial, so another patient's serial
        ''' returns an empty table.
        ''' </summary>
        Public Function FetchVitalsAsPerVtSlno(ByVal _slno As String, ByVal _ipNo As String, ByVal _mhCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT * FROM IP_VITALS WHERE VT_SLNO = @p0 AND IPNO = @p1 AND MHC_CODE = @p2", _slno, _ipNo, _mhCode)
        End Function

        ' The patient's reading sets of the days _fromDate to _toDate, 0 (N for bowel wash) where a vital was not taken.
        Public Function RetrieveDataForChartViewIP(ByVal _ipNo As String, ByVal _mhCode As String, ByVal _dataFrom As String, ByVal _fromDate As Date, ByVal _toDate As Date) As DataTable
            Dim _sql As New Text.StringBuilder("SELECT VTD_DATE")
            ' Stops before VTC_BOWELWASH, the last entry, because that column is text and is
            ' selected on its own below.
            For _i As Integer = 0 To VitalColumns.Length - 2
                ' Missing readings become 0 and are cast to REAL so that every chart column is
                ' numeric.
                _sql.Append(", CAST(IFNULL(" & VitalColumns(_i) & ", 0) AS REAL) AS " & ChartNames(_i))
            Next
            _sql.Append(", IFNULL(VTC_BOWELWASH, 'N') AS BowelWash FROM IP_VITALS WHERE IPNO = @p0 AND MHC_CODE = @p1 AND VTC_DATAFROM = @p2 AND VTD_DATE >= @p3 AND VTD_DATE < @p4 ORDER BY VTD_DATE")
            ' Covers whole days: from midnight of _fromDate up to, but not including, the midnight
            ' after _toDate. Example: day 1 to day 3 takes readings until just before day 4
            ' starts.
            Return DataAccess.GetDataTable(_sql.ToString(), _ipNo, _mhCode, _dataFrom, _fromDate.Date, _toDate.Date.AddDays(1))
        End Function

    End Class
End Namespace
