Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

Partial Class ChecklistSave
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents hdnFieldid As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnIcnslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblReportTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rptrIpCheckListLog As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents lblPatientName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPatientNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hdnPatientNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblSex As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAge As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRoom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents rdolPage As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents repChecklist As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents lbluser As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdateProgress2 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPreview As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDyn As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents divEntryForm As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents hdnMandStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

#Region "Declarations"
    Private _genFun As New GenFunction
#End Region

    Public Sub New()
    End Sub

#Region "Page Events"
    ''' <summary>
    ''' Runs only on the first request; postbacks skip all of it, so the entry date, repeaters and
    ''' user label are not rebuilt by this handler. The fill calls come before the client scripts,
    ''' and the scripts are registered with addScriptTag True, so each one is wrapped to run after
    ''' the browser's document-ready event.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objICBLL As New DynBLL
        Dim dtUser As New DataTable
        Try
            If Not IsPostBack Then
                ' The format here must match the one btnSave_Click passes to ConvertToDate, or a
                ' save without edits would fail as "Invalid Entry Date". Invariant culture fixes
                ' the AM/PM designator, so 14:05:09 renders as 02:05:09 PM.
                txtDate.Value = DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)

                FillPatientDetails()
                FillPages()
                FillRepeater()
                FillIpCheckListLogRepeater()
                RunScript("disableEdit();", True)
                RunScript("ChangeColor();", True)
                ' The user box is shown when CallFrom is "PR" or Tbslno is non-empty, and serial
                ' is also non-empty. A non-numeric serial makes CInt throw, which lands in the
                ' Catch below and stops the rest of this block.
                If (Request("CallFrom") = "PR" Or Request("Tbslno") <> "") And Request("serial") <> "" Then
                    dtUser = objICBLL.GetUserDetails(CInt(Request("serial").Trim))
                    If Not dtUser Is Nothing Then
                        If dtUser.Rows.Count > 0 Then
                            ' Prefers realname, falls back to USERNAME, and blanks the label when
                            ' both are DBNull.
                            If Not IsDBNull(dtUser.Rows(0)("realname")) Then
                                lbluser.InnerText = dtUser.Rows(0)("realname").ToString.Trim
                            ElseIf Not IsDBNull(dtUser.Rows(0)("USERNAME")) Then
                                lbluser.InnerText = dtUser.Rows(0)("USERNAME").ToString.Trim
                            Else
                                lbluser.InnerText = ""
                            End If
                            ' The div is shown only when a row came back. With no row, neither the
                            ' show nor the hide script is registered.
                            RunScript("$('#divUserDetails').show();", True)
                        End If
                    End If
                Else
                    RunScript("$('#divUserDetails').hide();", True)
                End If
                ' An "OP" file gets DisableControls after everything else is filled.
                If Request("OPIP") = "OP" Then 'OP file
                    DisableControls()
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the page still renders with whatever was
            ' filled before the failure.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl & "", ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shared page method called from client script. paramData must hold the keys ckCode, ipOpNo
    ''' and OPIP; a missing key throws and is caught. It returns "" when validation passes and the
    ''' checklist code when it does not. On an exception it also returns "", the same as a pass.
    ''' </summary>
    <WebMethod()> Public Shared Function ValidateMandatoryPages(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objMandBLL As New MandatoryPageParameterSettingBLL
        Try
            Dim ckCode As String = ""
            Dim ipopNo As String = ""
            Dim OPIP As String = ""

            ckCode = paramData("ckCode").Trim
            ipopNo = paramData("ipOpNo").Trim
            OPIP = paramData("OPIP").Trim

            If objMandBLL.ValidateMandatoryPages(ckCode, ipopNo, OPIP) = True Then
                Return ""
            Else
                Return ckCode
            End If
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl & "", ex, "", "")
            Return ""
        End Try
    End Function

#End Region

