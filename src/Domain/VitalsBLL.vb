Namespace Cylaza.Sysatro.CAS.Domain
    Public Class VitalsBLL

        ''' <summary>
        ''' Gives the department's mapped vital types sorted by DVN_ORDER; neither flag affects the
        ''' query.
        ''' </summary>
        Public Function GetDeptVitalsMappingData(ByVal _department As String, ByVal _flag1 As Boolean, ByVal _flag2 As Boolean) As DataTable
            Return DataAccess.GetDataTable("SELECT DVC_TYPE FROM DEPT_VITALS_MAPPING WHERE DVC_DEPARTMENT = @p0 ORDER BY DVN_ORDER", _department)
        End Function

        ' The range row of the age band that the patient's age falls in.
        Public Function GetVitalsRange(ByVal _ipNo As String, ByVal _str1 As String, ByVal _str2 As String, ByVal _str3 As String, ByVal _type As String) As DataTable
            ' BETWEEN includes both AGE_FROM and AGE_TO. Only _ipNo is used. Overlapping bands
            ' give several rows, and an age outside every band gives none.
            Return DataAccess.GetDataTable("SELECT R.* FROM VITALS_RANGE R INNER JOIN IP_ADMISSION A ON A.IPN_AGEYEARS BETWEEN R.AGE_FROM AND R.AGE_TO WHERE A.IPNO = @p0", _ipNo)
        End Function

    End Class
End Namespace
