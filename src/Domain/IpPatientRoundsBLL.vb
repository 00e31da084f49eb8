' The doctor's rounds notes of an IP rounds consultation.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IpPatientRoundsBLL

        ''' <summary>
        ''' The rounds notes of consultation opnKey (of patient ptNo, ignored when empty) in time order: IRD_ROUNDSDATE (may be
        ''' Null), VSD_DATE (the consultation's visit date), the notes, DOC_NAME (who wrote them); irn_painscore 0 none, 11 NA.
        ''' </summary>
        Public Function GetRoundsofDoctor(ByVal opnKey As Long, ByVal ptNo As String, ByVal arg3 As Integer, ByVal mode As String,
                                          ByVal arg5 As String, ByVal arg6 As String, ByVal arg7 As String, ByVal arg8 As String) As DataTable
            Return Db.Query("SELECT r.ird_roundsdate, c.visit_date AS vsd_date, r.irc_pain, r.irc_sleep, r.irc_motion, r.irc_urine," &
                " r.irc_drainage, r.irn_drainagevol, r.irc_dressing, r.irc_remarks, d.docname AS doc_name, r.irc_diet, r.irn_painscore," &
                " r.irc_nutrition, r.irc_posted, r.irc_desired" &
                " FROM ip_rounds_notes r JOIN ip_consultations c ON c.opn_key = r.opn_key" &
                " LEFT JOIN doctors d ON d.do_code = COALESCE(r.do_code, c.do_code)" &
                " WHERE r.opn_key = @p0 AND (@p1 = '' OR c.pt_no = @p1)" &
                " ORDER BY COALESCE(r.ird_roundsdate, c.visit_date), r.ird_slno", opnKey, If(ptNo, ""))
        End Function

    End Class

End Namespace
