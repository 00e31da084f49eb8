' Doctors: search by criteria, or a table of doctors for a given SQL condition.
Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DoctorBLL

        ' Criteria fields the search accepts, and their columns.
        Private Shared ReadOnly Fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"DoCode", "do_code"}}
        Private Shared ReadOnly Operators As String() = {"=", "<>", "LIKE"}

        ''' <summary>The doctors matching all the conditions.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of DoctorDto)
            Dim where As New List(Of String)
            Dim values As New List(Of Object)
            ' Two conditions, DoCode = "D1" and DoCode <> "D2", give "do_code = @p0 AND do_code <>
            ' @p1" with the values D1 and D2, because each one is numbered by values.Count before
            ' its value is added.
            For Each c In criteria.Conditions
                Dim column As String = Nothing
                ' Only field names listed in Fields (case-insensitive) reach the SQL; any other
                ' name throws before the query runs.
                If Not Fields.TryGetValue(c.Field, column) Then Throw New ArgumentException("Unknown doctor field: " & c.Field)
                Dim op = UCase(Trim(c.Operator))
                If Array.IndexOf(Operators, op) < 0 Then Throw New ArgumentException("Unknown operator: " & c.Operator)
                where.Add(column & " " & op & " @p" & values.Count)
                values.Add(c.Value)
            Next
            ' An empty criteria list produces no WHERE clause, so every doctor is returned,
            ' ordered by do_code.
            Dim dt = Db.Query("SELECT do_code, docname, docqualification, speciality, docregno FROM doctors" &
                If(where.Count > 0, " WHERE " & String.Join(" AND ", where), "") & " ORDER BY do_code", values.ToArray())
            Dim list As New List(Of DoctorDto)
            For Each row As DataRow In dt.Rows
                list.Add(New DoctorDto With {.DocName = Text(row("docname")), .DocQualification = Text(row("docqualification")),
                                             .Speciality = Text(row("speciality")), .DocRegNo = Text(row("docregno"))})
            Next
            Return list
        End Function

        ''' <summary>Doctors (table aliased A) satisfying the given SQL condition; all when it is empty.</summary>
        Public Function GetDatatable(ByVal where As String, ByVal arg2 As String, ByVal arg3 As String, ByVal arg4 As String) As DataTable
            ' The where text goes into the SQL as it is, with no parameters, so it must be valid
            ' SQL that uses the alias A.
            Return Db.Query("SELECT A.do_code, A.docname, A.docqualification, A.speciality, A.docregno FROM doctors A" &
                If(String.IsNullOrWhiteSpace(where), "", " WHERE " & where) & " ORDER BY A.do_code")
        End Function

        ''' <summary>
        ''' Maps DBNull to "" and converts any other value with CStr.
        ''' </summary>
        Private Shared Function Text(ByVal value As Object) As String
            Return If(IsDBNull(value), "", CStr(value))
        End Function

    End Class

End Namespace
