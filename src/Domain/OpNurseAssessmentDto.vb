Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Encounter, operation number and shift, nested in each anaesthesia record.
    ''' </summary>
    Public Class OpNurseAssessmentDto
        Public Property EncounterId As Integer
        Public Property OpNo As String
        Public Property Shift As String
    End Class
End Namespace
