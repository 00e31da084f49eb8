' Doctors' rounds consultations of admissions.
Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPConsultBLL

        ''' <summary>
        ''' The rounds consultation of admission ipNo by doctor doCode (of patient ptNo; either ignored when empty) on the
        ''' day of visitDate, the latest of them; the latest of all when visitDate is Date.MinValue. An empty one (OpnKey 0,
        ''' VisitSlNo Nothing) when none.
        ''' </summary>
        Public Function GetIPConsultation(ByVal ipNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal visitDate As Date,
                                          ByVal arg5 As String, ByVal arg6 As String, ByVal arg7 As Date) As IPConsultDto
            Dim sql = "SELECT opn_key, visit_slno::text AS visit_slno, visit_date, do_code, pt_no," &
                " COALESCE(other_diagnosis, '') AS other_diagnosis, COALESCE(other_advice, '') AS other_advice," &
                " COALESCE(other_investigation, '') AS other_investigation FROM ip_consultations" &
                " WHERE ip_no = @p0 AND (@p1 = '' OR pt_no = @p1) AND (@p2 = '' OR do_code = @p2)"
            If visitDate <> Date.MinValue Then sql &= " AND visit_date >= @p3 AND visit_date < @p4"
            Dim dt = Db.Query(sql & " ORDER BY visit_date DESC, opn_key DESC LIMIT 1",
                              If(ipNo, ""), If(ptNo, ""), If(doCode, ""), visitDate.Date, visitDate.Date.AddDays(1))
            Dim dto As New IPConsultDto
            If dt.Rows.Count = 0 Then Return dto
            Dim row = dt.Rows(0)
            dto.OpnKey = CLng(row("opn_key"))
            dto.VisitSlNo = If(IsDBNull(row("visit_slno")), Nothing, CStr(row("visit_slno")))
            dto.VisitDate = CDate(row("visit_date"))
            dto.DoctorCode = CStr(row("do_code"))
            dto.PatientNo = CStr(row("pt_no"))
            dto.IPOthrDiagnosis = CStr(row("other_diagnosis"))
            dto.IPOthrAdvice = CStr(row("other_advice"))
            dto.IPOthrInvestigation = CStr(row("other_investigation"))
            Return dto
        End Function

    End Class

End Namespace
