' Vital signs charted during an admission, and the anaesthetic machine's readings.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPVitalSignsBLL

        ' The admission that key names: a rounds visit's serial number, else an IP number.
        Private Const Admission As String =
            "ip_no = COALESCE((SELECT c.ip_no FROM ip_consultations c WHERE c.visit_slno::text = @p0), @p0)"

        ''' <summary>Readings of the admission on the day of onDate (all when Date.MinValue), in time order.</summary>
        Public Function GetIPPatientVitals(ByVal key As String, ByVal onDate As Date, ByVal mode As String) As DataTable
            Dim sql = "SELECT vtd_date, sbp, dbp, pulse, temperature, respiration, spo2, pco2, cvp, etco2, hco3, ph FROM ip_vitals WHERE " & Admission
            If onDate <> Date.MinValue Then sql &= " AND vtd_date >= @p1 AND vtd_date < @p2"
            Return Db.Query(sql & " ORDER BY vtd_date", If(key, ""), onDate.Date, onDate.Date.AddDays(1))
        End Function

        ''' <summary>Anaesthetic-machine readings of the admission from fromDate to toDate inclusive, in time order; FarenHeat is computed.</summary>
        Public Function GetVitalSignsAnaestheticMachine(ByVal key As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal flag As Boolean) As DataTable
            Return Db.Query("SELECT vitalsreaddate, sbp, dbp, pulse, temperature, round(temperature * 9 / 5 + 32, 1) AS farenheat, spo2, bis" &
                " FROM ip_anaesthetic_vitals WHERE " & Admission & " AND vitalsreaddate BETWEEN @p1 AND @p2 ORDER BY vitalsreaddate",
                If(key, ""), fromDate, toDate)
        End Function

    End Class

End Namespace
