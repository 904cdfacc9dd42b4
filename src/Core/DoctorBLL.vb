Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Builds a doctor query from a Criteria, so the WHERE clause grows with each condition.
    ''' </summary>
    Public Class DoctorBLL
        Public Function Retrieve(ByVal objCriteria As Domain.Criteria) As List(Of Domain.DoctorDto)
            Dim strSql As String = "SELECT DocName, DocQualification, Speciality, DepartmentName FROM Doctors"
            Dim parameters As New Dictionary(Of String, Object)
            For Each condition In objCriteria.Conditions
                ' Naming each parameter after the current count gives p0, p1, ... so every name is
                ' unique.
                Dim strParam As String = "p" & parameters.Count
                ' The first condition opens the WHERE clause and its conjunction is ignored; each
                ' later one is joined by its own conjunction, or by AND when that is empty. Field
                ' and operator go into the SQL as written, and only the value is a parameter.
                ' Conditions (DoCode, =, "D1", "") and (Speciality, =, "X", "OR") give " WHERE
                ' DoCode = @p0 OR Speciality = @p1".
                strSql &= If(parameters.Count = 0, " WHERE ", " " & If(condition.Item4 = "", "AND", condition.Item4) & " ") & condition.Item1 & " " & condition.Item2 & " @" & strParam
                parameters.Add(strParam, condition.Item3)
            Next
            Dim lstDoctors As New List(Of Domain.DoctorDto)
            ' With no conditions, every doctor row is returned.
            For Each dRow As DataRow In GetDataTable(strSql, parameters).Rows
                lstDoctors.Add(New Domain.DoctorDto With {.DocName = dRow("DocName").ToString(), .DocQualification = dRow("DocQualification").ToString(),
                                                         .Speciality = dRow("Speciality").ToString(), .DepartmentName = dRow("DepartmentName").ToString()})
            Next
            Return lstDoctors
        End Function
    End Class
End Namespace
