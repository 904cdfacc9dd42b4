Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' A ward registration with the patient's and doctor's names joined in; RegDate is DD/MM/YYYY
    ''' text produced by the query.
    ''' </summary>
    Public Class WardRegistrationDto
        Public Property Id As Integer
        Public Property IpNo As String
        Public Property PT_NO As String
        Public Property PatientName As String
        Public Property Ward As String
        Public Property Bed As String
        Public Property DoctorName As String
        Public Property RegDate As String
    End Class
End Namespace
