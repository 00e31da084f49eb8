Imports System.Web
Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>Hospital settings, and the record of which dynamic form was used for a visit or admission.</summary>
    Public Class SettingsBLL

        ''' <summary>Records that form formCode was used for the patient's OP visit (opip "OP") or admission; True when saved.</summary>
        Public Function SaveDynFormDetails(ByVal ptNo As String, ByVal admNo As String, ByVal ipNo As String, ByVal doCode As String,
                                           ByVal formCode As String, ByVal clickType As String, ByVal opip As String) As Boolean
            Return Execute("INSERT INTO dyn_form_usage (pt_no, adm_no, ip_no, do_code, ckl_code, click_type, opip) " &
                           "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                           ptNo, admNo, ipNo, doCode, formCode, clickType, If(opip = "OP", "OP", "IP")) = 1
        End Function

        ''' <summary>The settings of the session's hospital (Session("HoCode")), else of the first hospital.</summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim hoCode As String = ""
            If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then
                hoCode = Convert.ToString(HttpContext.Current.Session("HoCode"))
            End If
            Dim dt As DataTable = Query("SELECT defaultunitoftemp FROM hospital_settings WHERE @p0 = '' OR ho_code = @p0 ORDER BY ho_code LIMIT 1", hoCode)
            Dim settings As New HospitalSettingsDto
            If dt.Rows.Count > 0 Then settings.DefaultUnitOfTemp = dt.Rows(0)("defaultunitoftemp").ToString().Trim()
            Return settings
        End Function

    End Class

End Namespace
