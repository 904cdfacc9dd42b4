Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' One anaesthesia record of a registration, as GetAnaesthesiaRecords fills it.
    ''' </summary>
    Public Class AnaesthesiaRecordDto
        Public Property Id As Integer
        Public Property RegistrationId As Integer
        Public Property OpNurseAssessment As OpNurseAssessmentDto
    End Class
End Namespace
