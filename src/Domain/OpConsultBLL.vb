' OP consultations: whether the consultation of a visit may still be edited, and the consultation itself.
Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class OpConsultBLL

        Private Const Match As String =
            " FROM op_consultations WHERE visit_no = @p0 AND (@p1 = '' OR pt_no = @p1) AND (@p2 = '' OR do_code = @p2)"

        ''' <summary>False once the consultation of that visit (by that doctor, of that patient, when given) is closed.</summary>
        Public Function IsEditable(ByVal visitNo As String, ByVal ptNo As String, ByVal doCode As String) As Boolean
            Return Not CBool(Db.Scalar("SELECT EXISTS (SELECT 1" & Match & " AND closed)", If(visitNo, ""), If(ptNo, ""), If(doCode, "")))
        End Function

        ''' <summary>The consultation of that visit (the latest when several); an empty one when none.</summary>
        Public Function GetOpConsultation(ByVal visitNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal mode As String) As OpConsultDto
            Dim dt = Db.Query("SELECT opn_key, COALESCE(ins_slno::text, '') AS ins_slno, visit_date," &
                " COALESCE(other_diagnosis, '') AS other_diagnosis, COALESCE(other_allergy, '') AS other_allergy," &
                " COALESCE(complaints, '') AS complaints, COALESCE(history_of_complaints, '') AS history_of_complaints," &
                " COALESCE(general_exam, '') AS general_exam, COALESCE(local_exam, '') AS local_exam" &
                Match & " ORDER BY visit_date DESC, opn_key DESC LIMIT 1", If(visitNo, ""), If(ptNo, ""), If(doCode, ""))
            Dim dto As New OpConsultDto
            If dt.Rows.Count = 0 Then Return dto
            Dim row = dt.Rows(0)
            dto.OpnKey = CLng(row("opn_key"))
            dto.InsuranceSlNo = CStr(row("ins_slno"))
            dto.VisitDate = CDate(row("visit_date"))
            dto.OtherDiagnosis = CStr(row("other_diagnosis"))
            dto.OtherAllergy = CStr(row("other_allergy"))
            dto.Complaints = CStr(row("complaints"))
            dto.HistoryOfComplaints = CStr(row("history_of_complaints"))
            dto.GeneralExam = CStr(row("general_exam"))
            dto.LocalExam = CStr(row("local_exam"))
            Return dto
        End Function

    End Class

End Namespace
