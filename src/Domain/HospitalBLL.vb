' The hospital's name and address.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class HospitalBLL

        ''' <summary>
        ''' Returns every hospital row, ordered by ho_code, with no filter; the table is empty when
        ''' there are none.
        ''' </summary>
        Public Function RetrieveAsDt() As DataTable
            Return Db.Query("SELECT ho_code, hospitalname, hospitaladdress1, hospitaladdress2, hospitaladdress3, hospitaladdress4," &
                " hospitalemail FROM hospital ORDER BY ho_code")
        End Function

    End Class

End Namespace
