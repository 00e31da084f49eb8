Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>A patient's details with those of the OP visit or admission the form is for.</summary>
    Public Class PatientBLL

        ''' <summary>
        ''' One row for patient ptNo (or the patient of the admission / visit when ptNo is empty): demographics,
        ''' age today (PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE), RegDate and PassportExpiry as text dd/MM/yyyy,
        ''' BK_SLNO of visit visitNo (text, empty when none), and ADMITDATE, NurStation, INS_SLNO (text) of admission
        ''' ipNo when type is "IP" (Null otherwise). doCode is not needed: the visit number identifies the visit.
        ''' </summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal type As String, ByVal ipNo As String, ByVal visitNo As String, ByVal doCode As String) As DataTable
            Return Query(
                "WITH a AS (SELECT * FROM admissions WHERE @p1 = 'IP' AND ip_no = @p2), v AS (SELECT * FROM op_visits WHERE visit_no = @p3) " &
                "SELECT p.pt_no, p.ptc_ptname, p.ptc_sex, p.ptd_dob, " &
                "  COALESCE(date_part('year', age(current_date, p.ptd_dob)), 0)::integer AS ptn_yearage, " &
                "  COALESCE(date_part('month', age(current_date, p.ptd_dob)), 0)::integer AS ptn_monthage, " &
                "  COALESCE(date_part('day', age(current_date, p.ptd_dob)), 0)::integer AS ptn_dayage, " &
                "  p.marritalstatus, p.occupation, p.religion, p.ptc_mobile, p.ptc_email, p.ptc_loadd1, p.ptc_loadd2, p.ptc_loadd3, " &
                "  p.ptc_nationality, p.ptc_civilcardno, p.passportno, p.passportissueplace, " &
                "  to_char(p.passportexpiry, 'DD/MM/YYYY') AS passportexpiry, to_char(p.regdate, 'DD/MM/YYYY') AS regdate, p.organisation, " &
                "  COALESCE((SELECT bk_slno::text FROM v WHERE v.pt_no = p.pt_no), '') AS bk_slno, " &
                "  a.admitdate, a.nurstation, a.ins_slno::text AS ins_slno " &
                "FROM patients p LEFT JOIN a ON a.pt_no = p.pt_no " &
                "WHERE p.pt_no = COALESCE(NULLIF(@p0, ''), (SELECT pt_no FROM a), (SELECT pt_no FROM v))",
                If(ptNo, ""), If(type, ""), If(ipNo, ""), If(visitNo, ""))
        End Function

    End Class

End Namespace
