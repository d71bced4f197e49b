Namespace Cylaza.Sysatro.CAS.Core
    Public Class VitalsDto
        Public Property VitalDate As Date
        ''' <summary>
        ''' When this is 1, VitalDate becomes the saved date. Any other value stamps the current
        ''' time instead.
        ''' </summary>
        Public Property haveDate As Integer
        ''' <summary>
        ''' Saved to VTN_TEMPRATURE. Like every numeric reading here, a 0 is stored as empty unless
        ''' its column is named in sZeroValue.
        ''' </summary>
        Public Property Temperatue As Double
        Public Property Pulse As Double
        Public Property Respiration As Double
        Public Property SBP As Double
        Public Property DBP As Double
        Public Property SPO2 As Double
        Public Property Weight As Double
        Public Property Height As Double
        Public Property BMI As Double
        ''' <summary>
        ''' Saved to VTN_AO2SN.
        ''' </summary>
        Public Property ETCO2 As Double
        Public Property PCO2 As Double
        ''' <summary>
        ''' Saved to VTN_BO2.
        ''' </summary>
        Public Property HCO3 As Double
        Public Property CVP As Double
        Public Property pH As Double
        Public Property FHS As Double
        Public Property HeadCircumference As Double
        Public Property ApgarScore As Double
        Public Property AbdominalGirth As Double
        ''' <summary>
        ''' A blank or Nothing value is stored as null.
        ''' </summary>
        Public Property BowelWash As String
        Public Property DataFrom As String
        Public Property IpNo As String
        Public Property DoCode As String
        Public Property UserCode As String
        Public Property MultiHospitalCode As String
        ''' <summary>
        ''' Comma-separated column names, such as "VTN_SPO2", of readings typed as 0.
        ''' </summary>
        Public Property sZeroValue As String
    End Class
End Namespace
