Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Holds no values; GetDoctorSettings returns a fresh, empty instance.
    ''' </summary>
    Public Class DoctorSettingsDto
    End Class
End Namespace
