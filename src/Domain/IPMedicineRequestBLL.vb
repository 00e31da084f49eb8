' Medicines ordered in an IP rounds consultation.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPMedicineRequestBLL

        ''' <summary>
        ''' The medicine requests of consultation opnKey in the order entered; PeriodType is a letter (D, W, H, M, Y, or T: no
        ''' fixed period), ADV_STATUS 1 stop, 2 continue, 3 stop after course.
        ''' </summary>
        Public Function GetMedicineRequest(ByVal opnKey As String, ByVal arg2 As String, ByVal flag As Boolean) As DataTable
            Return Db.Query("SELECT m.genericname, m.medicinename, r.dosage, r.frequency, r.route, r.period, r.periodtype, t.periodtypedesc," &
                " r.remarks, r.adv_status FROM ip_medicine_requests r JOIN medicines m ON m.med_code = r.med_code" &
                " LEFT JOIN medicine_period_types t ON t.periodtype = r.periodtype WHERE r.opn_key = @p0 ORDER BY r.mr_slno",
                CLng(Val(opnKey)))
        End Function

    End Class

End Namespace
