' Investigations ordered in an IP rounds consultation.

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPInvestigationBLL

        ''' <summary>
        ''' The orders of consultation opnKey: PROCNAME (group), ReqDate (text dd/MM/yyyy hh:mm:ss AM/PM), Description, Remarks.
        ''' </summary>
        Public Function LoadInvestigations(ByVal opnKey As Long, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As Object,
                                           ByVal arg5 As Object, ByVal arg6 As String) As DataTable
            Return Db.Query("SELECT procname, to_char(req_date, 'DD/MM/YYYY HH12:MI:SS AM') AS reqdate, description, remarks" &
                " FROM ip_investigations WHERE opn_key = @p0 ORDER BY procname, req_date", opnKey)
        End Function

    End Class

End Namespace
