' Diagnoses of an OP consultation.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DiagnosisBLL

        ''' <summary>ICD_CODE, ICD_DESC, ICD_LEVEL (1 principal, 2 secondary) of consultation opnKey.</summary>
        Public Function LoadDiagnosis(ByVal ptNo As String, ByVal opnKey As Long, ByVal arg3 As String, ByVal arg4 As String) As DataTable
            Return Db.Query("SELECT d.icd_code, i.icd_desc, d.icd_level FROM op_diagnoses d JOIN icd_codes i ON i.icd_code = d.icd_code" &
                " WHERE d.opn_key = @p0 AND (@p1 = '' OR d.pt_no = @p1) ORDER BY d.icd_level, d.dg_slno", opnKey, If(ptNo, ""))
        End Function

    End Class

End Namespace
