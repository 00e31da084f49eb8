' A patient's insurance card.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InsuranceBLL

        ''' <summary>Insurance insSlNo of the patient; IND_PTO (valid to) is text dd/MM/yyyy.</summary>
        Public Function LoadInsuranceDetails(ByVal ptNo As String, ByVal insSlNo As String) As DataTable
            Return Db.Query("SELECT tpaname, inscompany, inc_memberid, ins_policyno, op_deductamt, opn_deductper," &
                " to_char(ind_pto, 'DD/MM/YYYY') AS ind_pto FROM patient_insurance WHERE pt_no = @p0 AND ins_slno = @p1",
                If(ptNo, ""), CInt(Val(insSlNo)))
        End Function

    End Class

End Namespace
