Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Hospital name, address and temperature unit, as GetHospitalSettings reads them.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property HospitalName As String
        Public Property HospitalAddress As String
        Public Property DefaultUnitOfTemp As String
    End Class
End Namespace
