Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Domain.SearchManager
Imports System.Drawing.Drawing2D

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Fills an HTML print template by replacing bracketed tokens with data for the current
    ''' outpatient visit and returns the result. First it loads the consultation record using the
    ''' query-string VisitNo and Docode and the patient number from the hidden field. That record's
    ''' key and free-text fields then drive the diagnosis, prescription and complaint/examination
    ''' sections. Patient, insurance and appointment tokens come from the first row of the passed
    ''' patient table. The same variable is then reused for the hospital table, and doctor tokens
    ''' come from a DoCode lookup. Each clinical section is built into the shared _sComm buffer,
    ''' which is reset before every section, and only when its token is found; free text goes
    ''' through HtmlText before insertion.
    ''' </summary>
    Private Function getCovertedData(ByVal _sdata As String, ByVal _dtPatDetails As DataTable) As String
        Dim _bizDiag As New DiagnosisBLL
        Dim _OPConsultDto As New OpConsultDto
        Dim _bizOpCons As New OpConsultBLL
        Dim _bizhos As New HospitalBLL
        Dim _bizPres As New PrescriptionBLL
        Dim _biz As New EMRItemBLL

        Dim _bizDoc As New DoctorBLL
        Dim _objDoc As New DoctorDto
        Dim _bizset As New SettingsBLL
        ' Hospital settings are read once up front; later only DefaultUnitOfTemp is used, to
        ' choose the F or C suffix on the temperature cell of the vitals table.
        Dim _objHosset As HospitalSettingsDto = _bizset.GetHospitalSettings
        Dim _objCri As New Criteria
        Dim _dt As New DataTable
        ' _Diag flips to True at the first level-2 diagnosis, so only that row carries the
        ' "Secondary Diagnosis" label and later level-2 rows get a blank label cell.
        Dim _Diag As Boolean = False
        Dim _sComm As String = ""
        ' Running serial number for prescription rows; it starts at 0 and is incremented before
        ' each row is written, so the first row shows 1.
        Dim _iSrNo As Integer = 0
        Dim _dDosage As Double = 0
        Dim _lOpKey As Long
        Dim _pPatNo, age As String
        Dim _sRem As String = ""

        ' The patient number comes from the page's hidden field, not the query string, and it keys
        ' the consultation, diagnosis, vitals and allergy lookups below.
        _pPatNo = hdnPatientNo.Value.Trim()

        ' The consultation record links visit, patient and doctor. Its key (_lOpKey) is passed to
        ' the diagnosis, prescription and complaint/exam queries, and its free-text fields are the
        ' fallbacks used when those queries return no rows.
        _OPConsultDto = _bizOpCons.GetOpConsultation(Request("VisitNo"), _pPatNo, Request("Docode"), "N")
        _lOpKey = _OPConsultDto.OpnKey()

        ' Patient tokens are replaced only when a patient row exists; with an empty table every
        ' patient, insurance and appointment token is left in the text as written.
        If _dtPatDetails.Rows.Count > 0 Then
            ' The age text joins only the non-zero parts with ", ". Example: year 34, month 0, day
            ' 5 gives "34 Years, 5 Days"; year 0, month 7, day 12 gives "7 Months, 12 Days".
            If _dtPatDetails.Rows(0)("PTN_YEARAGE") > 0 Then
                age = _dtPatDetails.Rows(0)("PTN_YEARAGE") & " Years"
            End If
            If _dtPatDetails.Rows(0)("PTN_MONTHAGE") > 0 Then
                If age <> "" Then
                    age += ", "
                End If
                age += _dtPatDetails.Rows(0)("PTN_MONTHAGE") & " Months"
            End If
            If _dtPatDetails.Rows(0)("PTN_DAYAGE") > 0 Then
                If age <> "" Then
                    age += ", "
                End If
                age += _dtPatDetails.Rows(0)("PTN_DAYAGE") & " Days"
            End If
            ' Free-text patient fields pass through HtmlText, so characters such as < or & in
            ' names and addresses print as text instead of being read as markup by the template.
            _sdata = _sdata.Replace("[Patient#]", HtmlText(_dtPatDetails.Rows(0)("PT_NO")))
            ' The name is converted to proper case before encoding, so "JOHN SMITH" prints as
            ' "John Smith".
            _sdata = _sdata.Replace("[PatientName]", HtmlText(StrConv(_dtPatDetails.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)))
            _sdata = _sdata.Replace("[Age#]", age)
            _sdata = _sdata.Replace("[Gender]", Me.GetGender(_dtPatDetails.Rows(0)("PTC_SEX")))
            ' When the birth date is DBNull the [Date Of Birth] token is not replaced and stays in
            ' the output as written.
            If Not IsDBNull(_dtPatDetails.Rows(0)("PTD_DOB")) Then
                _sdata = _sdata.Replace("[Date Of Birth]", _genFun.GetDateString(CDate(_dtPatDetails.Rows(0)("PTD_DOB")), "dd/MM/yyyy"))
            End If
            _sdata = _sdata.Replace("[Marital Status]", HtmlText(_dtPatDetails.Rows(0)("MarritalStatus")))
            _sdata = _sdata.Replace("[Occupation]", HtmlText(_dtPatDetails.Rows(0)("Occupation")))
            _sdata = _sdata.Replace("[Religion]", HtmlText(_dtPatDetails.Rows(0)("Religion")))
            _sdata = _sdata.Replace("[Mobile]", HtmlText(_dtPatDetails.Rows(0)("PTC_MOBILE")))
            _sdata = _sdata.Replace("[Email]", HtmlText(_dtPatDetails.Rows(0)("PTC_EMAIL")))
            ' The three address lines are encoded separately and joined with <br/> so each prints
            ' on its own line; an empty line still produces its break.
            _sdata = _sdata.Replace("[Address]", HtmlText(_dtPatDetails.Rows(0)("PTC_LOADD1")) & "<br/>" + HtmlText(_dtPatDetails.Rows(0)("PTC_LOADD2")) & "<br/>" + HtmlText(_dtPatDetails.Rows(0)("PTC_LOADD3")))
            _sdata = _sdata.Replace("[Nationality]", HtmlText(_dtPatDetails.Rows(0)("PTC_Nationality")))

            ' Insurance details are looked up only when the consultation carries an insurance
            ' serial number; with no number, or no matching row, the insurance tokens stay
            ' unreplaced.
            If _OPConsultDto.InsuranceSlNo <> "" Then
                Dim dtins As New DataTable
                Dim _bizins As New InsuranceBLL
                dtins = _bizins.LoadInsuranceDetails(_dtPatDetails.Rows(0)("PT_NO").ToString(), _OPConsultDto.InsuranceSlNo)
                If dtins.Rows.Count > 0 Then
                    ' The payer name prefers TPANAME and falls back to INSCOMPANY when the TPA
                    ' column is DBNull.
                    _sdata = _sdata.Replace("[Insurance]", HtmlText(IIf(Not IsDBNull(dtins.Rows(0)("TPANAME")), dtins.Rows(0)("TPANAME"), dtins.Rows(0)("INSCOMPANY"))))
                    _sdata = _sdata.Replace("[Card NO.]", HtmlText(IIf(Not IsDBNull(dtins.Rows(0)("INC_MEMBERID")), dtins.Rows(0)("INC_MEMBERID"), "")))
                    _sdata = _sdata.Replace("[Policy NO.]", HtmlText(IIf(Not IsDBNull(dtins.Rows(0)("INS_POLICYNO")), dtins.Rows(0)("INS_POLICYNO"), "")))
                    ' Deduction shows OP_DEDUCTAMT if present, else OPN_DEDUCTPER, else "0". This
                    ' value and the expiry date are inserted without HTML encoding.
                    _sdata = _sdata.Replace("[Deduction]", IIf(Not IsDBNull(dtins.Rows(0)("OP_DEDUCTAMT")), dtins.Rows(0)("OP_DEDUCTAMT"), IIf(Not IsDBNull(dtins.Rows(0)("OPN_DEDUCTPER")), dtins.Rows(0)("OPN_DEDUCTPER"), "0")))
                    _sdata = _sdata.Replace("[Insurance Expiry Date]", IIf(Not IsDBNull(dtins.Rows(0)("IND_PTO")), dtins.Rows(0)("IND_PTO"), ""))
                End If
            End If
            Dim bizappn As New AppointmentBLL
            Dim dtapp As New DataTable
            Dim _apptSlNo As Long
            ' Appointment time comes from the booking serial on the patient row. With no serial,
            ' or no appointment found, the token is replaced with an empty string so it does not
            ' print as raw text.
            If _dtPatDetails.Rows(0)("BK_SLNO").ToString() <> "" Then
                _apptSlNo = _dtPatDetails.Rows(0)("BK_SLNO").ToString()
                ' The hospital code passed to the appointment lookup is taken from the session's
                ' HoCode entry.
                dtapp = bizappn.GetAppointmentInfo(_apptSlNo, HttpContext.Current.Session("HoCode").ToString(), "", "S")
                If dtapp.Rows.Count > 0 Then
                    _sdata = _sdata.Replace("[Appointment Time]", IIf(dtapp.Rows(0)("AppnTime").ToString() <> "", dtapp.Rows(0)("AppnTime").ToString(), ""))
                Else
                    _sdata = _sdata.Replace("[Appointment Time]", "")
                End If
            Else
                _sdata = _sdata.Replace("[Appointment Time]", "")
            End If

            ' The registration date is inserted as its plain string form, without encoding.
            _sdata = _sdata.Replace("[Patient Registered Date]", IIf(_dtPatDetails.Rows(0)("RegDate").ToString() <> "", _dtPatDetails.Rows(0)("RegDate").ToString(), ""))
            _sdata = _sdata.Replace("[Company]", HtmlText(IIf(_dtPatDetails.Rows(0)("ORGANISATION").ToString() <> "", _dtPatDetails.Rows(0)("ORGANISATION").ToString(), "")))

            ' The visit number is read straight from the query string and encoded before
            ' insertion; a missing VisitNo yields an empty string.
            _sdata = _sdata.Replace("[Visit NO.]", HtmlText(IIf(Request("VisitNo") <> Nothing, Request("VisitNo"), "")))
            ' [Emergency Contact] is filled from the same PTC_MOBILE column as [Mobile], so both
            ' tokens print the same number.
            _sdata = _sdata.Replace("[Emergency Contact]", HtmlText(IIf(_dtPatDetails.Rows(0)("PTC_MOBILE").ToString() <> "", _dtPatDetails.Rows(0)("PTC_MOBILE").ToString(), "")))
            _sdata = _sdata.Replace("[Emirates ID]", HtmlText(IIf(_dtPatDetails.Rows(0)("PTC_CIVILCARDNO").ToString() <> "", _dtPatDetails.Rows(0)("PTC_CIVILCARDNO").ToString(), "")))
            _sdata = _sdata.Replace("[Passport NO.]", HtmlText(IIf(_dtPatDetails.Rows(0)("PassportNo").ToString() <> "", _dtPatDetails.Rows(0)("PassportNo").ToString(), "")))
            _sdata = _sdata.Replace("[Issues Place]", HtmlText(IIf(_dtPatDetails.Rows(0)("PassportIssuePlace").ToString() <> "", _dtPatDetails.Rows(0)("PassportIssuePlace").ToString(), "")))
            _sdata = _sdata.Replace("[Passport Expiry Date]", IIf(_dtPatDetails.Rows(0)("PassportExpiry").ToString() <> "", _dtPatDetails.Rows(0)("PassportExpiry").ToString(), ""))

        End If
        ' Print date and time are replaced whether or not a patient row exists. "hh:mm:ss tt" is
        ' the 12-hour clock with AM/PM, so 14:05:09 prints as "02:05:09 PM".
        _sdata = _sdata.Replace("[Print Date]", _genFun.GetDateString(Date.Now, "dd/MM/yyyy"))
        _sdata = _sdata.Replace("[Print Time]", _genFun.GetDateString(Date.Now, "hh:mm:ss tt"))
        ' The parameter variable is reused for the hospital table, because the patient row is no
        ' longer read after this point. Hospital values are inserted without HTML encoding.
        _dtPatDetails = _bizhos.RetrieveAsDt
        If _dtPatDetails.Rows.Count > 0 Then
            _sdata = _sdata.Replace("[Hospital Name]", _dtPatDetails.Rows(0)("HospitalName").ToString())
            ' The four hospital address lines are joined with <br/> so each prints on its own
            ' line.
            _sdata = _sdata.Replace("[Hospital Address]", _dtPatDetails.Rows(0)("HospitalAddress1").ToString() & "<br/>" + _dtPatDetails.Rows(0)("HospitalAddress2").ToString() & "<br/>" + _dtPatDetails.Rows(0)("HospitalAddress3").ToString() & "<br/>" + _dtPatDetails.Rows(0)("HospitalAddress4").ToString())
            _sdata = _sdata.Replace("[Hospital Email]", _dtPatDetails.Rows(0)("HospitalEmail").ToString())
        End If
        ' Doctor tokens are filled only when the DoCode query value is non-blank. The criteria
        ' list is cleared, filtered on DoCode equality, and the first retrieved record is used.
        If Request("DoCode").Trim() <> "" Then
            _objCri.Clear()
            _objCri.Add("DoCode", "=", Request("DoCode"), "")
            _objDoc = _bizDoc.Retrieve(_objCri)(0)
            ' Both the DTO and its DocName must be present. Otherwise the name, qualification,
            ' speciality and registration tokens all stay unreplaced.
            If _objDoc IsNot Nothing AndAlso Not IsNothing(_objDoc.DocName) Then
                _sdata = _sdata.Replace("[DoctorName]", HtmlText(_objDoc.DocName))
                _sdata = _sdata.Replace("[Qualification]", HtmlText(_objDoc.DocQualification))
                _sdata = _sdata.Replace("[Speciality]", HtmlText(_objDoc.Speciality))
                _sdata = _sdata.Replace("[Doctor Registraion No]", HtmlText(_objDoc.DocRegNo))
            End If
        End If


        ' _sComm collects one section's HTML at a time and is reset before each section, so markup
        ' from one section never carries into the next.
        _sComm = ""
        ' Diagnosis
        If _sdata.IndexOf("[Diagnosis]") > 0 Then

            ' Loads the coded diagnoses for this patient and consultation key.
            _dt = _bizDiag.LoadDiagnosis(_pPatNo, _lOpKey, "", "")

            ' The table and its heading open when there is at least one coded diagnosis or
            ' non-blank OtherDiagnosis text; the identical test before the closing tag keeps the
            ' open and close paired.
            If _dt.Rows.Count > 0 Or _OPConsultDto.OtherDiagnosis.Trim().Length > 0 Then

                _sComm += " <table class='TableData' style='width:100%;'>"
                _sComm += " <tr><td  class='PrintSubTitle'>Diagnosis</td><td>&nbsp;</td></tr>"
            End If
            ' Rows are sorted by ICD_LEVEL ascending, so principal (level 1) rows come first.
            ' Example: levels 2, 1, 2 print as the level-1 row labelled Principal, then the first
            ' level-2 row labelled Secondary, then the second level-2 row with a blank label.
            For Each tRow As DataRow In _dt.Select("", "ICD_LEVEL")
                _sComm += "     <tr>"
                If tRow("ICD_LEVEL") = 2 And _Diag = False Then
                    _Diag = True
                    _sComm += "    <td style='width:15%;' >Secondary Diagnosis </td>"
                ElseIf tRow("ICD_LEVEL") = 1 Then
                    _sComm += "    <td>Principal Diagnosis </td>"
                Else
                    _sComm += "    <td>&nbsp;</td>"

                End If

                _sComm += " <td style='white-space:normal;'><b>" & HtmlText(tRow("ICD_CODE")) & "</b> - " & HtmlText(tRow("ICD_DESC")) & "</td></tr>"
            Next

            ' Free-text OtherDiagnosis from the consultation is added as the last row, after all
            ' coded diagnoses.
            If _dt.Rows.Count > 0 Or _OPConsultDto.OtherDiagnosis.Trim().Length > 0 Then
                If _OPConsultDto.OtherDiagnosis.Trim().Length > 0 Then
                    _sComm += "     <tr>"
                    _sComm += "    <td style='width:15%;' >Other Diagnosis </td>"
                    _sComm += " <td style='white-space:normal;'> " & HtmlText(_OPConsultDto.OtherDiagnosis.Trim()) & "</td></tr>"


                End If
                _sComm += " </table>"
            End If
            ' With no coded or free-text diagnosis _sComm stays empty, so the token is removed
            ' rather than left in the output.
            If _sComm <> "" Then
                _sdata = _sdata.Replace("[Diagnosis]", _sComm)
            Else
                _sdata = _sdata.Replace("[Diagnosis]", "")
            End If
        End If
        ' prescription
        _sComm = ""
        If _sdata.IndexOf("[Prescription]") > 0 Then
            If _lOpKey > 0 Then
                _dt = _bizPres.LoadPrescription(_lOpKey, "N", "", "", "")
            End If

            ' The prescription table, including its header row, is written only when rows exist;
            ' otherwise _sComm stays empty and the token is removed below.
            If _dt.Rows.Count > 0 Then
                _sComm += " <table class='TableData' style='width:100%;'>"
                _sComm += " <tr>"
                _sComm += " <th class='TableHead' align='left' style='width:2px;'>Sl#</th>"
                _sComm += " <th class='TableHead' align='left' >Medicine</th>"
                _sComm += " <th class='TableHead' align='left' >Strength</th>"
                _sComm += " <th class='TableHead' align='left' >Dosage</th>"
                _sComm += " <th class='TableHead' align='left'>Frequency</th>"
                _sComm += " <th class='TableHead' align='left'>Route</th>"
                _sComm += " <th class='TableHead' align='left'>Period</th>"
                _sComm += " <th class='TableHead' align='left'>Remarks</th>"
                _sComm += " </tr>"
                For Each tRow As DataRow In _dt.Rows
                    ' The serial is not reset inside this method, so it counts up across all rows
                    ' of the single prescription table.
                    _iSrNo += 1
                    ' Dosage goes through Val, which keeps the leading numeric part of the text:
                    ' "2.5" gives 2.5 and "1 tab" gives 1. DBNull gives 0.
                    If Not IsDBNull(tRow("Dosage")) = True Then _dDosage = Val(tRow("Dosage")) Else _dDosage = 0
                    _sComm += " <tr>"

                    _sComm += " <td class='TableData'>" & _iSrNo & "</td>"
                    ' The medicine cell shows the generic name followed by the medicine name in
                    ' parentheses, both proper-cased, in the form "Generic (Brand)".
                    _sComm += " <td class='TableData' style='white-space:pre-wrap;'>" & HtmlText(StrConv(tRow("GenericName"), VbStrConv.ProperCase)) & " (" & HtmlText(StrConv(tRow("MedicineName"), VbStrConv.ProperCase)) & ")</td>"
                    _sComm += " <td class='TableData'>" & HtmlText(tRow("Strength")) & "</td>"
                    ' A DBNull UOM becomes an empty string before proper-casing, so the cell shows
                    ' just the dosage number, e.g. "2 ".
                    _sComm += " <td class='TableData'>" & _dDosage & " " & HtmlText(StrConv(IIf(IsDBNull(tRow("UOM")), "", tRow("UOM")), VbStrConv.ProperCase)) & "</td>"
                    _sComm += " <td class='TableData'>" & HtmlText(tRow("Frequency")) & "</td>"
                    _sComm += " <td class='TableData'>" & HtmlText(tRow("Route")) & "</td>"
                    ' Period and its type description are joined with a space, such as "5" and
                    ' "Days" printing as "5 Days".
                    _sComm += " <td class='TableData'>" & HtmlText(tRow("Period")) & " " & HtmlText(tRow("PeriodTypeDesc")) & "</td>"
                    ' Remarks are proper-cased only when present; DBNull becomes an empty cell.
                    If Not IsDBNull(tRow("Remarks")) = True Then _sRem = StrConv((tRow("Remarks")), VbStrConv.ProperCase) Else _sRem = ""
                    _sComm += " <td class='TableData'>" & HtmlText(_sRem) & "</td>"
                    _sComm += " </tr>"
                Next
                _sComm += " </table>"
            End If
            If _sComm <> "" Then
                _sdata = _sdata.Replace("[Prescription]", _sComm)
            Else
                _sdata = _sdata.Replace("[Prescription]", "")
            End If
        End If
        _sComm = ""
        If _sdata.IndexOf("[Vital Signs]") > 0 Then
            Dim _viBiz As New VitalsBLL
            ' Vitals are fetched for the patient against the consultation's visit date, then
            ' sorted by ENT_DATE descending so only the newest entry is printed.
            _dt = _viBiz.RetrieveByVisitDate(_pPatNo, 10, _OPConsultDto.VisitDate, "", "")
            ' FirstOrDefault returns Nothing when no vitals rows exist, which skips the whole
            ' table and leaves _sComm empty so the token is removed.
            Dim _lastVitals As DataRow = _dt.Select("", "ENT_DATE desc").FirstOrDefault()

            If _lastVitals IsNot Nothing Then
                _sComm += "<div style='width:90%;margin-left:3px;'>"
                _sComm += "<table class='TableData' style='width:100%;border:1px solid #999494;color:black;' id='tblVitals' >"
                ' The title row shows the entry timestamp of the reading being printed.
                _sComm += "<tr><th colspan='18' style='background-color: #CFCFCF;padding: 5px;color: black;'>" & _genFun.GetDateString(CDate(_lastVitals("ENT_DATE")), "dd/MM/yyyy hh:mm:ss tt") & "</th></tr>"
                _sComm += "<tr> "
                ' Each measurement gets a header cell and a value cell only when Val of its value
                ' is non-zero, so zero or non-numeric readings drop out. The header list and the
                ' value list test the same columns in the same order, which keeps each value under
                ' its heading.
                If Val(_lastVitals("TEMPERATURE")) <> 0 Then
                    _sComm += "<th style='background-color: #E7E4E4;width:5%'>Temp.</th>"
                End If

                If Val(_lastVitals("PULSE")) <> 0 Then
                    _sComm += "<th style='background-color: #E7E4E4;width:5%'>Pulse</th>"
                End If
                If Val(_lastVitals("RESPIRATION")) <> 0 Then
                    _sComm += "<th style='background-color: #E7E4E4;width:5%'>Resp.</th>"
                End If
                ' The BP column depends only on SBP; DBP is printed beside it in the value row.
                If Val(_lastVitals("SBP")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>BP</th>"
                If Val(_lastVitals("WEIGHT")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Weight</th>"
                If Val(_lastVitals("HEIGHT")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Height</th>"
                If Val(_lastVitals("BMI")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>BMI</th>"
                If Val(_lastVitals("BSA")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>BSA</th>"
                If Val(_lastVitals("HR")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>HR</th>"
                If Val(_lastVitals("HEADC")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Head Circ.</th>"
                If Val(_lastVitals("BIRTHWEIGHT")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Birth Wt.</th>"
                If Val(_lastVitals("WAISTC")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Waist Circ.</th>"
                If Val(_lastVitals("HIPC")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Hip Circ.</th>"
                If Val(_lastVitals("MIDARMC")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Mid-arm Circ.</th>"
                If Val(_lastVitals("HEADNECKC")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Head Neck Circ.</th>"
                If Val(_lastVitals("SPO2")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>SpO<sub>2</sub></th>"
                If Val(_lastVitals("CRT")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>CRT</th>"
                If Val(_lastVitals("BGLEVEL")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>BG Level</th>"
                If Val(_lastVitals("PAINSCORE")) <> 0 Then _sComm += "<th style='background-color: #E7E4E4;width:5%'>Pain Score</th>"
                _sComm += "</tr> "
                _sComm += "<tr> "
                ' The temperature unit comes from hospital settings: "F" gives F and any other
                ' value gives C. For example, 98.6 with "F" prints as 98.6 with a superscript O
                ' and F.
                _sComm += If(Val(_lastVitals("TEMPERATURE")) <> 0, "<td> <b> " & _lastVitals("TEMPERATURE") & "<sup> O</sup>" & If(_objHosset.DefaultUnitOfTemp = "F", "F", "C") & " </b></td>", "")
                _sComm += If(Val(_lastVitals("PULSE")) <> 0, "<td>  <b> " & _lastVitals("PULSE") & "/min </b></td>", "")

                _sComm += If(Val(_lastVitals("RESPIRATION")) <> 0, "<td>  <b> " & _lastVitals("RESPIRATION") & "/min </b></td>", "")

                ' Blood pressure prints as systolic-diastolic, so SBP 120 and DBP 80 give "120-80
                ' mm Hg".
                _sComm += If(Val(_lastVitals("SBP")) <> 0, "<td>  <b> " & _lastVitals("SBP") & "-" & _lastVitals("DBP") & " mm Hg </b></td>", "")
                _sComm += If(Val(_lastVitals("WEIGHT")) <> 0, "<td>  <b> " & _lastVitals("WEIGHT") & " kg </b></td>", "")
                _sComm += If(Val(_lastVitals("HEIGHT")) <> 0, "<td>  <b> " & _lastVitals("HEIGHT") & " cm </b></td>", "")
                _sComm += If(Val(_lastVitals("BMI")) <> 0, "<td>  <b> " & _lastVitals("BMI") & " kg/m<sup>2</sup> </b></td>", "")
                _sComm += If(Val(_lastVitals("BSA")) <> 0, "<td>  <b> " & _lastVitals("BSA") & "m<sup>2</sup> </b></td>", "")
                _sComm += If(Val(_lastVitals("HR")) <> 0, "<td>  <b> " & _lastVitals("HR") & "/min </b></td>", "")
                _sComm += If(Val(_lastVitals("HEADC")) <> 0, "<td>  <b> " & _lastVitals("HEADC") & " cm </b></td>", "")
                _sComm += If(Val(_lastVitals("BIRTHWEIGHT")) <> 0, "<td>  <b> " & _lastVitals("BIRTHWEIGHT") & " kg </b></td>", "")
                _sComm += If(Val(_lastVitals("WAISTC")) <> 0, "<td>  <b> " & _lastVitals("WAISTC") & " cm </b></td>", "")
                _sComm += If(Val(_lastVitals("HIPC")) <> 0, "<td>  <b> " & _lastVitals("HIPC") & " cm </b></td>", "")
                _sComm += If(Val(_lastVitals("MIDARMC")) <> 0, "<td>  <b> " & _lastVitals("MIDARMC") & " cm </b></td>", "")
                _sComm += If(Val(_lastVitals("HEADNECKC")) <> 0, "<td>  <b> " & _lastVitals("HEADNECKC") & " cm </b></td>", "")
                _sComm += If(Val(_lastVitals("SPO2")) <> 0, "<td>  <b> " & _lastVitals("SPO2") & " % </b></td>", "")
                _sComm += If(Val(_lastVitals("CRT")) <> 0, "<td>  <b>" & _lastVitals("CRT") & " sec </b></td>", "")
                _sComm += If(Val(_lastVitals("BGLEVEL")) <> 0, "<td>  <b>" & _lastVitals("BGLEVEL") & " mg/dl </b></td>", "")
                ' Pain score is formatted with the "0" pattern, so a numeric value prints without
                ' decimals, e.g. 6.6 as 7.
                _sComm += If(Val(_lastVitals("PAINSCORE")) <> 0, "<td>  <b>" & Format(_lastVitals("PAINSCORE"), "0") & " </b></td>", "")
                _sComm += "</tr> "
                _sComm += "</table>"
                _sComm += "</div>"
            End If
            If _sComm <> "" Then
                _sdata = _sdata.Replace("[Vital Signs]", _sComm)
            Else
                _sdata = _sdata.Replace("[Vital Signs]", "")
            End If
        End If


        _sComm = ""
        If _sdata.IndexOf("[Allergies]") > 0 Then
            Dim _bizAll As New AllergiesBLL
            Dim _dtAllOth As New DataTable
            ' Two allergy lists are fetched for the same patient: the "D" result feeds the Drug
            ' Allergies section and the "X" result feeds the Other Allergies section.
            _dt = _bizAll.RetrieveAsDt(_pPatNo, 50, "D")
            _dtAllOth = _bizAll.RetrieveAsDt(_pPatNo, 50, "X")
            If _dt.Rows.Count > 0 Then
                _sComm += " <table class='TableData' style='width:100%;'>"
            End If
            ' idx numbers items within each list and is reset to 1 before the second list, so both
            ' lists start at "1.".
            Dim idx As Integer = 1
            If _dt.Rows.Count > 0 Then
                _sComm += "    <tr>"
                _sComm += "   <td  class='PrintSubTitle'>Drug Allergies</td>"
                _sComm += "   </tr>"

            End If
            For Each trow As DataRow In _dt.Rows
                _sComm += "    <tr>"
                ' Proper case is applied after joining the names. A DBNull MedicineItem leaves
                ' just the generic name; otherwise it follows in parentheses.
                _sComm += "   <td style='white-space:normal;color: rgb(255, 68, 68);'>" & idx & ". " & HtmlText(StrConv(trow("GenericName") & IIf(IsDBNull(trow("MedicineItem")), "", " (" & trow("MedicineItem") & ") "), VbStrConv.ProperCase)) & "</td>"
                _sComm += "   </tr>"
                idx = idx + 1
            Next
            If _dt.Rows.Count > 0 Then
                _sComm += " </table>"
            End If
            idx = 1
            If _dtAllOth.Rows.Count > 0 Then
                _sComm += " <table class='TableData' style='width:100%;'>"
            End If
            If _dtAllOth.Rows.Count > 0 Then
                _sComm += "    <tr>"
                _sComm += "   <td  class='PrintSubTitle'>Other Allergies</td>"
                _sComm += "   </tr>"

            End If
            For Each tRow As DataRow In _dtAllOth.Rows
                _sComm += "    <tr>"
                ' Each coded other allergy prints as its type followed by the OtherAllergy text in
                ' parentheses, e.g. "1. Food (Peanut) ".
                _sComm += "   <td style='white-space:normal;color: rgb(255, 68, 68);'>" & idx & ". " & HtmlText(StrConv(tRow("ALGYTYPE") & " (" & tRow("OtherAllergy") & ") ", VbStrConv.ProperCase)) & "</td>"
                _sComm += "   </tr>"
                idx = idx + 1
            Next
            ' Free-text OtherAllergy from the consultation is written as its own table under
            ' another "Other Allergies" heading, whether or not coded other allergies were listed.
            If _OPConsultDto.OtherAllergy.Length > 0 Then
                _sComm += " <table class='TableData' style='width:100%;'>"

                _sComm += "    <tr>"
                _sComm += "    <td  class='PrintSubTitle'>Other Allergies</td>"
                _sComm += "    </tr>"
                _sComm += "    <tr><td colspan='2' style='white-space:normal;color: rgb(255, 68, 68);'>" & HtmlText(_OPConsultDto.OtherAllergy) & "</td></tr>"
                _sComm += " </table>"
            End If
            If _dtAllOth.Rows.Count > 0 Then
                _sComm += " </table>"
            End If
            ' If neither list has rows and there is no free-text allergy, the token is removed.
            If _sComm <> "" Then
                _sdata = _sdata.Replace("[Allergies]", _sComm)
            Else
                _sdata = _sdata.Replace("[Allergies]", "")
            End If
        End If
        _sComm = ""
        If _sdata.IndexOf("[Complaints]") > 0 Then



            ' Category "1" rows render as Chief Complaints with their remarks; when there are
            ' none, the consultation's Complaints text is used instead under a "Complaints"
            ' heading.
            _dt = _biz.LoadCompExam(_lOpKey, "1", "", "", "", "", 0)
            ' The first table is opened unconditionally, so once this section runs _sComm is never
            ' empty and the token is replaced with the tables even when no data exists.
            _sComm += " <table class='TableData' style='width:100%;'>"
            If _dt.Rows.Count > 0 Then

                _sComm += "    <tr>"
                _sComm += "   <th class='TableHead' style='width:25%;' align='left' >Chief Complaints</th>"
                _sComm += "   <th class='TableHead' style='width:75%;' align='left'>Remarks</th>"
                _sComm += "   </tr>"
                For Each tRow As DataRow In _dt.Rows
                    ' A period is appended only when Val of it is positive. For example,
                    ' DESCRIPTION "Fever" with Period 3 gives "Fever (3 " plus the GetPeriodType
                    ' text and ")", while Period 0 gives just "Fever ".
                    _sComm += "<tr><td>" & HtmlText(tRow("DESCRIPTION")) & " " & IIf(Val(tRow("Period")) > 0, "(" & tRow("Period") & " " & GetPeriodType(tRow("PERIODTYPE")) & ")", "") & "</td>"
                    _sComm += "<td style='white-space:normal;'>" & HtmlText(tRow("REMARKS")) & "</td></tr>"
                Next
            Else
                If _OPConsultDto.Complaints.Length > 0 Then
                    _sComm += "   <tr>"
                    _sComm += "   <td colspan='2' class='PrintSubTitle'>Complaints</td>"
                    _sComm += "   </tr>"
                    _sComm += "<tr><td colspan='2' align='left' style='white-space:normal;' >" & HtmlText(_OPConsultDto.Complaints) & "</td></tr>"
                End If
            End If
            ' Each category "10" row prints its description as a sub-title with its remarks
            ' spanning both columns beneath it.
            _dt = _biz.LoadCompExam(_lOpKey, "10", "", "", "", "", 0)
            If _dt.Rows.Count > 0 Then
                For Each tRow As DataRow In _dt.Rows
                    _sComm += "<tr><td  class='PrintSubTitle'>" & HtmlText(tRow("DESCRIPTION")) & "</td><td>&nbsp;</td></tr>"
                    _sComm += "<tr><td colspan='2' align='left' style='white-space:normal;' >" & HtmlText(tRow("REMARKS")) & "</td></tr>"
                Next
            End If
            ' Category "2" rows are listed under History of Complaints; with none, the
            ' consultation's HistoryOfComplaints text is shown under the same heading.
            _dt = _biz.LoadCompExam(_lOpKey, "2", "", "", "", "", 0)
            If _dt.Rows.Count > 0 Then
                _sComm += "<tr><td  class='PrintSubTitle'>History of Complaints</td><td>&nbsp;</td></tr>"
            End If
            If _dt.Rows.Count > 0 Then
                For Each tRow As DataRow In _dt.Rows
                    _sComm += "<tr><td  align='left'>" & HtmlText(tRow("DESCRIPTION")) & "</td>"
                    _sComm += "<td align='left' style='white-space:normal;' >" & HtmlText(tRow("REMARKS")) & "</td></tr>"
                Next
            Else

                If _OPConsultDto.HistoryOfComplaints.Length > 0 Then
                    _sComm += "<tr><td  class='PrintSubTitle'>History of Complaints</td><td>&nbsp;</td></tr>"
                    _sComm += "<tr><td colspan='2' align='left' style='white-space:normal;' >" & HtmlText(_OPConsultDto.HistoryOfComplaints) & "</td></tr>"

                End If
            End If
            ' Closing here ends the complaints table; the review and examination rows go into a
            ' second table opened next.
            _sComm += " </table>"

            ' Category "5" rows are listed under Review of systems; with none, the consultation's
            ' GeneralExam text appears under General Examination.
            _dt = _biz.LoadCompExam(_lOpKey, "5", "", "", "", "", 0)
            _sComm += " <table class='TableData' style='width:100%;'>"
            If _dt.Rows.Count > 0 Then
                _sComm += "<tr><td  class='PrintSubTitle'>Review of systems</td><td>&nbsp;</td></tr>"

            End If
            If _dt.Rows.Count > 0 Then
                For Each tRow As DataRow In _dt.Rows
                    _sComm += "<td align='left' style='white-space:normal;'>" & HtmlText(tRow("DESCRIPTION")) & "</td>"
                    _sComm += "<td align='left' style='white-space:normal;'>" & HtmlText(tRow("REMARKS")) & "</td></tr>"
                Next
            Else
                If _OPConsultDto.GeneralExam.Length > 0 Then
                    _sComm += "<tr><td  class='PrintSubTitle'>General Examination</td><td>&nbsp;</td></tr>"

                    _sComm += "<tr><td style='white-space:normal;'>" & HtmlText(_OPConsultDto.GeneralExam) & "</td></tr>"
                End If

            End If

            ' Category "6" rows are listed under Physical Examination; with none, the
            ' consultation's LocalExam text appears under Local Examination.
            _dt = _biz.LoadCompExam(_lOpKey, "6", "", "", "", "", 0)
            If _dt.Rows.Count > 0 Then
                _sComm += "<tr ><td  class='PrintSubTitle'>Physical Examination</td><td>&nbsp;</td></tr>"

            End If
            If _dt.Rows.Count > 0 Then

                For Each tRow As DataRow In _dt.Rows
                    _sComm += "<tr><td align='left' style='white-space:normal;'>" & HtmlText(tRow("DESCRIPTION")) & "</td>"
                    _sComm += "<td align='left' style='white-space:normal;'>" & HtmlText(tRow("REMARKS")) & "</td></tr>"

                Next
            Else
                If _OPConsultDto.LocalExam.Length > 0 Then
                    _sComm += "<tr><td class='PrintSubTitle'>Local Examination</td></tr>"
                    _sComm += "<tr><td colspan='2' style='white-space:normal;'>" & HtmlText(_OPConsultDto.LocalExam) & "</td></tr>"
                End If

            End If
            _sComm += "</table>"

            If _sComm <> "" Then
                _sdata = _sdata.Replace("[Complaints]", _sComm)
            Else
                _sdata = _sdata.Replace("[Complaints]", "")
            End If
        End If
        ' Returns the filled template; a token whose condition was not met, such as patient fields
        ' with no patient row, stays literally in the text.
        getCovertedData = _sdata
    End Function

    ''' <summary>
    ''' Nothing and DBNull become an empty string; any other value is converted with ToString and
    ''' then HTML-encoded, so "A &amp; B" becomes "A &amp;amp; B". Values inserted without this call
    ''' go into the HTML unencoded.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return HttpUtility.HtmlEncode(value.ToString())
    End Function
End Class
