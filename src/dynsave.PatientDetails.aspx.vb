' Fills the patient header labels and the hidden patient number from the first row that
' DynBLL.LoadPatientDet1 returns, looked up by IPNO when present and otherwise by VisitNo.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page

#Region "Page Details"

    Private Sub FillPatientDetails()
        Dim dt_det As New DataTable
        Dim DynDom As New DynBLL
        Try
            ' Len gives 0 for a missing value, so an absent IPNO falls through to the visit-number
            ' lookup with an empty type.
            If Len(Request("IPNO")) > 0 Then
                dt_det = DynDom.LoadPatientDet1(Request.QueryString("IPNO"), "IP")
            Else
                dt_det = DynDom.LoadPatientDet1(Request.QueryString("VisitNo"), "")
            End If
            ' With no rows, the labels keep their existing values.
            If dt_det.Rows.Count > 0 Then
                lblPatientName.Text = CStr(dt_det.Rows(0)("PTC_PTNAME"))
                ' A DBNull age becomes an empty string rather than being converted.
                lblAge.Text = CStr(IIf(IsDBNull(dt_det.Rows(0)("Age")) = False, dt_det.Rows(0)("Age"), ""))
                lblPatientNo.Text = CStr(dt_det.Rows(0)("PT_NO"))
                hdnPatientNo.Value = CStr(dt_det.Rows(0)("PT_NO"))
                lblSex.Text = CStr(IIf(IsDBNull(dt_det.Rows(0)("PTC_SEX")) = False, dt_det.Rows(0)("PTC_SEX"), ""))
            End If
        Catch ex As Exception
            ' The exception is logged with the raw URL and not rethrown, so the page still renders
            ' with any labels already set.
            _genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
