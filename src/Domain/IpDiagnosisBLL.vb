' Diagnoses of an IP rounds consultation.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IpDiagnosisBLL

        ''' <summary>ICD_CODE, ICD_DESC, ICD_LEVEL (1 principal, 2 secondary), ICD_TYPE (1 provisional, 2 final) of consultation opnKey.</summary>
        Public Function LoadDiagnosis(ByVal ptNo As String, ByVal opnKey As Long, ByVal arg3 As Object, ByVal arg4 As String,
                                      ByVal arg5 As String, ByVal arg6 As String) As DataTable
            Return Db.Query("SELECT d.icd_code, i.icd_desc, d.icd_level, d.icd_type FROM ip_diagnoses d JOIN icd_codes i ON i.icd_code = d.icd_code" &
                " WHERE d.opn_key = @p0 AND (@p1 = '' OR d.pt_no = @p1) ORDER BY d.icd_level, d.dg_slno", opnKey, If(ptNo, ""))
        End Function

    End Class

End Namespace
