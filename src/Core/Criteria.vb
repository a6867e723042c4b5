Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>The conditions of a search: field, operator, value and the conjunction to the next one.</summary>
    Public Class Criteria
        Private ReadOnly m_Conditions As New List(Of Object())

        Public Sub Clear()
            m_Conditions.Clear()
        End Sub

        Public Sub Add(ByVal sField As String, ByVal sOperator As String, ByVal oValue As Object, ByVal sConjunction As String)
            m_Conditions.Add(New Object() {sField, sOperator, oValue, sConjunction})
        End Sub
    End Class
End Namespace
