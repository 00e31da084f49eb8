Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page

#Region " Methods "

    ''' <summary>
    ''' Reads the "serial" request value through Val and CInt, so a missing or non-numeric value
    ''' becomes 0 and "12abc" becomes 12, then binds the save points that DynBLL returns for that
    ''' serial to rptrIpCheckListLog.
    ''' </summary>
    Private Sub FillIpCheckListLogRepeater()
        Dim dynBll As New DynBLL
        Dim objDyn As New DynDto
        Dim dt As New DataTable
        objDyn.IncSlno = CInt(Val(Request("serial")))
        dt = dynBll.GetIpCheckListLogSavePoints(objDyn)

        rptrIpCheckListLog.DataSource = dt

        rptrIpCheckListLog.DataBind()

    End Sub

    ''' <summary>
    ''' Loads the checklist state saved under _Serial at _LogDate and turns each returned row into
    ''' an HTML fragment stored in dtQuestion (sHtml, CD_CODE, ControlId), binds these to
    ''' repChecklist, then starts the client script; any exception is logged and swallowed, so a
    ''' failure leaves the repeater unbound.
    ''' </summary>
    Private Sub FillRepeaterFromIpCheckListLog(ByVal _Serial As String, ByVal _LogDate As Date)

        ' -1 means no nested sub-group list is open; it is reset at each level-1 group,
        ' incremented for each deeper group (the first one, reaching 0, opens a <ul>), and while
        ' it is 0 or more the list-closing code also closes the enclosing <li>.
        Dim iGroupLevel As Integer = -1
        ' Counts double quotes in the text being rebuilt, so that a comma inside a quoted option
        ' is not treated as a separator.
        Dim iQuoteCount As Integer = 0

        Dim dt As New DataTable
        Dim dynBll As New DynBLL
        Dim objDyn As New DynDto
        Dim dtQuestion As DataTable = New DataTable
        Dim dtPatient As DataTable = New DataTable
        Dim sValue As String = ""
        Dim sControlId As String = ""
        Dim objPatient As New PatientBLL


        Dim sParent_ID As String
        Dim sOption() As String
        Dim sgroupcode As String
        Dim sAnswers() As String
        Dim sValues As String
        Dim sVisitNo As String
        Dim x As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim Actualans As String

        Dim m As Integer
        Dim n As Integer
        Try
            ' Columns of the table that repChecklist binds to, one row per checklist row.
            dtQuestion.Columns.Add("sHtml")
            dtQuestion.Columns.Add("CD_CODE")
            dtQuestion.Columns.Add("ControlId")
            ' With no page choices there is nothing to load, and repChecklist keeps whatever it
            ' was bound to before.
            If rdolPage.Items.Count = 0 Then
                Exit Sub
            End If

            ' Patient, IP number, selected page, serial and log date together identify which saved
            ' entry the business layer returns.
            objDyn.PatientNo = hdnPatientNo.Value.Trim()
            objDyn.IpNo = Request.QueryString("IPNO")
            objDyn.PageNo = rdolPage.SelectedValue
            objDyn.IncSlno = _Serial
            objDyn.EntryDate = _LogDate

            ' Comparing a string with Nothing in VB treats Nothing as an empty string, so both a
            ' missing and an empty VisitNo give "".
            If Request("VisitNo") = Nothing Then
                sVisitNo = ""
            Else
                sVisitNo = Request("VisitNo").ToString
            End If
            objDyn.FormCode = Request.QueryString("FormCode")


            ' A non-empty IPNO selects the inpatient lookup with IP number and visit; otherwise
            ' only the visit number is passed.
            If Len(Request("IPNO")) > 0 Then ' For IP
                dtPatient = objPatient.GetPatientById(objDyn.PatientNo, "IP", objDyn.IpNo, sVisitNo, "")
            Else
                dtPatient = objPatient.GetPatientById(objDyn.PatientNo, "", "", If(Not Request("VisitNo") = Nothing, Request("VisitNo").ToString(), ""), "")
            End If


            ' The Conn value is passed on when present, else an empty string.
            If Len(Request("Conn")) > 0 Then
                dt = dynBll.LoadFormFromIpCheckListLog(objDyn, Request("Conn"))
            Else
                dt = dynBll.LoadFormFromIpCheckListLog(objDyn, "")
            End If

            ' Only the first row supplies the page title, the preview state and the entry date
            ' shown in txtDate.
            If dt.Rows.Count > 0 Then
                If dt.Rows(0)("PT_NO").ToString() <> "" Then
                    btnSave.Visible = False
                    btnPreview.Visible = True
                End If
                lblReportTitle.InnerText = dt.Rows(0)("CKL_NAME")

                If Not IsDBNull(dt.Rows(0)("ICD_ENTDATE")) Then
                    ' Formats as day/month/year with a 12-hour clock and AM/PM marker.
                    txtDate.Value = _genFun.GetDateString(dt.Rows(0)("ICD_ENTDATE"), "dd/MM/yyyy hh:mm:ss tt")
                End If

            End If
            btnSave.Visible = True
            ' Made writable because the loop flags the first row of each group in sVisible.
            dt.Columns.Item("sVisible").ReadOnly = False

            ' Fragments are concatenated by the repeater in row order to form one nested list, so
            ' the opening and closing tags are split across rows: the first row opens the outer
            ' <ul> and the last row closes it.
            For m = 0 To dt.Rows.Count - 1

                If m = 0 Then
                    sValues = "<ul>"
                Else
                    sValues = ""
                End If

                ' A group header is written only when CKG_CODE differs from the previous row's
                ' code, which sgroupcode carries between iterations.
                If (dt.Rows(m)("CKG_CODE").ToString() <> "") Then

                    ' Action added
                    If sgroupcode <> dt.Rows(m)("CKG_CODE") Then
                        ' Level 1 is a top group: it resets nesting and records its code in
                        ' sParent_ID for the closing check below; deeper levels become nested
                        ' items, and the first of them opens a <ul>.
                        If dt.Rows(m)("LEVEL") = 1 Then
                            iGroupLevel = -1
                            sParent_ID = dt.Rows(m)("CKG_CODE")
                            sValues += "<li> <span style='font-weight:bold;' id='spnHeader'>" & dt.Rows(m)("CKG_NAME") & " </span>"

                        Else
                            iGroupLevel += 1
                            If iGroupLevel = 0 Then
                                sValues += "<ul>"
                            End If
                            sValues += "<li> <span style='color:black;font-weight: bold;' id='spnHeader' class='spnSubHeader'>" & dt.Rows(m)("CKG_NAME") & " </span>"
                        End If
                        ' Marks the row that starts a group so its question opens a nested list at
                        ' the check below.
                        dt.Rows(m)("sVisible") = True
                    End If
                    sgroupcode = dt.Rows(m)("CKG_CODE")
                End If

                ' End of Action
                If (Not IsDBNull(dt.Rows(m)("CD_CODE"))) Then
                    ' When sVisible is true, as set above for a group's first row, the question
                    ' list of the group is opened here.
                    If ((dt.Rows(m)("sVisible"))) Then
                        sValues += "<ul>"
                    End If
                    ' Each branch writes the same question markup; ckc_type matters only for the
                    ' placeholder substitution at the end of the row.
                    If Not IsDBNull(dt.Rows(m)("ckc_type")) Then
                        If dt.Rows(m)("ckc_type") = "O" Then
                            sValues += "<li><div class='divQuestion'>" & dt.Rows(m)("item") & " </div>"
                        ElseIf dt.Rows(m)("ckc_type") = "I" Then
                            sValues += "<li><div class='divQuestion'>" & dt.Rows(m)("item") & " </div>"
                        ElseIf dt.Rows(m)("ckc_type") = "B" Then
                            sValues += "<li><div class='divQuestion'>" & dt.Rows(m)("item") & " </div>"
                        Else
                            sValues += "<li><div class='divQuestion'>" & dt.Rows(m)("item") & " </div>"
                        End If
                    Else
                        sValues += "<li><div class='divQuestion'>" & dt.Rows(m)("item") & " </div>"

                    End If

                    ' T and M share the "txt" prefix, C uses "chk", R "rdo" and K "div"; the id is
                    ' written to data-id and to the ControlId column.
                    Select Case dt.Rows(m)("CONTROLTYPE").ToString()
                        Case "T"
                            sControlId = "txt" & dt.Rows(m)("CD_CODE")
                        Case "M"
                            sControlId = "txt" & dt.Rows(m)("CD_CODE")
                        Case "C"
                            sControlId = "chk" & dt.Rows(m)("CD_CODE")
                        Case "R"
                            sControlId = "rdo" & dt.Rows(m)("CD_CODE")
                        Case "K"
                            sControlId = "div" & dt.Rows(m)("CD_CODE")
                    End Select


                    ' data-type and data-id let client script find the answer control and know how
                    ' to read it.
                    sValues += "<div class='divAnswer' data-type='" & dt.Rows(m)("CONTROLTYPE").ToString() & "' data-id='" & sControlId & "' > "
                    sValues += "<input type='hidden' id='hdnChkItem' value='" & dt.Rows(m)("CD_CODE") & "' />"
                    ' The shown value comes from the saved ICC_VALUE, falling back to CKD_VALUES
                    ' and then to Answers.
                    If (Not IsDBNull(dt.Rows(m)("ICC_VALUE"))) Then
                        sValue = dt.Rows(m)("ICC_VALUE").ToString()

                    Else
                        If (Not IsDBNull(dt.Rows(m)("CKD_VALUES"))) Then
                            sValue = dt.Rows(m)("CKD_VALUES").ToString()
                        Else
                            sValue = dt.Rows(m)("Answers").ToString()
                        End If

                    End If

                    ' For radio and checkbox rows, the option text is split on commas and the
                    ' pieces are rejoined while the quote count is odd, e.g. `"Yes, mild",No`
                    ' splits into `"Yes`, ` mild"`, `No`; slot 0 is blanked (1 quote), slot 1
                    ' becomes `"Yes, mild"` (2 quotes), slot 2 is `No`, and blank slots are
                    ' skipped when rendering.
                    Select Case dt.Rows(m)("CONTROLTYPE").ToString()
                        Case "R", "C"
                            If (Not IsDBNull(dt.Rows(m)("CKD_VALUES"))) Then
                                sOption = dt.Rows(m)("CKD_VALUES").ToString().Split(",")
                            Else
                                sOption = dt.Rows(m)("Answers").ToString().Split(",")
                            End If
                            Actualans = ""
                            For x = 0 To sOption.Length - 1
                                Actualans += sOption(x)

                                iQuoteCount = Actualans.Split("""").Length - 1
                                If (iQuoteCount Mod 2 > 0) Then
                                    sOption(x) = ""
                                    Actualans += ","
                                Else
                                    ' Any `","` sequence in the rebuilt text is collapsed to a
                                    ' single comma before it is stored.
                                    sOption(x) = Actualans.Trim().Replace(""",""", ",")
                                    Actualans = ""
                                End If
                            Next


                            ' The saved answers get the same quote-aware split; an empty ICC_VALUE
                            ' gives a single empty entry, which matches no option.
                            sAnswers = dt.Rows(m)("ICC_VALUE").ToString().Split(",")
                            Actualans = ""
                            For n = 0 To sAnswers.Length - 1
                                Actualans += sAnswers(n)

                                iQuoteCount = Actualans.Split("""").Length - 1
                                If (iQuoteCount Mod 2 > 0) Then
                                    sAnswers(n) = ""
                                    Actualans += ","
                                Else
                                    sAnswers(n) = Actualans.Trim().Replace(""",""", ",")
                                    Actualans = ""
                                End If
                            Next
                    End Select

                    ' Text and multiline values are HTML-encoded into the control; for K the
                    ' stored value is placed inside an editable div as markup.
                    Select Case dt.Rows(m)("CONTROLTYPE").ToString()
                        Case "T"
                            sValues += "<input type='text' id='txt" & dt.Rows(m)("CD_CODE") & "' name='txt" & dt.Rows(m)("CD_CODE") & "' style='width:200px;' value='" & HttpUtility.HtmlEncode(sValue) & "' />"
                        Case "M"
                            sValues += "<textarea id='txt" & dt.Rows(m)("CD_CODE") & "' name='txt" & dt.Rows(m)("CD_CODE") & "'  style='width:90%'  rows='2'>" & HttpUtility.HtmlEncode(sValue) & "</textarea>"
                        Case "K"
                            sValues += "<div id='div" & dt.Rows(m)("CD_CODE") & "' name='txt" & dt.Rows(m)("CD_CODE") & "' class='divCkEditor' contenteditable='true' > " & sValue & "</div>"
                        Case "R"
                            ' Appending the index to each radio id gives every label its own
                            ' target; an option is checked only when it equals the whole saved
                            ' value after the `","` collapse, so at most one choice matches.
                            For i = 0 To sOption.Length - 1
                                If sOption(i) <> "" Then
                                    sValues += "<div><input type='radio' id='rdo" & dt.Rows(m)("CD_CODE") & i & "' name='rdo" & dt.Rows(m)("CD_CODE") & "' value='" & sOption(i) & "' "
                                    If sOption(i) = (dt.Rows(m)("ICC_VALUE").ToString().Replace(""",""", ",")) Then
                                        sValues += " checked='checked' "
                                    End If
                                    sValues += "/> <label for='rdo" & dt.Rows(m)("CD_CODE") & i & "'>" & sOption(i) & "</label></div>"
                                End If
                            Next
                            ' When CKD_OTHER is "Y", a hidden radio with the caption and a text
                            ' box of at most 50 characters holding CKD_OTHERVALUE are added.
                            If dt.Rows(m)("CKD_OTHER") = "Y" Then
                                sValues += "<div style='width:100%;'> <input type='radio' style='display:none;' id='rdo" & dt.Rows(m)("CD_CODE") & "Other' name='rdo" & dt.Rows(m)("CD_CODE") & "' />"
                                sValues += "<label for='rdo" & dt.Rows(m)("CD_CODE") & "Other'>" & dt.Rows(m)("CKD_OTHERCAPTION") & "</label> "
                                sValues += "<input type='text' id='txt" & dt.Rows(m)("CD_CODE") & "Other' value='" & HttpUtility.HtmlEncode(dt.Rows(m)("CKD_OTHERVALUE").ToString()) & "' maxlength='50'/> </div>"
                            End If
                        Case "C"
                            For k = 0 To sOption.Length - 1
                                If sOption(k) <> "" Then
                                    sValues += "<div><input type='checkbox' id='chk" & dt.Rows(m)("CD_CODE") & k & "' name='chk" & dt.Rows(m)("CD_CODE") & "' value='" & sOption(k) & "' />"
                                    sValues += "<label for='chk" & dt.Rows(m)("CD_CODE") & k & "'>" & sOption(k) & "</label></div>"
                                End If
                            Next
                            ' All checkboxes are written first; then, for each saved answer that
                            ' equals an option, a checked attribute is inserted just before that
                            ' box's id, e.g. CD_CODE 7 and option 1 search for "id='chk71'".
                            For l = 0 To sAnswers.Length - 1
                                For j = 0 To sOption.Length - 1
                                    If sOption(j) <> "" And sAnswers(l) <> "" And sAnswers(l) = sOption(j) Then
                                        sValues = sValues.Insert(sValues.IndexOf("id='chk" & dt.Rows(m)("CD_CODE") & j & "'"), " checked='checked' ")
                                    End If
                                Next
                            Next
                            If dt.Rows(m)("CKD_OTHER") = "Y" Then
                                sValues += "<div style='width:100%;'> <input type='checkbox' style='display:none;' id='chk" & dt.Rows(m)("CD_CODE") & "Other' name='chk" & dt.Rows(m)("CD_CODE") & "' />"
                                sValues += "<label for='chk" & dt.Rows(m)("CD_CODE") & "Other'>" & dt.Rows(m)("CKD_OTHERCAPTION") & "</label> "
                                sValues += "<input type='text' id='txt" & dt.Rows(m)("CD_CODE") & "Other' value='" & HttpUtility.HtmlEncode(dt.Rows(m)("CKD_OTHERVALUE").ToString()) & "' maxlength='50'/> </div>"
                            End If
                    End Select
                    sValues += "</div></li>"

                    ' The question list closes when the next row has a different CKG_CODE, or on
                    ' the last row, and a nested sub-group also closes its <li>.
                    If (m <> dt.Rows.Count - 1) Then
                        If dt.Rows(m)("CKG_CODE") <> dt.Rows(m + 1)("CKG_CODE") Then
                            sValues += "</ul>"
                            If iGroupLevel >= 0 Then
                                sValues += "</li>"
                            End If
                        End If
                    Else
                        sValues += "</ul>"
                        If iGroupLevel >= 0 Then
                            sValues += "</li>"
                        End If
                    End If

                End If

                ' Closes a list when rows with a parent group are followed by a row without one.
                If (m <> dt.Rows.Count - 1 AndAlso ((Not IsDBNull(dt.Rows(m)("CPARENT_GROUP"))) And IsDBNull(dt.Rows(m + 1)("CPARENT_GROUP")))) Then
                    sValues += "</ul>"
                End If
                If m <> dt.Rows.Count - 1 Then

                    ' A group's <li> closes when the next row starts another group that is not a
                    ' child of the current top group recorded in sParent_ID.
                    If dt.Rows(m)("CKG_CODE") <> dt.Rows(m + 1)("CKG_CODE") And Not sParent_ID = dt.Rows(m + 1)("CPARENT_GROUP").ToString() Then
                        sValues += "</li>"


                    End If
                Else

                    sValues += "</li>"
                End If

                ' The last row closes the outer list opened for the first row.
                If m = dt.Rows.Count - 1 Then
                    sValues += "</ul>"
                End If

                If Not IsDBNull(dt.Rows(m)("ckc_type")) Then
                    If dt.Rows(m)("ckc_type") = "O" Then
                        sValues = getCovertedData(sValues, dtPatient)
                        sValues = cleanCovertedData(sValues)
                    ElseIf dt.Rows(m)("ckc_type") = "I" Then
                        sValues = getCovertedDataIP(sValues, dtPatient)
                        sValues = cleanCovertedData(sValues)

                    ElseIf dt.Rows(m)("ckc_type") = "B" Then
                        If Request("OPIP") = "OP" Then
                            sValues = getCovertedData(sValues, dtPatient)
                            sValues = cleanCovertedData(sValues)
                        Else
                            sValues = getCovertedDataIP(sValues, dtPatient)
                            sValues = cleanCovertedData(sValues)

                        End If


                    End If
                End If

                ' [USERNAME] becomes the encoded session user name, and [Doctor Signature] becomes
                ' an image requested from AjaxRequest.aspx with the URL-encoded DoCode.
                sValues = sValues.Replace("[USERNAME]", HttpUtility.HtmlEncode(Session("UserName")))
                sValues = sValues.Replace("[Doctor Signature]", "<div><img SRC='AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & HttpUtility.UrlEncode(Request("DoCode")) & "'></div>")

                ' One output row is added per input row, including header-only rows whose CD_CODE
                ' is null.
                Dim dr As DataRow = dtQuestion.NewRow
                dr("sHtml") = sValues
                dr("CD_CODE") = dt.Rows(m)("CD_CODE")
                dr("ControlId") = sControlId
                dtQuestion.Rows.Add(dr)
            Next

            repChecklist.DataSource = dtQuestion
            repChecklist.DataBind()

            ' Stores the query-string serial as a number in ViewState under ICN_SLNO; Val makes
            ' non-numeric text 0.
            If Len(Request.QueryString("Serial")) > 0 Then
                ViewState("ICN_SLNO") = Val(Request.QueryString("Serial"))
            End If

            ' Runs after binding so the script finds the rendered answer controls.
            Me.RunScript("BindJavaScripts();", True)

        Catch ex As Exception
            ' Logs the method name, the message and the raw URL; the exception is not rethrown.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Page Unload
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload

    End Sub


End Class
