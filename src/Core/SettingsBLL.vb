Namespace Cylaza.Mediware.CAS.Core
    Public Class SettingsBLL
        Public Function GetHospitalSettings() As Domain.HospitalSettingsDto
            ' Rows(0) throws when HospitalSettings is empty, so the table needs at least one row;
            ' with no ORDER BY, the first row is the database's choice.
            Dim dRow As DataRow = GetDataTable("SELECT HospitalName, HospitalAddress, DefaultUnitOfTemp FROM HospitalSettings", New Dictionary(Of String, Object)).Rows(0)
            ' The tests switch DefaultUnitOfTemp between 'C' and 'F'.
            Return New Domain.HospitalSettingsDto With {.HospitalName = dRow("HospitalName").ToString(), .HospitalAddress = dRow("HospitalAddress").ToString(),
                                                        .DefaultUnitOfTemp = dRow("DefaultUnitOfTemp").ToString()}
        End Function
    End Class
End Namespace
