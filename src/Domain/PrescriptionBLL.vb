' Prescription of an OP consultation.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrescriptionBLL

        ''' <summary>The medicines prescribed in consultation opnKey, in the order entered.</summary>
        Public Function LoadPrescription(ByVal opnKey As Long, ByVal mode As String, ByVal arg3 As String, ByVal arg4 As String, ByVal arg5 As String) As DataTable
            Return Db.Query("SELECT m.genericname, m.medicinename, m.strength, p.dosage, m.uom, p.frequency, p.route, p.period," &
                " t.periodtypedesc, p.remarks FROM op_prescriptions p JOIN medicines m ON m.med_code = p.med_code" &
                " LEFT JOIN medicine_period_types t ON t.periodtype = p.periodtype WHERE p.opn_key = @p0 ORDER BY p.pr_slno", opnKey)
        End Function

    End Class

End Namespace
