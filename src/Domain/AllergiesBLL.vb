' A patient's active allergies.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AllergiesBLL

        ''' <summary>
        ''' At most maxRows active allergies of kind "D" (drug: GenericName, MedicineItem or Null) or "X" (other:
        ''' ALGYTYPE type name, OtherAllergy, ALLERGYTYPE E/F/P/S/O). Both kinds have all the columns.
        ''' </summary>
        Public Function RetrieveAsDt(ByVal ptNo As String, ByVal maxRows As Integer, ByVal kind As String) As DataTable
            Return Db.Query("SELECT a.genericname, m.medicinename AS medicineitem, t.algytype, a.otherallergy, a.allergytype" &
                " FROM patient_allergies a LEFT JOIN medicines m ON m.med_code = a.med_code" &
                " LEFT JOIN allergy_types t ON t.allergytype = a.allergytype" &
                " WHERE a.pt_no = @p0 AND a.kind = @p1 AND a.active ORDER BY a.al_slno LIMIT @p2", If(ptNo, ""), If(kind, ""), maxRows)
        End Function

    End Class

End Namespace
