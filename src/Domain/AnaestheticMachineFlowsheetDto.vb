Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' One machine reading, carrying only its Id and formatted read time.
    ''' </summary>
    Public Class AnaestheticMachineFlowsheetDto
        Public Property Id As Integer
        Public Property VitalsReadDate As String
    End Class
End Namespace
