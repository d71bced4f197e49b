Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain
    Public Class SettingsBLL

        ''' <summary>
        ''' Only the first HOSPITAL_SETTINGS row is read. With no rows, the settings come back with
        ''' the unit still Nothing.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim _dto As New HospitalSettingsDto
            Dim _dt As DataTable = DataAccess.GetDataTable("SELECT HSC_TEMPUNIT FROM HOSPITAL_SETTINGS LIMIT 1")
            If _dt.Rows.Count > 0 Then
                _dto.DefaultUnitOfTemp = _dt.Rows(0).Item("HSC_TEMPUNIT").ToString()
            End If
            Return _dto
        End Function

        ''' <summary>
        ''' Ignores _doCode and reads nothing from the database, returning empty settings.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal _doCode As String) As DoctorSettingsDto
            Return New DoctorSettingsDto
        End Function

    End Class
End Namespace
