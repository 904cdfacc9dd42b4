Namespace Cylaza.Mediware.CAS.Core
    Public Class IPVitalSignsBLL
        ' The in-patient's anaesthetic machine readings between the dates (a date that is Nothing is not applied), oldest first;
        ' realTime gives the newest reading alone.
        Public Function GetVitalSignsAnaestheticMachine(ByVal strIpNo As String, ByVal dtFrom As DateTime, ByVal dtTo As DateTime, ByVal realTime As Boolean) As DataTable
            Dim strSql As String = "SELECT to_char(VitalsReadDate, 'DD/MM/YYYY HH12:MI:SS AM') AS VitalsReadDate, SBP, DBP, Pulse, SPO2, Temperature," &
                                   " round(Temperature * 9 / 5 + 32, 1) AS FarenHeat, Bis FROM AnaesMachineVitalSigns WHERE IpNo = @IpNo"
            Dim parameters As New Dictionary(Of String, Object) From {{"IpNo", strIpNo}}
            If dtFrom <> Nothing Then
                strSql &= " AND VitalsReadDate >= @FromDate"
                parameters.Add("FromDate", dtFrom)
            End If
            If dtTo <> Nothing Then
                strSql &= " AND VitalsReadDate <= @ToDate"
                parameters.Add("ToDate", dtTo)
            End If
            Return GetDataTable(strSql & " ORDER BY AnaesMachineVitalSigns.VitalsReadDate" & If(realTime, " DESC LIMIT 1", ""), parameters)
        End Function
    End Class
End Namespace