#Region "Control Events"

    ''' <summary>
    ''' Changing the selected page re-runs FillRepeater, so repChecklist shows the items for
    ''' rdolPage's new value.
    ''' </summary>
    Protected Sub rdolPage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rdolPage.SelectedIndexChanged
        FillRepeater()
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim objICBLL As New DynBLL
        Dim objICDTO As New DynDto
        Dim objICMasterDTO As New DynDto
        Dim IPCheckListEntryDate As DateTime
        Dim dsSaveValues As New DataTable
        Dim hdnId As HtmlInputHidden
        Dim hdnOther As HtmlInputHidden
        Dim hdnValue As HtmlInputHidden
        Dim l_objICDetailDTO As DynDto
        Dim objICDetailDtos As New List(Of DynDto)

        Try
            ' Only an exact, case-sensitive "FALSE" stops the save, and it does so silently. Any
            ' other value, including empty, goes on.
            If Me.hdnMandStatus.Value = "FALSE" Then
                Exit Sub
            End If
            ' The buttons are disabled in the browser during the save. Every later exit path,
            ' including the Catch, registers a script that re-enables them.
            RunScript("$('#btnSave,#btnPrint').attr('disabled', 'disabled');", True)
            objICDTO.PatientNo = hdnPatientNo.Value.Trim
            objICDTO.IpNo = Request.QueryString("IPNO")
            objICDTO.VistSlno = Request("VisitNo")
            objICDTO.PageNo = rdolPage.SelectedValue
            ' Val before CInt turns a missing or non-numeric Serial into 0 instead of throwing.
            ' Val("12abc") gives 12.
            objICDTO.IncSlno = CInt(Val(Request.QueryString("Serial")))
            objICDTO.FormCode = Request.QueryString("FormCode")
            ' A non-empty Conn query value is passed through to LoadForm; otherwise an empty
            ' string is passed.
            If Len(Request("Conn")) > 0 Then
                dsSaveValues = objICBLL.LoadForm(objICDTO, Request("Conn"))
            Else
                dsSaveValues = objICBLL.LoadForm(objICDTO, "")
            End If

            'Get IP Check List Entry Date
            If txtDate.Value.Trim = "" Then
                Setalert("Please Select Entry Date")
                RunScript("$('#btnSave,#btnPrint').removeAttr('disabled');", True)
                txtDate.Focus()
                Exit Sub
            Else
                ' Parsed with the same pattern that Page_Load and the log view write into txtDate.
                ' On failure, IPCheckListEntryDate is not used.
                If _genFun.ConvertToDate(txtDate.Value.Trim, IPCheckListEntryDate, "dd/MM/yyyy hh:mm:ss tt") = False Then
                    Setalert("Invalid Entry Date")
                    RunScript("$('#btnSave,#btnPrint').removeAttr('disabled');", True)
                    txtDate.Focus()
                    Exit Sub
                End If
            End If

            ' ViewState ICN_SLNO holds the id returned by the previous save on this page. Len of
            ' Nothing is 0, so the first save leaves IncSlno at its default.
            If Len(ViewState("ICN_SLNO")) > 0 Then
                objICMasterDTO.IncSlno = CInt(ViewState("ICN_SLNO"))
                hdnIcnslno.Value = CStr(objICMasterDTO.IncSlno)
            End If
            If Len(Request.QueryString("tbSlno")) > 0 Then
                objICMasterDTO.TbSlno = Request.QueryString("tbSlno")
            End If
            objICMasterDTO.FormCode = Request.QueryString("FormCode")
            objICMasterDTO.UserCode = CStr(Session("UserCode"))
            objICMasterDTO.IpNo = Request.QueryString("IPNO")
            objICMasterDTO.VistSlno = Request("VisitNo")
            objICMasterDTO.PatientNo = hdnPatientNo.Value.Trim
            objICMasterDTO.EntryDate = IPCheckListEntryDate

            ' Repeater item n is paired with row n of dsSaveValues. The rows must be in the same
            ' order as the items and at least as many. An extra item throws, which ends in the
            ' "Data Not Saved" alert.
            For n As Integer = 0 To repChecklist.Items.Count - 1
                hdnId = DirectCast(repChecklist.Items(n).FindControl("hdnId"), HtmlInputHidden)
                hdnValue = DirectCast(repChecklist.Items(n).FindControl("hdnValue"), HtmlInputHidden)
                hdnOther = DirectCast(repChecklist.Items(n).FindControl("hdnOther"), HtmlInputHidden)

                ' Rows with an empty CD_CODE produce no detail entry.
                If dsSaveValues.Rows(n)("CD_CODE").ToString <> "" Then
                    l_objICDetailDTO = New DynDto
                    ' The entered value is copied only when the item's hidden id equals the row's
                    ' code. Otherwise the detail is still added, carrying the row's metadata but
                    ' no value.
                    If hdnId.Value.Trim = dsSaveValues.Rows(n)("CD_CODE").ToString Then
                        l_objICDetailDTO.IccValue = hdnValue.Value.Trim
                        ' The "other" text is kept only for rows whose CKD_OTHER is exactly "Y".
                        If dsSaveValues.Rows(n)("CKD_OTHER").ToString = "Y" Then
                            l_objICDetailDTO.FormDetOtherValues = hdnOther.Value.Trim
                        End If
                    End If

                    ' The remaining detail fields are copied from the loaded row, not from the
                    ' posted controls.
                    l_objICDetailDTO.FormDetCode = dsSaveValues.Rows(n)("CD_CODE").ToString
                    l_objICDetailDTO.FormDetValues = dsSaveValues.Rows(n)("CKD_VALUES").ToString
                    l_objICDetailDTO.FormDetDesc = dsSaveValues.Rows(n)("CKD_DESC").ToString
                    l_objICDetailDTO.FormControlType = dsSaveValues.Rows(n)("CKD_CONTROL_TYPE").ToString
                    l_objICDetailDTO.FormDetValues = dsSaveValues.Rows(n)("CKD_COMBO_ENTRY").ToString
                    l_objICDetailDTO.FormDetOther = dsSaveValues.Rows(n)("CKD_OTHER").ToString
                    l_objICDetailDTO.FormDetOtherCaption = dsSaveValues.Rows(n)("CKD_OTHERCAPTION").ToString
                    objICDetailDtos.Add(l_objICDetailDTO)
                End If
            Next

            ' The id returned by the save is stored in ViewState, so a second click on this page
            ' sends it as IncSlno. Everything is then refilled so the page reflects the stored
            ' data.
            ViewState("ICN_SLNO") = objICBLL.SaveDynamicForm1(objICMasterDTO, objICDetailDtos)
            hdnIcnslno.Value = CStr(ViewState("ICN_SLNO"))
            FillPatientDetails()
            FillPages()
            FillRepeater()
            FillIpCheckListLogRepeater()
            RunScript("$('#btnPrint').hide();", True)
            ' Re-enables the buttons, confirms the save, and calls BindJavaScripts after the
            ' refill.
            RunScript("$('#btnSave,#btnPrint').removeAttr('disabled');alert('Data Saved');BindJavaScripts();", True)
            Exit Sub
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl & "", ex, "", "")
            ' Any failure, including a mismatch between repeater items and rows, is logged and
            ' reported to the user as not saved.
            RunScript("$('#btnSave,#btnPrint').removeAttr('disabled');alert('Data Not Saved');", True)
        End Try
    End Sub

    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
    End Sub

    ''' <summary>
    ''' Passes the query-string identifiers to SaveDynFormDetails with ClickType "1". The final
    ''' argument is "OP" for OP files and empty for all others.
    ''' </summary>
    Protected Sub btnDyn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDyn.Click

        Dim IpNo, formCode, PtNo, DoctorCode As String
        Dim AdmNo As String
        Dim ClickType As String
        Dim objSettings As New SettingsBLL
        formCode = Request.QueryString("FormCode")

        PtNo = Request.QueryString("PT_NO")
        AdmNo = Request.QueryString("VisitNo")
        IpNo = Request.QueryString("IpNo")
        DoctorCode = Request.QueryString("DoCode")
        ClickType = "1"
        If Request.QueryString("OPIP") = "OP" Then
            If objSettings.SaveDynFormDetails(PtNo, AdmNo, IpNo, DoctorCode, formCode, ClickType, "OP") = True Then
                Exit Sub
            End If
        Else
            If objSettings.SaveDynFormDetails(PtNo, AdmNo, IpNo, DoctorCode, formCode, ClickType, "") = True Then

                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the "ViewLog" command is handled; other command names are ignored.
    ''' </summary>
    Protected Sub rptrIpCheckListLog_ItemCommand(source As Object, e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptrIpCheckListLog.ItemCommand
        Try
            Dim cmdName As String = e.CommandName
            Select Case cmdName
                Case "ViewLog"
                    ' The command argument is read with en-GB day-first order, so "03/02/…" means
                    ' the 3rd of February.
                    Dim format As IFormatProvider = CultureInfo.CreateSpecificCulture("en-GB").DateTimeFormat
                    Dim cmdAgr As Date = Convert.ToDateTime(e.CommandArgument.ToString(), format)
                    ' Reloads the checklist from the log entry for this Serial at that time. The
                    ' time is then written back to txtDate in the pattern btnSave parses.
                    FillRepeaterFromIpCheckListLog(Request("Serial"), cmdAgr)
                    txtDate.Value = cmdAgr.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)
                    ' For "PR" callers the logged view is made read-only: the save, preview and
                    ' print buttons are hidden, and the inputs, text areas and table cells are
                    ' disabled.
                    If Request("Callfrom") = "PR" Then
                        ' These calls go through _genFun.RunScript, not the page's own RunScript
                        ' below, and pass False for its last argument.
                        _genFun.RunScript(Me, "$('#btnSave').hide();", False)
                        _genFun.RunScript(Me, "$('#btnPreview').hide();", False)
                        _genFun.RunScript(Me, "$('#btnPrint').hide();", False)
                        _genFun.RunScript(Me, "$('input[type=checkbox]').attr('disabled', 'disabled');", False)
                        _genFun.RunScript(Me, "$('input[type=text],input[type=email],input[type=number]').attr('disabled', 'disabled');", False)
                        _genFun.RunScript(Me, "$('textarea').attr('disabled', 'disabled');", False)
                        _genFun.RunScript(Me, "$('table,tr,td').attr('contenteditable', false);", False)
                    End If
                    ' BindJavaScripts is re-run after the repeater is refilled from the log.
                    RunScript("BindJavaScripts();", True)
            End Select
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl & "", ex, "", "")
            ' The exception message is written straight into the response after it is logged.
            Response.Write(ex.Message)
        End Try

    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' When addScriptTag is True, the script is wrapped in a jQuery ready handler. The final True
    ''' makes ScriptManager add the script tags itself. The key joins a seconds-resolution timestamp
    ''' with a Rnd value, so several scripts registered in one request get different keys.
    ''' ScriptManager keeps only one block per type and key.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub

    Public Function Setalert(ByVal message As String) As Boolean
        ' Passes False because this string already carries its own script tags. The message is
        ' placed inside single quotes in the alert call. The function always returns True.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "Alert" & CStr(Rnd(2000)), "<script language='javascript'>alert('" & message & "');</script>", False)
        Return True
    End Function
#End Region

End Class
