' The web service that the anaesthesia scripts of EMR_Data call, with JSON.
<System.Web.Script.Services.ScriptService()>
Public Class EMR_Data_AnaesthesiaData
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Each web method creates a new AnaesthesiaBLL and hands back its result unchanged.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function GetAnaesWardRegDetails(ByVal IpNo As String) As Cylaza.Mediware.CAS.Domain.WardRegistrationDto
        ' An unknown IpNo gives Nothing, which reaches the script as null.
        Return New Cylaza.Mediware.CAS.Core.AnaesthesiaBLL().GetWardRegistration(IpNo)
    End Function

    <System.Web.Services.WebMethod()>
    Public Function GetAnaesInPatientRecord(ByVal IpNo As String) As List(Of Cylaza.Mediware.CAS.Domain.AnaesthesiaRecordDto)
        ' The list is empty when the in-patient has no anaesthesia record.
        Return New Cylaza.Mediware.CAS.Core.AnaesthesiaBLL().GetAnaesthesiaRecords(IpNo)
    End Function

    <System.Web.Services.WebMethod()>
    Public Function GetIntraoperativeAnaestheticMachineFlowsheetList(ByVal RegId As Integer, ByVal EncId As Integer) As List(Of Cylaza.Mediware.CAS.Domain.AnaestheticMachineFlowsheetDto)
        ' RegId and EncId are a record's RegistrationId and OpNurseAssessment.EncounterId from
        ' GetAnaesInPatientRecord.
        Return New Cylaza.Mediware.CAS.Core.AnaesthesiaBLL().GetAnaestheticMachineFlowsheet(RegId, EncId)
    End Function
End Class
