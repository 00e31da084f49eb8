Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds one HTML fragment for each row that DynBLL.LoadForm returns and binds these fragments
    ''' to repChecklist. The rows arrive in CKG_CODE groups. The method opens and closes
    ''' &lt;ul&gt;/&lt;li&gt; elements across iterations, so one row's fragment can close lists that
    ''' an earlier row opened. Any exception is written to the log file and is not rethrown.
    ''' </summary>
    Private Sub FillRepeater()

        ' iGrp counts the subgroup headers seen since the last level-1 group, and -1 means none
        ' yet. It decides whether a nested <ul> must be opened and whether an extra </li> is
        ' needed when a group ends.
        Dim iGrp As Integer = -1
        ' Holds the count of double quotes in the text merged so far. It is used when option lists
        ' are split on commas below.
        Dim iCnt As Integer = 0
        Dim dt As DataTable = New DataTable
        Dim _dynBLL As New DynBLL()
        Dim _dynDto As New DynDto()

        Dim dtnew As DataTable
        Dim dtPatient As DataTable
        dtnew = New DataTable
        dtPatient = New DataTable

        Dim strValue As String = ""
        Dim cntrlID As String = ""
        Dim _PatientBLL As New PatientBLL()
        Dim strPGrp As String
        Dim strHTML As String
        Dim strValOriginal As String
        Dim valArray() As String
        Dim strGrp As String
        Dim useArray() As String
        Try

            ' These three columns form the repeater's data source, with one row per form row.
            dtnew.Columns.Add("sHtml")
            dtnew.Columns.Add("CD_CODE")
            dtnew.Columns.Add("ControlId")

            ' With no page choices in rdolPage, nothing is bound and the method returns at once.
            If rdolPage.Items.Count = 0 Then
                Exit Sub
            Else
                _dynDto.PatientNo = hdnPatientNo.Value.Trim()
                _dynDto.IpNo = Request.QueryString("IPNO")
                _dynDto.VistSlno = Request.QueryString("VisitNo")

                _dynDto.PageNo = rdolPage.SelectedValue
                _dynDto.TbSlno = Request.QueryString("tbSlno")


                ' A serial stored in ViewState by an earlier request takes priority over the query
                ' string. Val turns missing or non-numeric text into 0, so a request without
                ' Serial gives IncSlno 0.
                If Len(ViewState("ICN_SLNO")) > 0 Then
                    _dynDto.IncSlno = CInt(Val(ViewState("ICN_SLNO")))
                Else
                    _dynDto.IncSlno = CInt(Val(Request.QueryString("Serial")))
                End If


                _dynDto.FormCode = Request.QueryString("FormCode")

                ' When IPNO is present, the patient is loaded together with that admission.
                ' Otherwise type is "", so the admission columns come back Null. GetPatientById
                ' does not read the DoCode argument.
                If Len(Request("IPNO")) > 0 Then
                    dtPatient = _PatientBLL.GetPatientById(_dynDto.PatientNo, "IP", _dynDto.IpNo, IIf(Request("VisitNo") <> "", Request("VisitNo"), ""), Request("DoCode"))
                Else

                    dtPatient = _PatientBLL.GetPatientById(_dynDto.PatientNo, "", "", IIf(Request("VisitNo") <> "", Request("VisitNo"), ""), Request("DoCode"))
                End If

                ' The Conn value is passed to LoadForm when given, and an empty string otherwise.
                If Len(Request("Conn")) > 0 Then
                    dt = _dynBLL.LoadForm(_dynDto, Request("Conn"))
                Else
                    dt = _dynBLL.LoadForm(_dynDto, "")
                End If


                ' Only the first row is read for form-level data. A non-empty PT_NO hides Save and
                ' shows Preview. CKL_NAME becomes the title. A non-Null ICD_ENTDATE fills txtDate
                ' as dd/MM/yyyy hh:mm:ss tt.
                If dt.Rows.Count > 0 Then
                    If dt.Rows(0)("PT_NO").ToString() <> "" Then
                        btnSave.Visible = False
                        btnPreview.Visible = True
                    End If
                    lblReportTitle.InnerText = dt.Rows(0)("CKL_NAME")
                    If IsDBNull(dt.Rows(0)("ICD_ENTDATE")) = False Then

                        txtDate.Value = _genFun.GetDateString(dt.Rows(0)("ICD_ENTDATE"), "dd/MM/yyyy hh:mm:ss tt")
                    End If
                    ' The title is compared after trimming and upper-casing. For this one form,
                    ' client scripts hide the header spans and the patient-information table's
                    ' container, blank the parent dialog's title, and shrink its title bar.
                    If Len(Trim(lblReportTitle.InnerText)) > 0 AndAlso UCase(Trim(lblReportTitle.InnerText)) = "BLOOD BANK MONTHLY INPUTS" Then
                        _genFun.RunScript(Me, "$('.spnHSeperator').css('display','none');", True)
                        _genFun.RunScript(Me, "$('#spnHeader').css('display','none');", True)
                        _genFun.RunScript(Me, "$('.tblFormInner').parent().parent().css('display','none');", True)
                        _genFun.RunScript(Me, "window.parent.$('#CallingPageDiv').dialog('option', 'title', ' ');", True)
                        _genFun.RunScript(Me, " window.parent.$('.ui-dialog-titlebar').show();", True)
                        _genFun.RunScript(Me, " window.parent.$('.ui-dialog-titlebar').css({ 'height': '15px' });", True)
                    End If

                End If
                btnSave.Visible = True
                ' The column is made writable because sVisible is set below on rows that start a
                ' new group.
                dt.Columns("sVisible").ReadOnly = False
                For i As Integer = 0 To dt.Rows.Count - 1

                    ' The first row opens the outermost list, which the "Final ul" on the last row
                    ' closes.
                    If i = 0 Then

                        strHTML = "<ul>"
                    Else
                        strHTML = ""
                    End If

                    ' A header is written only when CKG_CODE differs from the previous row's group
                    ' (strGrp). A level-1 group resets iGrp and is remembered in strPGrp. Deeper
                    ' groups open a nested <ul> only for the first subgroup. Example: A (level 1),
                    ' B (level 2), C (level 2). A sets iGrp to -1. B sets it to 0 and opens <ul>.
                    ' C sets it to 1 and opens nothing.
                    If Not dt.Rows(i)("CKG_CODE").ToString() = "" Then
                        If Not strGrp = dt.Rows(i)("CKG_CODE") Then

                            If dt.Rows(i)("LEVEL") = 1 Then

                                iGrp = -1
                                strPGrp = dt.Rows(i)("CKG_CODE")
                                strHTML &= "<li> <span style='font-weight:bold;' id='spnHeader'>" & dt.Rows(i)("CKG_NAME") & " </span>"
                            Else
                                iGrp = iGrp + 1
                                If (iGrp = 0) Then
                                    strHTML &= "<ul>"
                                End If

                                strHTML &= "<li> <span style='color:black;font-weight: bold;' id='spnHeader' class='spnSubHeader'>" & dt.Rows(i)("CKG_NAME") & " </span>"
                            End If
                            ' This flags the first row of a new group, so that an extra <ul> wraps
                            ' that group's items below.
                            dt.Rows(i)("sVisible") = True

                        End If
                        strGrp = dt.Rows(i)("CKG_CODE")
                    End If

                    ' Rows with a Null CD_CODE contribute only group markup and no question or
                    ' answer.
                    If Not IsDBNull(dt.Rows(i)("CD_CODE")) Then

                        If dt.Rows(i)("sVisible") Then
                            strHTML &= "<ul>"
                        End If
                        ' Every ckc_type branch writes the same question div. ckc_type matters
                        ' only later, when placeholders are replaced.
                        If Not IsDBNull(dt.Rows(i)("ckc_type")) Then
                            If dt.Rows(i)("ckc_type") = "O" Then
                                strHTML &= "<li><div class='divQuestion'>" & dt.Rows(i)("item") & " </div>"
                            ElseIf dt.Rows(i)("ckc_type") = "I" Then
                                strHTML &= "<li><div class='divQuestion'>" & dt.Rows(i)("item") & " </div>"
                            ElseIf dt.Rows(i)("ckc_type") = "B" Then
                                strHTML &= "<li><div class='divQuestion'>" & dt.Rows(i)("item") & " </div>"
                            Else
                                strHTML &= "<li><div class='divQuestion'>" & dt.Rows(i)("item") & " </div>"
                            End If
                        Else
                            strHTML &= "<li><div class='divQuestion'>" & dt.Rows(i)("item") & " </div>"
                        End If
                        ' The prefix depends on the control type: txt for T and M, chk for C, rdo
                        ' for R, div for K. For L or any other type, cntrlID keeps the value from
                        ' the previous item row, or "" on the first.
                        Select Case dt.Rows(i)("CONTROLTYPE").ToString()
                            ' ControlTypes: T = Textbox, C = CheckBox, M = Multiline, L = Label, R = Radio, K=RichEditor 
                            Case "T"
                                cntrlID = "txt" & dt.Rows(i)("CD_CODE")
                            Case "M"
                                cntrlID = "txt" & dt.Rows(i)("CD_CODE")
                            Case "C"
                                cntrlID = "chk" & dt.Rows(i)("CD_CODE")
                            Case "R"
                                cntrlID = "rdo" & dt.Rows(i)("CD_CODE")
                            Case "K"
                                cntrlID = "div" & dt.Rows(i)("CD_CODE")
                        End Select

                        ' The answer div carries the control type and control id as data
                        ' attributes, plus a hidden input holding CD_CODE.
                        strHTML &= "<div class='divAnswer' data-type='" & dt.Rows(i)("CONTROLTYPE").ToString() &
                        "' data-id='" & cntrlID & "' > <input type='hidden' id='hdnChkItem' value='" & dt.Rows(i)("CD_CODE") & "' />"

                        ' The value shown is chosen in this order: the saved ICC_VALUE, then the
                        ' CKD_VALUES default, then Answers.
                        If (Not dt.Rows(i)("ICC_VALUE") Is DBNull.Value) Then
                            strValue = dt.Rows(i)("ICC_VALUE").ToString()
                        ElseIf (Not dt.Rows(i)("CKD_VALUES") Is DBNull.Value) Then
                            strValue = dt.Rows(i)("CKD_VALUES").ToString()
                        Else
                            strValue = dt.Rows(i)("Answers").ToString()
                        End If

                        ' Options are split on commas and then merged again so that a comma inside
                        ' double quotes stays inside its option. Example: "a,b",c first splits
                        ' into "a / b" / c. After "a there is one quote (odd), so that slot is
                        ' blanked and a comma is appended. After b" the text "a,b" has two quotes
                        ' (even), so it fills slot 1. c fills slot 2. Result: ["", "a,b" with its
                        ' quotes, "c"].
                        Select Case dt.Rows(i)("CONTROLTYPE").ToString()
                            ' ControlTypes: T = Textbox, C = CheckBox, M = Multiline, L = Label, R = Radio, K=RichEditor 
                            Case "R", "C"
                                If (Not dt.Rows(i)("CKD_VALUES") Is DBNull.Value) Then
                                    valArray = dt.Rows(i)("CKD_VALUES").ToString().Split(","c)
                                Else
                                    valArray = dt.Rows(i)("Answers").ToString().Split(","c)
                                End If

                                strValOriginal = ""
                                For j As Integer = 0 To valArray.Length - 1
                                    strValOriginal += valArray(j)


                                    iCnt = strValOriginal.Split(ControlChars.Quote).Length() - 1
                                    If iCnt Mod 2 > 0 Then
                                        valArray(j) = ""
                                        strValOriginal += ","
                                    Else
                                        valArray(j) = strValOriginal.Trim().Replace("""" + "," + """", ",")
                                        strValOriginal = ""
                                    End If
                                Next


                                ' The same merge is applied to the saved ICC_VALUE to give
                                ' useArray, the chosen checkbox options. A Null ICC_VALUE yields
                                ' one empty element, which matches nothing.
                                useArray = dt.Rows(i)("ICC_VALUE").ToString().Split(","c)
                                strValOriginal = ""

                                For j As Integer = 0 To useArray.Length - 1
                                    strValOriginal += useArray(j)

                                    iCnt = strValOriginal.Split(ControlChars.Quote).Length() - 1
                                    If iCnt Mod 2 > 0 Then
                                        useArray(j) = ""
                                        strValOriginal += ","
                                    Else
                                        useArray(j) = strValOriginal.Trim().Replace("""" + "," + """", ",")
                                        strValOriginal = ""
                                    End If
                                Next

                        End Select

                        Select Case dt.Rows(i)("CONTROLTYPE").ToString()
                            ' ControlTypes: T = Textbox, C = CheckBox, M = Multiline, L = Label, R = Radio, K=RichEditor 
                            Case "T"
                                ' T and M HTML-encode the value. K places strValue as markup
                                ' inside the editable div.
                                strHTML &= "<input type='text' id='txt" & dt.Rows(i)("CD_CODE") & "' name='txt" & dt.Rows(i)("CD_CODE") & "' style='width:200px;' value='" & System.Web.HttpUtility.HtmlEncode(strValue) & "' />"
                            Case "M"
                                strHTML &= "<textarea id='txt" & dt.Rows(i)("CD_CODE") & "' name='txt" & dt.Rows(i)("CD_CODE") & "'  style='width:90%'  rows='2'>" & System.Web.HttpUtility.HtmlEncode(strValue) & "</textarea>"
                            Case "K"
                                strHTML &= "<div id='div" & dt.Rows(i)("CD_CODE") & "' name='txt" & dt.Rows(i)("CD_CODE") & "' class='divCkEditor' contenteditable='true' > " & strValue & "</div>"
                            ' Each non-empty option becomes a radio with id rdo<CD_CODE><index>.
                            ' All of them share one name, so only one can be selected. Blanked
                            ' slots leave gaps in the index, as with 1 and 2 in the example above.
                            ' An option is checked when it equals ICC_VALUE after the same
                            ' quote-comma-quote rewrite.
                            Case "R"
                                Dim j As Integer = 0
                                For j = 0 To valArray.Length() - 1
                                    If (valArray(j) <> "") Then
                                        strHTML &= "<div><input type='radio' id='rdo" & dt.Rows(i)("CD_CODE") & j & "' name='rdo" & dt.Rows(i)("CD_CODE") & "' value='" & valArray(j) & "' "
                                        If (valArray(j) = dt.Rows(i)("ICC_VALUE").ToString().Replace("""" + "," + """", ",")) Then strHTML &= " checked='checked' "

                                        strHTML &= "/> <label for='rdo" & dt.Rows(i)("CD_CODE") & j & "'>" & valArray(j) & "</label></div>"
                                    End If

                                Next
                                ' CKD_OTHER "Y" adds a hidden radio in the same name group. It
                                ' also adds a free-text box txt<CD_CODE>Other, prefilled with the
                                ' encoded CKD_OTHERVALUE and capped at 50 characters.
                                If dt.Rows(i)("CKD_OTHER") = "Y" Then

                                    strHTML &= "<div style='width:100%;'> <input type='radio' style='display:none;' id='rdo" & dt.Rows(i)("CD_CODE") & "Other' name='rdo" & dt.Rows(i)("CD_CODE") & "' />"
                                    strHTML &= "<label for='rdo" & dt.Rows(i)("CD_CODE") & "Other'>" & dt.Rows(i)("CKD_OTHERCAPTION") & "</label> "
                                    strHTML &= "<input type='text' id='txt" & dt.Rows(i)("CD_CODE") & "Other' value='" & System.Web.HttpUtility.HtmlEncode(dt.Rows(i)("CKD_OTHERVALUE").ToString()) & "' maxlength='50'/> </div>"
                                End If

                            ' All checkbox options are written first. Then every saved selection
                            ' is compared with every option, and on a match, checked='checked' is
                            ' inserted just before that option's id in the accumulated HTML. The
                            ' closing quote in the searched text keeps chkX1 from matching inside
                            ' chkX12.
                            Case "C"
                                Dim j As Integer = 0
                                For j = 0 To valArray.Length() - 1
                                    If (valArray(j) <> "") Then
                                        strHTML &= "<div><input type='checkbox' id='chk" & dt.Rows(i)("CD_CODE") & j & "' name='chk" & dt.Rows(i)("CD_CODE") & "' value='" & valArray(j) & "' />"
                                        strHTML &= "<label for='chk" & dt.Rows(i)("CD_CODE") & j & "'>" & valArray(j) & "</label></div>"
                                    End If
                                Next
                                Dim k As Integer = 0

                                For k = 0 To useArray.Length() - 1
                                    For j = 0 To valArray.Length() - 1

                                        If Not valArray(j) = "" And Not useArray(k) = "" Then
                                            If useArray(k) = valArray(j) Then
                                                strHTML = strHTML.Insert(strHTML.IndexOf("id='chk" & dt.Rows(i)("CD_CODE") & j & "'"), " checked='checked' ")
                                            End If
                                        End If
                                    Next
                                Next
                                If dt.Rows(i)("CKD_OTHER") = "Y" Then
                                    strHTML &= "<div style='width:100%;'> <input type='checkbox' style='display:none;' id='chk" & dt.Rows(i)("CD_CODE") & "Other' name='chk" & dt.Rows(i)("CD_CODE") & "' />"
                                    strHTML &= "<label for='chk" & dt.Rows(i)("CD_CODE") & "Other'>" & dt.Rows(i)("CKD_OTHERCAPTION") & "</label> "
                                    strHTML &= "<input type='text' id='txt" & dt.Rows(i)("CD_CODE") & "Other' value='" & System.Web.HttpUtility.HtmlEncode(dt.Rows(i)("CKD_OTHERVALUE").ToString()) & "' maxlength='50'/> </div>"
                                End If

                        End Select

                        ' Closes the answer div and the item's <li>.
                        strHTML &= "</div></li>"

                        ' When the next row has a different CKG_CODE, or this is the last row, the
                        ' group's item list is closed. An extra </li> is added when inside a
                        ' subgroup (iGrp >= 0).
                        If i <> dt.Rows.Count - 1 Then
                            If dt.Rows(i)("CKG_CODE") <> dt.Rows(i + 1)("CKG_CODE") Then
                                strHTML &= "</ul>"
                                If iGrp >= 0 Then
                                    strHTML &= "</li>"
                                End If
                            End If
                        Else
                            strHTML &= "</ul>"
                            If iGrp >= 0 Then
                                strHTML &= "</li>"
                            End If
                        End If

                    End If

                    ' Leaving a set of child groups, where this row has CPARENT_GROUP and the next
                    ' row has none, closes one more list.
                    If i <> dt.Rows.Count - 1 AndAlso (Not IsDBNull(dt.Rows(i)("CPARENT_GROUP")) And IsDBNull(dt.Rows(i + 1)("CPARENT_GROUP"))) Then
                        strHTML &= "</ul>"

                    End If
                    ' The group's <li> is closed when the next group differs and its parent is not
                    ' the current level-1 group strPGrp. It is always closed on the last row.
                    If (i <> (dt.Rows.Count - 1)) Then
                        If (dt.Rows(i)("CKG_CODE") <> dt.Rows(i + 1)("CKG_CODE") And Not strPGrp = dt.Rows(i + 1)("CPARENT_GROUP").ToString()) Then
                            strHTML &= "</li>"
                        End If
                    Else
                        strHTML &= "</li>"
                    End If
                    If i = dt.Rows.Count - 1 Then strHTML &= "</ul>" 'Final ul

                    If Not IsDBNull(dt.Rows(i)("ckc_type")) Then
                        If dt.Rows(i)("ckc_type") = "O" Then
                            strHTML = getCovertedData(strHTML, dtPatient)
                            strHTML = cleanCovertedData(strHTML)
                        ElseIf dt.Rows(i)("ckc_type") = "I" Then
                            strHTML = getCovertedDataIP(strHTML, dtPatient)
                            strHTML = cleanCovertedData(strHTML)
                        ElseIf dt.Rows(i)("ckc_type") = "B" Then
                            If Request("OPIP") = "OP" Then
                                strHTML = getCovertedData(strHTML, dtPatient)
                                strHTML = cleanCovertedData(strHTML)
                            Else
                                strHTML = getCovertedDataIP(strHTML, dtPatient)
                                strHTML = cleanCovertedData(strHTML)
                            End If

                        End If
                    End If
                    ' This runs for every row whatever its ckc_type. The signature image URL
                    ' carries DoCode URL-encoded and then attribute-encoded.
                    strHTML = strHTML.Replace("[USERNAME]", HttpUtility.HtmlEncode(Session("UserName")))

                    strHTML = strHTML.Replace("[Doctor Signature]", "<div><img SRC='AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.UrlEncode(Request("DoCode"))) & "'></div>")
                    ' Each fragment is stored with its CD_CODE and with cntrlID as ControlId.
                    Dim dr As DataRow = dtnew.NewRow
                    dr("sHtml") = strHTML
                    dr("CD_CODE") = dt.Rows(i)("CD_CODE")
                    dr("ControlId") = cntrlID
                    dtnew.Rows.Add(dr)


                Next
            End If
            repChecklist.DataSource = dtnew
            repChecklist.DataBind()
            ' Saving the serial lets postbacks without Serial in the URL reuse it, as read earlier
            ' in this method.
            If Len(Request.QueryString("Serial")) > 0 Then
                ViewState("ICN_SLNO") = Val(Request.QueryString("Serial"))
            End If

            ' Opening with CallFrom=Print brings up the browser's print dialog once the window has
            ' loaded.
            If Request("CallFrom") = "Print" Then
                RunScript(" $(window).load(function () { window.print(); });", True)
            End If


        Catch ex As Exception
            ' The log entry records the method name, the message and the raw URL.
            Me._genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl _
                                 , ex, "", "")
        End Try
    End Sub

End Class
