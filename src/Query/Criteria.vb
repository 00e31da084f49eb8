Namespace Cylaza.Sysatro.CAS.Query

    ''' <summary>Conditions of a search: field, operator and value, read by the BLL that runs it.</summary>
    Public Class Criteria
        Public ReadOnly Conditions As New List(Of Condition)

        Public Class Condition
            Public Field As String
            Public [Operator] As String
            Public Value As Object
        End Class

        Public Sub Clear()
            Conditions.Clear()
        End Sub

        Public Sub Add(ByVal field As String, ByVal [operator] As String, ByVal value As Object, ByVal conjunction As String)
            Conditions.Add(New Condition With {.Field = field, .Operator = [operator], .Value = value})
        End Sub
    End Class

End Namespace
