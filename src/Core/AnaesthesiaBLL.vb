Namespace Cylaza.Mediware.CAS.Core
    ' What the anaesthesia scripts look up: the in-patient's ward registration, its anaesthesia records and the
    ' anaesthetic machine readings of one encounter.
    Public Class AnaesthesiaBLL
        ' Nothing for an unknown IpNo.
        Public Function GetWardRegistration(ByVal strIpNo As String) As Domain.WardRegistrationDto
            ' The LEFT JOINs keep the registration row even when its patient or doctor row is
            ' missing; those name columns then come back as DBNull, which ToString turns into an
            ' empty string. RegDate is formatted by PostgreSQL into DD/MM/YYYY text, so the DTO
            ' carries a string rather than a date.
            Dim dt As DataTable = GetDataTable("SELECT r.Id, r.IpNo, r.PT_NO, p.PTC_PTNAME, r.Ward, r.Bed, d.DocName, to_char(r.RegDate, 'DD/MM/YYYY') AS RegDate" &
                                               " FROM WardRegistrations r LEFT JOIN Patients p ON p.PT_NO = r.PT_NO LEFT JOIN Doctors d ON d.DoCode = r.DoCode" &
                                               " WHERE r.IpNo = @IpNo", New Dictionary(Of String, Object) From {{"IpNo", strIpNo}})
            If dt.Rows.Count = 0 Then Return Nothing
            ' Only the first row is read, and the query has no ORDER BY, so if several
            ' registrations shared one IpNo the database decides which one is returned.
            Dim dRow As DataRow = dt.Rows(0)
            ' Id is converted implicitly from the column's Object value to Integer, while every
            ' text column goes through ToString so that NULLs become empty strings.
            Return New Domain.WardRegistrationDto With {.Id = dRow("Id"), .IpNo = dRow("IpNo").ToString(), .PT_NO = dRow("PT_NO").ToString(),
                                                        .PatientName = dRow("PTC_PTNAME").ToString(), .Ward = dRow("Ward").ToString(), .Bed = dRow("Bed").ToString(),
                                                        .DoctorName = dRow("DocName").ToString(), .RegDate = dRow("RegDate").ToString()}
        End Function

        ' The newest first.
        Public Function GetAnaesthesiaRecords(ByVal strIpNo As String) As List(Of Domain.AnaesthesiaRecordDto)
            Dim lstRecords As New List(Of Domain.AnaesthesiaRecordDto)
            ' The join matches on the registration's IpNo, so records of every registration with
            ' that IpNo are listed; ordering by Id descending puts the largest Id first.
            For Each dRow As DataRow In GetDataTable("SELECT a.Id, a.RegistrationId, a.EncounterId, a.OpNo, a.Shift FROM AnaesthesiaRecords a" &
                                                     " JOIN WardRegistrations r ON r.Id = a.RegistrationId WHERE r.IpNo = @IpNo ORDER BY a.Id DESC",
                                                     New Dictionary(Of String, Object) From {{"IpNo", strIpNo}}).Rows
                ' EncounterId, OpNo and Shift are nested in an OpNurseAssessmentDto, so each
                ' record's JSON carries them as a sub-object. RegistrationId together with that
                ' EncounterId is the pair GetAnaestheticMachineFlowsheet takes.
                lstRecords.Add(New Domain.AnaesthesiaRecordDto With {.Id = dRow("Id"), .RegistrationId = dRow("RegistrationId"),
                    .OpNurseAssessment = New Domain.OpNurseAssessmentDto With {.EncounterId = dRow("EncounterId"), .OpNo = dRow("OpNo").ToString(), .Shift = dRow("Shift").ToString()}})
            Next
            ' An IpNo with no anaesthesia record gives an empty list, not Nothing.
            Return lstRecords
        End Function

        ' Oldest first.
        Public Function GetAnaestheticMachineFlowsheet(ByVal intRegistrationId As Integer, ByVal intEncounterId As Integer) As List(Of Domain.AnaestheticMachineFlowsheetDto)
            Dim lstReadings As New List(Of Domain.AnaestheticMachineFlowsheetDto)
            ' Readings reach the registration only through IpNo: the join keeps readings whose
            ' IpNo is that of registration RegId, and EncounterId narrows them to one encounter.
            ' For example, registration 12 with IpNo T1 and EncId 7 returns only T1's readings
            ' stored under encounter 7. The time is 12-hour with AM/PM.
            For Each dRow As DataRow In GetDataTable("SELECT v.Id, to_char(v.VitalsReadDate, 'DD/MM/YYYY HH12:MI:SS AM') AS ReadDate FROM AnaesMachineVitalSigns v" &
                                                     " JOIN WardRegistrations r ON r.IpNo = v.IpNo WHERE r.Id = @RegId AND v.EncounterId = @EncId ORDER BY v.VitalsReadDate",
                                                     New Dictionary(Of String, Object) From {{"RegId", intRegistrationId}, {"EncId", intEncounterId}}).Rows
                ' Only the Id and the formatted read time are carried; the vital values themselves
                ' are not part of this list.
                lstReadings.Add(New Domain.AnaestheticMachineFlowsheetDto With {.Id = dRow("Id"), .VitalsReadDate = dRow("ReadDate").ToString()})
            Next
            Return lstReadings
        End Function
    End Class
End Namespace
