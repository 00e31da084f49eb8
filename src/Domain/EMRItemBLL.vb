' EMR items of an OP consultation: complaints, history, review of systems, physical examination, titled notes.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class EMRItemBLL

        ''' <summary>
        ''' Items of consultation opnKey of one type (1 chief complaints, 2 history of complaints, 5 review of systems,
        ''' 6 physical examination, 10 titled notes): DESCRIPTION, REMARKS, Period (0 when none), PERIODTYPE (0 when none).
        ''' </summary>
        Public Function LoadCompExam(ByVal opnKey As Long, ByVal itemType As String, ByVal arg3 As String, ByVal arg4 As String,
                                     ByVal arg5 As String, ByVal arg6 As String, ByVal arg7 As Integer) As DataTable
            Return Db.Query("SELECT description, remarks, COALESCE(period, 0) AS period, COALESCE(periodtype, 0) AS periodtype" &
                " FROM emr_items WHERE opn_key = @p0 AND item_type = @p1 ORDER BY em_slno", opnKey, CInt(Val(itemType)))
        End Function

    End Class

End Namespace
