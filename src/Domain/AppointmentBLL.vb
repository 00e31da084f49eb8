' Appointments.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AppointmentBLL

        ''' <summary>Appointment slNo of hospital hoCode (any hospital when empty); AppnTime is text hh:mm AM/PM.</summary>
        Public Function GetAppointmentInfo(ByVal slNo As Long, ByVal hoCode As String, ByVal arg3 As String, ByVal mode As String) As DataTable
            Return Db.Query("SELECT bk_slno, ho_code, pt_no, do_code, appn_date, to_char(appn_time, 'HH12:MI AM') AS appntime" &
                " FROM appointments WHERE bk_slno = @p0 AND (@p1 = '' OR ho_code = @p1)", CInt(slNo), If(hoCode, ""))
        End Function

    End Class

End Namespace
