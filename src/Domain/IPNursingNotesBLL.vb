' Nurses' notes of an admission.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPNursingNotesBLL

        ''' <summary>
        ''' Notes of the admission that key names (a rounds visit's serial number, else an IP number) on the day of onDate
        ''' (all when Date.MinValue), in time order; UseName is the nurse's name. None when key is Nothing.
        ''' </summary>
        Public Function GetNursingNotes(ByVal key As String, ByVal onDate As Date, ByVal arg3 As String) As DataTable
            Dim sql = "SELECT n.ntd_date, n.nursing_note, n.planof_action, COALESCE(u.realname, u.username) AS usename" &
                " FROM ip_nursing_notes n LEFT JOIN users u ON u.user_code = n.user_code" &
                " WHERE n.ip_no = COALESCE((SELECT c.ip_no FROM ip_consultations c WHERE c.visit_slno::text = @p0), @p0)"
            If onDate <> Date.MinValue Then sql &= " AND n.ntd_date >= @p1 AND n.ntd_date < @p2"
            Return Db.Query(sql & " ORDER BY n.ntd_date", key, onDate.Date, onDate.Date.AddDays(1))
        End Function

    End Class

End Namespace
