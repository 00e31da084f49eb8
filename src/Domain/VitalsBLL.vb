' OP vital signs of a patient.

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Holds no state of its own; each call runs a single query through Db.Query and hands back the
    ''' DataTable unchanged.
    ''' </summary>
    Public Class VitalsBLL

        ''' <summary>At most maxRows readings of the patient on the day of visitDate, latest first; an unrecorded measure is 0.</summary>
        Public Function RetrieveByVisitDate(ByVal ptNo As String, ByVal maxRows As Integer, ByVal visitDate As Date, ByVal arg4 As String, ByVal arg5 As String) As DataTable
            ' The day is a half-open window from midnight of visitDate up to but not including the
            ' next midnight, so any time of day works: 5 March 14:30 selects readings from 5 March
            ' 00:00 until just before 6 March 00:00. Each measure goes through COALESCE, so
            ' callers get 0 instead of DBNull. A Nothing ptNo is sent as an empty string. maxRows
            ' 0 gives no rows. arg4 and arg5 are not read.
            Return Db.Query("SELECT ent_date, COALESCE(temperature, 0) AS temperature, COALESCE(pulse, 0) AS pulse," &
                " COALESCE(respiration, 0) AS respiration, COALESCE(sbp, 0) AS sbp, COALESCE(dbp, 0) AS dbp, COALESCE(weight, 0) AS weight," &
                " COALESCE(height, 0) AS height, COALESCE(bmi, 0) AS bmi, COALESCE(bsa, 0) AS bsa, COALESCE(hr, 0) AS hr," &
                " COALESCE(headc, 0) AS headc, COALESCE(birthweight, 0) AS birthweight, COALESCE(waistc, 0) AS waistc," &
                " COALESCE(hipc, 0) AS hipc, COALESCE(midarmc, 0) AS midarmc, COALESCE(headneckc, 0) AS headneckc," &
                " COALESCE(spo2, 0) AS spo2, COALESCE(crt, 0) AS crt, COALESCE(bglevel, 0) AS bglevel, COALESCE(painscore, 0) AS painscore" &
                " FROM op_vitals WHERE pt_no = @p0 AND ent_date >= @p1 AND ent_date < @p2 ORDER BY ent_date DESC LIMIT @p3",
                If(ptNo, ""), visitDate.Date, visitDate.Date.AddDays(1), maxRows)
        End Function

    End Class

End Namespace
