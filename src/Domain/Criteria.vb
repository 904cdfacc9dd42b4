Namespace Cylaza.Mediware.CAS.Domain
    ' Conditions of a look-up: each field, operator and value becomes one parameterised term of a WHERE clause.
    Public Class Criteria
        Public ReadOnly Conditions As New List(Of Tuple(Of String, String, Object, String))

        Public Sub Add(ByVal strField As String, ByVal strOperator As String, ByVal objValue As Object, ByVal strConjunction As String)
            Conditions.Add(Tuple.Create(strField, strOperator, objValue, strConjunction))
        End Sub
    End Class
End Namespace
