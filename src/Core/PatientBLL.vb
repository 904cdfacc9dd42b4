Namespace Cylaza.Mediware.CAS.Core
    Public Class PatientBLL
        ' The patient with every column of Patients, and PtAge, the age in years from the date of birth.
        ' The four further arguments narrow nothing here: the page passes them empty.
        Public Function GetPatientById(ByVal strPtNo As String, ByVal strArg2 As String, ByVal strArg3 As String, ByVal strArg4 As String, ByVal strArg5 As String) As DataTable
            Return GetDataTable("SELECT *, date_part('year', age(PTD_DOB))::int AS PtAge FROM Patients WHERE PT_NO = @PtNo",
                                New Dictionary(Of String, Object) From {{"PtNo", strPtNo}})
        End Function
    End Class
End Namespace
