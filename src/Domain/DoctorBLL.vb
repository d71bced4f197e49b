Namespace Cylaza.Sysatro.CAS.Domain
    Public Class DoctorBLL

        ''' <summary>
        ''' Gives the first matching row's DOC_DEPARTMENT as text, or "" when no doctor has the
        ''' code; _flag plays no part.
        ''' </summary>
        Public Function GetDoctorDepartment(ByVal _doCode As String, ByVal _flag As Boolean) As String
            Dim _dt As DataTable = DataAccess.GetDataTable("SELECT DOC_DEPARTMENT FROM DOCTOR WHERE DOC_CODE = @p0", _doCode)
            If _dt.Rows.Count > 0 Then
                Return _dt.Rows(0).Item("DOC_DEPARTMENT").ToString()
            End If
            Return ""
        End Function

    End Class
End Namespace
