Namespace Cylaza.Sysatro.CAS.Core
    Public Class HospitalSettingsDto
        ''' <summary>
        ''' Filled from HSC_TEMPUNIT of the first HOSPITAL_SETTINGS row; stays Nothing when that
        ''' table is empty.
        ''' </summary>
        Public Property DefaultUnitOfTemp As String
    End Class
End Namespace
