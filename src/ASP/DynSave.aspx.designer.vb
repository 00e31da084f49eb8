Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class dynsave_aspx
        Inherits Global.ChecklistSave

        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/DynSave.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/DynSave.aspx"
                dependencies(1) = "~/DynSave.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlTitle
            Dim pageTitle As New HtmlTitle()
            Dim parser As IParserAccessor = pageTitle
            parser.AddParsedSubObject(New LiteralControl("Dynamic Report"))
            Return pageTitle
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlMeta
            Dim meta As New HtmlMeta()
            CType(meta, IAttributeAccessor).SetAttribute("http-equiv", "Content-Type")
            meta.Content = "text/html; charset=utf-8"
            Return meta
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "css/EMRStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "css/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As New HtmlLink()
            CType(link, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            link.Href = "CSS/wColorPicker.min.css"
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlLink
            Dim link As New HtmlLink()
            CType(link, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            link.Href = "CSS/wPaint.min.css"
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "CSS/jquery.datetimepicker.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "css/StyleForms.css"
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim pageTitle As HtmlTitle = __BuildControl__control2()
            Dim meta As HtmlMeta
            Dim emrStyleLink, patientRecordLink, jqueryUiLink, colorPickerLink, paintLink, dateTimePickerLink, formsLink As HtmlLink
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(pageTitle)
            meta = __BuildControl__control3()
            parser.AddParsedSubObject(meta)
            emrStyleLink = __BuildControl__control4()
            parser.AddParsedSubObject(emrStyleLink)
            patientRecordLink = __BuildControl__control5()
            parser.AddParsedSubObject(patientRecordLink)
            jqueryUiLink = __BuildControl__control6()
            parser.AddParsedSubObject(jqueryUiLink)
            colorPickerLink = __BuildControl__control7()
            parser.AddParsedSubObject(colorPickerLink)
            paintLink = __BuildControl__control8()
            parser.AddParsedSubObject(paintLink)
            dateTimePickerLink = __BuildControl__control9()
            parser.AddParsedSubObject(dateTimePickerLink)
            formsLink = __BuildControl__control10()
            parser.AddParsedSubObject(formsLink)
            head.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderHead1))
            Return head
        End Function

        Private Sub __RenderHead1(__w As HtmlTextWriter, parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            parameterContainer.Controls(4).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 0, 362, True)
            parameterContainer.Controls(5).RenderControl(__w)
            __w.Write(vbCrLf & "    <script type=""text/javascript"" src=""jqueryui/js/wColorPicker.min.js""></script>" & vbCrLf & "    ")
            parameterContainer.Controls(6).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 362, 696, True)
            parameterContainer.Controls(7).RenderControl(__w)
            parameterContainer.Controls(8).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 1058, 8750, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            __w.Write("';" & vbCrLf & "            sUsName = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserName"), CultureInfo.CurrentCulture)))
            __w.Write("';" & vbCrLf & "            sRealUsName = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserRealName"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 9808, 472, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Callfrom")))
            Me.WriteUTF8ResourceString(__w, 10280, 1382, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Cmodule")))
            __w.Write("' == ""NS"") {" & vbCrLf & "                $('.hideVerify,.hideRemarks').hide();" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Callfrom")))
            Me.WriteUTF8ResourceString(__w, 11662, 4367, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 16029, 410, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 16439, 357, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 16796, 631, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 17427, 404, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 17831, 3331, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FormCode")))
            __w.Write("' + ""_"";" & vbCrLf & "                var FormId = """"; //'")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FormCode")))
            __w.Write("' + ""_"";" & vbCrLf & "                paramData.name = $(""#lblReportTitle"").text().replace("" "", """");" & vbCrLf & "                paramData.vscslno = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("';" & vbCrLf & "                paramData.ckcode = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FormCode")))
            __w.Write("';" & vbCrLf & "                paramData.ipno = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ipno")))
            __w.Write("';" & vbCrLf & "                paramData.ptno = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Pt_No")))
            __w.Write("';" & vbCrLf & "                paramData.docode = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("';" & vbCrLf & "                paramData.OPIP = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("OPIP")))
            Me.WriteUTF8ResourceString(__w, 21162, 8661, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 29823, 476, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 30299, 501, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"), CultureInfo.CurrentCulture)))
            Me.WriteUTF8ResourceString(__w, 30800, 1053, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("OPIP")))
            __w.Write("' == ""OP"") {" & vbCrLf & "                ipOpNo = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("';" & vbCrLf & "            }" & vbCrLf & "            else {" & vbCrLf & "                ipOpNo = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
            __w.Write("';" & vbCrLf & "            }" & vbCrLf & "            var paramData = {};" & vbCrLf & "            paramData.ckCode = ckCode;" & vbCrLf & "            paramData.ipOpNo = ipOpNo;" & vbCrLf & "            paramData.OPIP = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("OPIP")))
            Me.WriteUTF8ResourceString(__w, 31853, 1400, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlScriptManager1() As ScriptManager
            Dim manager As New ScriptManager()
            ScriptManager1 = manager
            manager.ID = "ScriptManager1"
            Return manager
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control11(__ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <div class=""divLoadStatus"">" & vbCrLf & "                    Processing.. Please Wait...</div>" & vbCrLf & "            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdateProgress1() As UpdateProgress
            Dim progress As New UpdateProgress()
            UpdateProgress1 = progress
            progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control11))
            progress.ID = "UpdateProgress1"
            Return progress
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnFieldid() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnFieldid = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnFieldid"
            Return hidden
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnIcnslno() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnIcnslno = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnIcnslno"
            hidden.Value = "0"
            Return hidden
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblReportTitle() As HtmlGenericControl
            Dim label As New HtmlGenericControl("label")
            lblReportTitle = label
            label.ID = "lblReportTitle"
            CType(label, IAttributeAccessor).SetAttribute("style", "width: 730px;")
            Dim parser As IParserAccessor = label
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        Initial Assessment"))
            Return label
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control13(__ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(33253, 901, True))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(3, 2)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                                    <tr class=""RowIpCheckListLog"">" & vbCrLf & "                                                        <td style=""font-size: 100%; width: 50%"">" & vbCrLf & "                                                            ")
            literal.SetStaticString(1, vbCrLf & "                                                        </td>" & vbCrLf & "                                                        <td style=""font-size: 100%; width: 50%"">" & vbCrLf & "                                                            ")
            literal.SetStaticString(2, vbCrLf & "                                                        </td>" & vbCrLf & "                                                        <td style=""width: 10%"">" & vbCrLf & "                                                            ")
            AddHandler literal.DataBinding, AddressOf __DataBind__control15
            Return literal
        End Function

        Public Sub __DataBind__control15(sender As Object, e As EventArgs)
            Dim container As RepeaterItem
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(literal.BindingContainer, RepeaterItem)
            literal.SetDataBoundString(0, HttpUtility.HtmlEncode(Convert.ToString(Me.Eval("UserName"), CultureInfo.CurrentCulture)))
            literal.SetDataBoundString(1, Convert.ToString(Me.Eval("LogDateTime"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control16() As ImageButton
            Dim viewButton As New ImageButton()
            viewButton.TemplateControl = Me
            viewButton.ApplyStyleSheetSkin(Me)
            viewButton.ID = "btView"
            viewButton.CommandName = "ViewLog"
            viewButton.ImageUrl = "Img/AddToList.png"
            viewButton.CssClass = "btLogViewVisible NewButton"
            CType(viewButton, IAttributeAccessor).SetAttribute("title", "Open Log")
            AddHandler viewButton.DataBinding, AddressOf __DataBinding__control16
            Return viewButton
        End Function

        Public Sub __DataBinding__control16(sender As Object, e As EventArgs)
            Dim container As RepeaterItem
            Dim viewButton As ImageButton = CType(sender, ImageButton)
            container = CType(viewButton.BindingContainer, RepeaterItem)
            viewButton.CommandArgument = Convert.ToString(Me.Eval("LogDateTime"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control14(__ctrl As Control)
            Dim literal As DataBoundLiteralControl = __BuildControl__control15()
            Dim viewButton As ImageButton
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(literal)
            viewButton = __BuildControl__control16()
            parser.AddParsedSubObject(viewButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                            " & vbCrLf & "                                                        </td>" & vbCrLf & "                                                    </tr>" & vbCrLf & "                                                "))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control17(__ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                    </table>" & vbCrLf & "                                                "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlrptrIpCheckListLog() As Repeater
            Dim logRepeater As New Repeater()
            rptrIpCheckListLog = logRepeater
            logRepeater.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control13))
            logRepeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control14))
            logRepeater.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control17))
            logRepeater.ID = "rptrIpCheckListLog"
            Return logRepeater
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblPatientName() As Label
            Dim nameLabel As New Label()
            lblPatientName = nameLabel
            nameLabel.ApplyStyleSheetSkin(Me)
            nameLabel.ID = "lblPatientName"
            CType(nameLabel, IAttributeAccessor).SetAttribute("Style", "font-weight: bold;")
            Return nameLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblPatientNo() As Label
            Dim numberLabel As New Label()
            lblPatientNo = numberLabel
            numberLabel.ApplyStyleSheetSkin(Me)
            numberLabel.ID = "lblPatientNo"
            Return numberLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnPatientNo() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnPatientNo = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnPatientNo"
            Return hidden
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblSex() As Label
            Dim sexLabel As New Label()
            lblSex = sexLabel
            sexLabel.ApplyStyleSheetSkin(Me)
            sexLabel.ID = "lblSex"
            Return sexLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblAge() As Label
            Dim ageLabel As New Label()
            lblAge = ageLabel
            ageLabel.ApplyStyleSheetSkin(Me)
            ageLabel.ID = "lblAge"
            Return ageLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblRoom() As Label
            Dim roomLabel As New Label()
            lblRoom = roomLabel
            roomLabel.ApplyStyleSheetSkin(Me)
            roomLabel.ID = "lblRoom"
            Return roomLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtDate() As HtmlInputText
            Dim dateText As New HtmlInputText()
            txtDate = dateText
            CType(dateText, IAttributeAccessor).SetAttribute("type", "text")
            dateText.ID = "txtDate"
            CType(dateText, IAttributeAccessor).SetAttribute("readonly", "")
            CType(dateText, IAttributeAccessor).SetAttribute("style", "width: 142px")
            Return dateText
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlrdolPage() As RadioButtonList
            Dim pageList As New RadioButtonList()
            rdolPage = pageList
            pageList.ApplyStyleSheetSkin(Me)
            pageList.ID = "rdolPage"
            pageList.AutoPostBack = True
            pageList.RepeatDirection = RepeatDirection.Horizontal
            pageList.CssClass = "tblPage"
            Return pageList
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control18(__ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control20() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                ")
            literal.SetStaticString(1, vbCrLf & "                                " & vbCrLf & "                                ")
            AddHandler literal.DataBinding, AddressOf __DataBind__control20
            Return literal
        End Function

        Public Sub __DataBind__control20(sender As Object, e As EventArgs)
            Dim container As RepeaterItem
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(literal.BindingContainer, RepeaterItem)
            literal.SetDataBoundString(0, Convert.ToString(Me.Eval("shtml"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control21() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnId"
            AddHandler hidden.DataBinding, AddressOf __DataBinding__control21
            Return hidden
        End Function

        Public Sub __DataBinding__control21(sender As Object, e As EventArgs)
            Dim container As RepeaterItem
            Dim hidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(hidden.BindingContainer, RepeaterItem)
            hidden.Value = Convert.ToString(Me.Eval("CD_CODE"), CultureInfo.CurrentCulture)
            CType(hidden, IAttributeAccessor).SetAttribute("data-id", Convert.ToString(Me.Eval("ControlId"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control22() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnValue"
            AddHandler hidden.DataBinding, AddressOf __DataBinding__control22
            Return hidden
        End Function

        Public Sub __DataBinding__control22(sender As Object, e As EventArgs)
            Dim container As RepeaterItem
            Dim hidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(hidden.BindingContainer, RepeaterItem)
            hidden.Value = Convert.ToString(Me.Eval("CD_CODE"), CultureInfo.CurrentCulture)
            CType(hidden, IAttributeAccessor).SetAttribute("data-id", Convert.ToString(Me.Eval("ControlId"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control23() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnOther"
            AddHandler hidden.DataBinding, AddressOf __DataBinding__control23
            Return hidden
        End Function

        Public Sub __DataBinding__control23(sender As Object, e As EventArgs)
            Dim container As RepeaterItem
            Dim hidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(hidden.BindingContainer, RepeaterItem)
            hidden.Value = Convert.ToString(Me.Eval("CD_CODE"), CultureInfo.CurrentCulture)
            CType(hidden, IAttributeAccessor).SetAttribute("data-id", Convert.ToString(Me.Eval("ControlId"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control19(__ctrl As Control)
            Dim literal As DataBoundLiteralControl = __BuildControl__control20()
            Dim idHidden, valueHidden, otherHidden As HtmlInputHidden
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(literal)
            idHidden = __BuildControl__control21()
            parser.AddParsedSubObject(idHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                "))
            valueHidden = __BuildControl__control22()
            parser.AddParsedSubObject(valueHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                "))
            otherHidden = __BuildControl__control23()
            parser.AddParsedSubObject(otherHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlrepChecklist() As Repeater
            Dim checklistRepeater As New Repeater()
            repChecklist = checklistRepeater
            checklistRepeater.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control18))
            checklistRepeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control19))
            checklistRepeater.ID = "repChecklist"
            Return checklistRepeater
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbluser() As HtmlGenericControl
            Dim userLabel As New HtmlGenericControl("label")
            lbluser = userLabel
            userLabel.ID = "lbluser"
            Dim parser As IParserAccessor = userLabel
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            Return userLabel
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control24(__ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            <div class=""divLoadStatus1"">" & vbCrLf & "                                                Processing.. Please Wait...</div>" & vbCrLf & "                                        "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdateProgress2() As UpdateProgress
            Dim progress As New UpdateProgress()
            UpdateProgress2 = progress
            progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control24))
            progress.ID = "UpdateProgress2"
            Return progress
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnSave() As Button
            Dim saveButton As New Button()
            btnSave = saveButton
            saveButton.ApplyStyleSheetSkin(Me)
            saveButton.ID = "btnSave"
            saveButton.Text = "Save"
            saveButton.ToolTip = "Save"
            saveButton.CssClass = "btnNormal"
            Return saveButton
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnPreview() As Button
            Dim previewButton As New Button()
            btnPreview = previewButton
            previewButton.ApplyStyleSheetSkin(Me)
            previewButton.ID = "btnPreview"
            previewButton.Text = "Preview"
            previewButton.ToolTip = "Preview"
            CType(previewButton, IAttributeAccessor).SetAttribute("Style", "display: none")
            previewButton.CssClass = "btnNormal"
            Return previewButton
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnDyn() As Button
            Dim dynButton As New Button()
            btnDyn = dynButton
            dynButton.ApplyStyleSheetSkin(Me)
            dynButton.ID = "btnDyn"
            dynButton.Text = "Dyn"
            dynButton.ToolTip = "Dyn"
            CType(dynButton, IAttributeAccessor).SetAttribute("Style", "display: none")
            dynButton.CssClass = "btnNormal"
            Return dynButton
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnClose() As Button
            Dim closeButton As New Button()
            btnClose = closeButton
            closeButton.ApplyStyleSheetSkin(Me)
            closeButton.ID = "btnClose"
            closeButton.Text = "Close"
            closeButton.ToolTip = "Close"
            CType(closeButton, IAttributeAccessor).SetAttribute("Style", "display: none")
            closeButton.CssClass = "btnNormal"
            closeButton.UseSubmitBehavior = False
            Return closeButton
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivEntryForm() As HtmlGenericControl
            Dim entryDiv As New HtmlGenericControl("div")
            divEntryForm = entryDiv
            entryDiv.TemplateControl = Me
            entryDiv.ID = "divEntryForm"
            CType(entryDiv, IAttributeAccessor).SetAttribute("class", "divReportForm")
            CType(entryDiv, IAttributeAccessor).SetAttribute("style", "width: 100%;")
            Dim fieldIdHidden As HtmlInputHidden
            Dim roomLabel As Label
            Dim dateText As HtmlInputText
            Dim pageList As RadioButtonList
            Dim checklistRepeater As Repeater
            Dim userLabel As HtmlGenericControl
            Dim progress2 As UpdateProgress
            Dim saveButton, previewButton, dynButton, closeButton As Button
            Dim icnslnoHidden As HtmlInputHidden
            Dim reportTitleLabel As HtmlGenericControl
            Dim logRepeater As Repeater
            Dim patientNameLabel, patientNoLabel As Label
            Dim patientNoHidden As HtmlInputHidden
            Dim sexLabel, ageLabel As Label
            Dim parser As IParserAccessor = entryDiv
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            fieldIdHidden = __BuildControlhdnFieldid()
            parser.AddParsedSubObject(fieldIdHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            icnslnoHidden = __BuildControlhdnIcnslno()
            parser.AddParsedSubObject(icnslnoHidden)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(34154, 841, True))
            reportTitleLabel = __BuildControllblReportTitle()
            parser.AddParsedSubObject(reportTitleLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(34995, 877, True))
            logRepeater = __BuildControlrptrIpCheckListLog()
            parser.AddParsedSubObject(logRepeater)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(35872, 1385, True))
            patientNameLabel = __BuildControllblPatientName()
            parser.AddParsedSubObject(patientNameLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(37257, 689, True))
            patientNoLabel = __BuildControllblPatientNo()
            parser.AddParsedSubObject(patientNoLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                            "))
            patientNoHidden = __BuildControlhdnPatientNo()
            parser.AddParsedSubObject(patientNoHidden)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(37946, 646, True))
            sexLabel = __BuildControllblSex()
            parser.AddParsedSubObject(sexLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(38592, 763, True))
            ageLabel = __BuildControllblAge()
            parser.AddParsedSubObject(ageLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(39355, 553, True))
            roomLabel = __BuildControllblRoom()
            parser.AddParsedSubObject(roomLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(39908, 647, True))
            dateText = __BuildControltxtDate()
            parser.AddParsedSubObject(dateText)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(40555, 316, True))
            pageList = __BuildControlrdolPage()
            parser.AddParsedSubObject(pageList)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(40871, 1354, True))
            checklistRepeater = __BuildControlrepChecklist()
            parser.AddParsedSubObject(checklistRepeater)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(42225, 385, True))
            userLabel = __BuildControllbluser()
            parser.AddParsedSubObject(userLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(42610, 409, True))
            progress2 = __BuildControlUpdateProgress2()
            parser.AddParsedSubObject(progress2)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            saveButton = __BuildControlbtnSave()
            parser.AddParsedSubObject(saveButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            previewButton = __BuildControlbtnPreview()
            parser.AddParsedSubObject(previewButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            dynButton = __BuildControlbtnDyn()
            parser.AddParsedSubObject(dynButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    <input id=""btnPrint"" type=""button"" value=""Print"" class=""btnNormal"" style=""display: none;"" />" & vbCrLf & "                                    "))
            closeButton = __BuildControlbtnClose()
            parser.AddParsedSubObject(closeButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    " & vbCrLf & "                                </div>" & vbCrLf & "                            </td>" & vbCrLf & "                        </tr>" & vbCrLf & "                    </table>" & vbCrLf & "                "))
            Return entryDiv
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control12(__ctrl As Control)
            Dim entryDiv As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            entryDiv = __BuildControldivEntryForm()
            parser.AddParsedSubObject(entryDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            Dim panel As New UpdatePanel()
            UpdatePanel1 = panel
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control12))
            panel.ID = "UpdatePanel1"
            Return panel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnMandStatus() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnMandStatus = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnMandStatus"
            hidden.Value = "OK"
            Return hidden
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim htmlForm As New HtmlForm()
            form1 = htmlForm
            htmlForm.ID = "form1"
            Dim manager As ScriptManager
            Dim progress As UpdateProgress
            Dim panel As UpdatePanel
            Dim mandStatusHidden As HtmlInputHidden
            Dim parser As IParserAccessor = htmlForm
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            manager = __BuildControlScriptManager1()
            parser.AddParsedSubObject(manager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <center>" & vbCrLf & "        "))
            progress = __BuildControlUpdateProgress1()
            parser.AddParsedSubObject(progress)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            panel = __BuildControlUpdatePanel1()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "               "))
            mandStatusHidden = __BuildControlhdnMandStatus()
            parser.AddParsedSubObject(mandStatusHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </center>" & vbCrLf & "    "))
            Return htmlForm
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(__ctrl As dynsave_aspx)
            __ctrl.EnableViewState = True
            __ctrl.EnableEventValidation = False
            InitializeCulture()
            Dim head As HtmlHead
            Dim htmlForm As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE HTML >" & vbCrLf & "<html>" & vbCrLf))
            head = __BuildControlHead1()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            htmlForm = __BuildControlform1()
            parser.AddParsedSubObject(htmlForm)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -673966010
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
