Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>Mandatory-form settings: forms that must be saved for an admission or OP visit before another form.</summary>
    Public Class MandatoryPageParameterSettingBLL

        ''' <summary>
        ''' True when every form that the settings require before form ckCode (for OP when OPIP = "OP", else IP)
        ''' has a saved entry for the visit number (OP) or IP number ipOpNo.
        ''' </summary>
        Public Function ValidateMandatoryPages(ByVal ckCode As String, ByVal ipOpNo As String, ByVal OPIP As String) As Boolean
            Return CBool(Scalar(
                "SELECT NOT EXISTS (SELECT 1 FROM mandatory_pages m WHERE m.ckl_code = @p0 AND m.opip = @p2 AND NOT EXISTS (" &
                "  SELECT 1 FROM checklist_entries e WHERE e.ckl_code = m.required_ckl_code" &
                "  AND CASE WHEN @p2 = 'OP' THEN e.visit_no ELSE e.ip_no END = @p1))",
                If(ckCode, ""), If(ipOpNo, ""), If(OPIP = "OP", "OP", "IP")))
        End Function

    End Class

End Namespace
