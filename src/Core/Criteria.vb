Namespace Cylaza.Sysatro.CAS.Core
    ' A list of conditions: field, operator, value and the word that joins it to the next.
    Public Class Criteria
        Private ReadOnly arrConditions As New List(Of String())()

        Public Sub Clear()
            arrConditions.Clear()
        End Sub

        Public Sub Add(ByVal sField As String, ByVal sOperator As String, ByVal sValue As String, ByVal sJoin As String)
            arrConditions.Add({sField, sOperator, sValue, sJoin})
        End Sub
    End Class
End Namespace
