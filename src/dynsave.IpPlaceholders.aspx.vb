Imports System.IO
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data
Imports System.Globalization


Partial Class ChecklistSave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills a print template by replacing bracketed placeholders in _sdata. Patient, insurance,
    ''' appointment, hospital and doctor fields are filled first. Then HTML blocks built from
    ''' diagnosis, allergy, vitals, nursing note, prescription, order, rounds and care-plan data are
    ''' inserted for one inpatient consultation. That consultation is found from the request's IPno,
    ''' DoCode and admit date plus the hidden patient number. String.Replace swaps every occurrence
    ''' of a placeholder. The list sections are queried only when their placeholder appears in the
    ''' text. The filled text is returned, or Nothing once an exception inside the Try has been
    ''' logged.
    ''' </summary>
    Private Function getCovertedDataIP(ByVal _sdata As String, ByVal _dtPatDetails As DataTable) As String
        Dim _emrItemBLL As New EMRItemBLL
        Dim _dt As DataTable = New DataTable
        Dim _sb As New StringBuilder
        ' _ipConsult is loaded once and then drives most later queries. Its OpnKey, VisitSlNo,
        ' VisitDate, DoctorCode and PatientNo, and its free-text other diagnosis, advice and
        ' investigation fields, are all read below.
        Dim _ipConsult As New IPConsultDto
        Dim _ipconsultBLL As New IPConsultBLL
        ' Only DefaultUnitOfTemp is read from these settings, and it decides the temperature
        ' column header in both vitals tables.
        Dim _hosSettingsDto As New HospitalSettingsDto
        Dim _SettingsBll As New SettingsBLL
        Dim _hospitalBLL As New HospitalBLL
        Dim _docbll As New DoctorBLL
        Dim _doctorDto As New DoctorDto
        Dim _docCriteria As New Criteria
        ' One rounds BLL instance serves both the Progress Notes and the Care Plan sections, which
        ' run the same rounds query.
        Dim _ipVisitedBLL As New IpPatientRoundsBLL
        Dim _dtdoc As New DataTable
        Dim _procDate As Date
        Dim _age As String
        ' Running number for allergy lines; it is reset to 1 before each allergy group so every
        ' group starts its own numbering.
        Dim _allergyNo As Integer
        ' Serial number for prescription rows; it is also reset in the rounds sections, though
        ' only the prescription table prints it.
        Dim _slNo As Integer

        ' The date check sits before the Try, so an exception thrown here is not logged by this
        ' method and goes straight to the caller. For module NS an unreadable AdmitDate throws.
        ' For any other module a failed conversion is ignored and _procDate keeps its default
        ' value, which is still passed to the consultation lookup. Request lookups by key are
        ' case-insensitive, so "Admitdate" reads the same value as "AdmitDate".
        If Request("Cmodule") = "NS" Then
            If (Not _genFun.ConvertToDate(Request("AdmitDate"), _procDate, "dd/MM/yyyy")) Then
                Throw New Exception("Invalid Admit Date")
            End If
        Else
            _genFun.ConvertToDate(Request("Admitdate"), _procDate, "dd/MM/yyyy")
        End If

        Try
            ' Settings are read before any section is built because both vital-sign tables need
            ' the temperature unit for their headers.
            _hosSettingsDto = _SettingsBll.GetHospitalSettings

            ' The patient number comes from the page's hidden field, trimmed. It is reused by the
            ' consultation, diagnosis and allergy queries.
            Dim _patientNo As String = hdnPatientNo.Value.Trim
            ' The consultation is keyed by IPno, patient number, DoCode and the admit date parsed
            ' above. The remaining arguments are passed as empty strings and DateTime.MinValue.
            _ipConsult = _ipconsultBLL.GetIPConsultation(Request("IPno"), _patientNo, Request("DoCode"), _procDate, "", "", DateTime.MinValue)

            ' A zero OpnKey skips the diagnosis, prescription, progress-note and care-plan
            ' queries. Those sections then build from empty tables or are skipped.
            Dim _opnKey As Long = _ipConsult.OpnKey

            ' Every patient-level placeholder below is filled only when the patient table has at
            ' least one row, and only row 0 is ever read.
            If _dtPatDetails.Rows.Count > 0 Then
                ' The age text joins the non-zero parts with ", ". For example, PTN_YEARAGE 2,
                ' PTN_MONTHAGE 0 and PTN_DAYAGE 5 give "2 Years, 5 Days". The separator is added
                ' only when an earlier part is already in the string.
                If _dtPatDetails.Rows(0)("PTN_YEARAGE") > 0 Then
                    _age = _dtPatDetails.Rows(0)("PTN_YEARAGE") & " Years"
                End If
                If _dtPatDetails.Rows(0)("PTN_MONTHAGE") > 0 Then
                    If _age <> "" Then _age = _age & ", "
                    _age = _age & _dtPatDetails.Rows(0)("PTN_MONTHAGE") & " Months"
                End If
                If _dtPatDetails.Rows(0)("PTN_DAYAGE") > 0 Then
                    If _age <> "" Then _age = _age & ", "
                    _age = _age & _dtPatDetails.Rows(0)("PTN_DAYAGE") & " Days"
                End If
                ' Patient number goes in as stored, while the name is converted to proper case
                ' with StrConv so each word starts with a capital.
                _sdata = _sdata.Replace("[Patient#]", _dtPatDetails.Rows(0)("PT_NO"))
                _sdata = _sdata.Replace("[PatientName]", StrConv(_dtPatDetails.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase))
                _sdata = _sdata.Replace("[Age#]", _age)
                ' The stored sex code is turned into display text by GetGender before insertion.
                _sdata = _sdata.Replace("[Gender]", GetGender(_dtPatDetails.Rows(0)("PTC_SEX")))
                ' Date of birth, admission date and ward are replaced only when the column is not
                ' DBNull. Otherwise their placeholders remain in the text unchanged.
                If Not IsDBNull(_dtPatDetails.Rows(0)("PTD_DOB")) Then
                    _sdata = _sdata.Replace("[Date Of Birth]", _genFun.GetDateString(_dtPatDetails.Rows(0)("PTD_DOB"), "dd/MM/yyyy"))
                End If
                If Not IsDBNull(_dtPatDetails.Rows(0)("ADMITDATE")) Then
                    _sdata = _sdata.Replace("[Admission Date]", _genFun.GetDateString(_dtPatDetails.Rows(0)("ADMITDATE"), "dd/MM/yyyy"))
                End If
                If Not IsDBNull(_dtPatDetails.Rows(0)("NurStation")) Then
                    _sdata = _sdata.Replace("[Ward]", _dtPatDetails.Rows(0)("NurStation").ToString())
                End If
                _sdata = _sdata.Replace("[Marital Status]", _dtPatDetails.Rows(0)("MarritalStatus").ToString())
                _sdata = _sdata.Replace("[Occupation]", _dtPatDetails.Rows(0)("Occupation").ToString())
                _sdata = _sdata.Replace("[Religion]", _dtPatDetails.Rows(0)("Religion").ToString())
                _sdata = _sdata.Replace("[Mobile]", _dtPatDetails.Rows(0)("PTC_MOBILE").ToString())
                _sdata = _sdata.Replace("[Email]", _dtPatDetails.Rows(0)("PTC_EMAIL").ToString())
                ' The three local address lines are joined with HTML line breaks, so the template
                ' is treated as HTML. An empty line still produces its break.
                _sdata = _sdata.Replace("[Address]", _dtPatDetails.Rows(0)("PTC_LOADD1").ToString() & "<br/>" & _dtPatDetails.Rows(0)("PTC_LOADD2").ToString() & "<br/>" & _dtPatDetails.Rows(0)("PTC_LOADD3").ToString())
                _sdata = _sdata.Replace("[Nationality]", _dtPatDetails.Rows(0)("PTC_Nationality").ToString())
                Dim _Ins As New DataTable
                Dim _insBLL As New InsuranceBLL
                ' Insurance details are looked up only when INS_SLNO is neither DBNull nor an
                ' empty string. The lookup uses the patient number and that serial, and only the
                ' first returned row is used.
                If Not IsDBNull(_dtPatDetails.Rows(0)("INS_SLNO")) Then
                    If _dtPatDetails.Rows(0)("INS_SLNO") <> "" Then
                        _Ins = _insBLL.LoadInsuranceDetails(_dtPatDetails.Rows(0)("PT_NO").ToString(), _dtPatDetails.Rows(0)("INS_SLNO").ToString())
                        If _Ins.Rows.Count > 0 Then
                            ' IIf evaluates both of its value arguments before choosing one, so
                            ' every column named in these calls must exist in the insurance table
                            ' even when only one is used. The TPA name is preferred, and the
                            ' insurance company is used when it is DBNull.
                            _sdata = _sdata.Replace("[Insurance]", IIf(IsDBNull(_Ins.Rows(0)("TPANAME")) = False, _Ins.Rows(0)("TPANAME"), _Ins.Rows(0)("INSCOMPANY")))
                            _sdata = _sdata.Replace("[Card NO.]", IIf(IsDBNull(_Ins.Rows(0)("INC_MEMBERID")) = False, _Ins.Rows(0)("INC_MEMBERID"), ""))
                            _sdata = _sdata.Replace("[Policy NO.]", IIf(IsDBNull(_Ins.Rows(0)("INS_POLICYNO")) = False, _Ins.Rows(0)("INS_POLICYNO"), ""))
                            ' The deduction falls back in three steps: the deduction amount, then
                            ' the deduction percent, then the literal "0". For example, with the
                            ' amount DBNull and the percent 10, the text becomes "10".
                            _sdata = _sdata.Replace("[Deduction]", IIf(IsDBNull(_Ins.Rows(0)("OP_DEDUCTAMT")) = False, _Ins.Rows(0)("OP_DEDUCTAMT"), IIf(IsDBNull(_Ins.Rows(0)("OPN_DEDUCTPER")) = False, _Ins.Rows(0)("OPN_DEDUCTPER"), "0")))
                            _sdata = _sdata.Replace("[Insurance Expiry Date]", IIf(IsDBNull(_Ins.Rows(0)("IND_PTO")) = False, _Ins.Rows(0)("IND_PTO"), ""))
                        End If
                    End If
                End If

                ' The appointment time is looked up only when the request carries a non-empty
                ' VisitNo and the patient row has a non-empty BK_SLNO. Every other path, including
                ' no appointment row found, blanks the placeholder.
                If Request("VisitNo") <> "" Then
                    Dim _apptBll As New AppointmentBLL
                    Dim _dtAppt As New DataTable
                    Dim _apptSlNo As Long

                    If _dtPatDetails.Rows(0)("BK_SLNO").ToString <> "" Then
                        ' BK_SLNO is read as a string and converted with CLng. The lookup also
                        ' uses the hospital code held in session under "HoCode".
                        _apptSlNo = CLng(_dtPatDetails.Rows(0)("BK_SLNO").ToString)
                        _dtAppt = _apptBll.GetAppointmentInfo(_apptSlNo, HttpContext.Current.Session.Item("HoCode").ToString, "", "S")
                        If _dtAppt.Rows.Count > 0 Then
                            _sdata = _sdata.Replace("[Appointment Time]", IIf((_dtAppt.Rows(0)("AppnTime").ToString = ""), _
                     "", _
                     _dtAppt.Rows(0)("AppnTime").ToString))
                        Else
                            _sdata = _sdata.Replace("[Appointment Time]", "")

                        End If
                    Else
                        _sdata = _sdata.Replace("[Appointment Time]", "")

                    End If

                Else
                    _sdata = _sdata.Replace("[Appointment Time]", "")
                End If
                ' RegDate is inserted with ToString, not a fixed format. Its date layout therefore
                ' follows the server's current culture, unlike the dd/MM/yyyy dates above.
                _sdata = _sdata.Replace("[Patient Registered Date]", IIf((_dtPatDetails.Rows(0)("RegDate").ToString = ""), _
                     "", _
                     _dtPatDetails.Rows(0)("RegDate").ToString))
                ' In VB, comparing a string with Nothing is true for both Nothing and "", so
                ' either gives an empty visit number. The request value is HTML-encoded because it
                ' is placed into HTML output.
                _sdata = _sdata.Replace("[Visit NO.]", IIf((Request("VisitNo") = Nothing), _
                    "", _
                    HttpUtility.HtmlEncode(Request("VisitNo"))))

                _sdata = _sdata.Replace("[Company]", IIf((_dtPatDetails.Rows(0)("ORGANISATION").ToString = ""), _
                     "", _
                     _dtPatDetails.Rows(0)("ORGANISATION").ToString))
                ' The emergency contact is filled from the same PTC_MOBILE column as [Mobile], so
                ' both placeholders show the same number.
                _sdata = _sdata.Replace("[Emergency Contact]", IIf((_dtPatDetails.Rows(0)("PTC_MOBILE").ToString = ""), _
                     "", _
                     _dtPatDetails.Rows(0)("PTC_MOBILE").ToString))
                _sdata = _sdata.Replace("[Emirates ID]", IIf((_dtPatDetails.Rows(0)("PTC_CIVILCARDNO").ToString = ""), _
                     "", _
                     _dtPatDetails.Rows(0)("PTC_CIVILCARDNO").ToString))
                _sdata = _sdata.Replace("[Passport NO.]", IIf((_dtPatDetails.Rows(0)("PassportNo").ToString = ""), _
                    "", _
                    _dtPatDetails.Rows(0)("PassportNo").ToString))

                _sdata = _sdata.Replace("[Issues Place]", IIf((_dtPatDetails.Rows(0)("PassportIssuePlace").ToString = ""), _
                    "", _
                    _dtPatDetails.Rows(0)("PassportIssuePlace").ToString))
                _sdata = _sdata.Replace("[Passport Expiry Date]", IIf((_dtPatDetails.Rows(0)("PassportExpiry").ToString = ""), _
                     "", _
                     _dtPatDetails.Rows(0)("PassportExpiry").ToString))
            End If

            ' Print date and time come from the server clock at the moment of this call. "hh" with
            ' "tt" gives a 12-hour clock with an AM/PM marker.
            _sdata = _sdata.Replace("[Print Date]", _genFun.GetDateString(Date.Now, "dd/MM/yyyy"))
            _sdata = _sdata.Replace("[Print Time]", _genFun.GetDateString(Date.Now, "hh:mm:ss tt"))

            ' The patient table variable is reused for the hospital table, so any read of a
            ' patient column must be placed before this line.
            _dtPatDetails = _hospitalBLL.RetrieveAsDt()
            If _dtPatDetails.Rows.Count > 0 Then
                _sdata = _sdata.Replace("[Hospital Name]", _dtPatDetails.Rows(0)("HospitalName").ToString())
                ' Four hospital address lines are joined with HTML line breaks, the same way the
                ' patient address is built.
                _sdata = _sdata.Replace("[Hospital Address]", _dtPatDetails.Rows(0)("HospitalAddress1").ToString() & "<br/>" & _dtPatDetails.Rows(0)("HospitalAddress2").ToString() & "<br/>" & _dtPatDetails.Rows(0)("HospitalAddress3").ToString() & "<br/>" & _dtPatDetails.Rows(0)("HospitalAddress4").ToString())
                _sdata = _sdata.Replace("[Hospital Email]", _dtPatDetails.Rows(0)("HospitalEmail").ToString())
            End If

            ' The criteria object is cleared and then given a single DoCode equality filter taken
            ' from the request. ElementAtOrDefault(0) takes the first matching doctor, or the
            ' type's default when nothing matches.
            _docCriteria.Clear()
            _docCriteria.Add("DoCode", "=", Request("DoCode"), "")
            _doctorDto = _docbll.Retrieve(_docCriteria).ElementAtOrDefault(0)

            _sdata = _sdata.Replace("[DoctorName]", _doctorDto.DocName)
            _sdata = _sdata.Replace("[Qualification]", _doctorDto.DocQualification)
            _sdata = _sdata.Replace("[Speciality]", _doctorDto.Speciality)
            _sdata = _sdata.Replace("[Doctor Registraion No]", _doctorDto.DocRegNo)

            'Start:  Add Rounds Notes to print form
            Dim _sRounds As String = ""

            ' For a Long, comparing with Nothing is the same as comparing with zero. The rounds
            ' header and the whole Diagnosis section therefore depend on a non-zero OpnKey, and
            ' without it [Diagnosis] is not touched here.
            If _opnKey <> Nothing Then
                ' The doctor is looked up by the consultation's own DoctorCode, with single quotes
                ' doubled so the code can sit inside the quoted filter text. Only DocName from the
                ' first row is used.
                _dtdoc = _docbll.GetDatatable("A.DO_CODE = '" + Replace(_ipConsult.DoctorCode, "'", "''") + "'", "", "", "")
                ' The rounds header shows the visit date as dd/MM/yyyy and the doctor's name.
                ' Because _sRounds already holds this header, the [Diagnosis] replacement below
                ' always includes it, even when there is no diagnosis data.
                _sRounds += "<div style='box-shadow: 1px 1px 2px 3px #7ABDF1;padding: 10px;position: relative;'class='LGShadow' width='100%'><span style='display:inline-block;width:12%;'>Rounds Date</span>:<span style='display:inline-block;width:12%;'>" & Format(_ipConsult.VisitDate, "dd/MM/yyyy") & "</span>Doctor: Dr. " & _dtdoc.Rows(0)("DocName").ToString & ""
                _sRounds += "</div>"
                If _sdata.IndexOf("[Diagnosis]") > 0 Then
                    'FOR PATIENT DIAGNOSIS
                    Dim _ipdiagBLL As New IpDiagnosisBLL
                    Dim secondaryDiagCapt As Boolean = False
                    ' Diagnoses are loaded for the hidden-field patient number and this
                    ' consultation's OpnKey. Other filters are passed as Nothing or empty strings.
                    _dt = _ipdiagBLL.LoadDiagnosis(_patientNo, _opnKey, Nothing, "", "", "")

                    ' The diagnosis box is opened when either coded diagnosis rows exist or the
                    ' consultation's other-diagnosis text is non-blank after trimming.
                    If (_dt IsNot Nothing AndAlso _dt.Rows.Count > 0) Or _ipConsult.IPOthrDiagnosis.Trim().Length > 0 Then
                        _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow'>"
                        _sRounds += "<h4>Diagnosis </h4>"
                        Dim ipPDiagFlag As Boolean = False

                        Dim _drDiag As DataRow

                        ' Select with sort "ICD_LEVEL" returns rows in ascending level order, so
                        ' level-1 rows come first under a single Principal caption and level-2
                        ' rows follow under a single Secondary caption. For example, levels 2, 1,
                        ' 2 print as the Principal caption, one row, the Secondary caption, then
                        ' two rows. Rows at any other level print without a caption.
                        For Each _drDiag In _dt.Select("", "ICD_LEVEL")
                            If _drDiag("ICD_LEVEL") = 2 And Not secondaryDiagCapt Then
                                secondaryDiagCapt = True
                                _sRounds += "<div class='SubText'> Secondary Diagnosis </div><br />"
                            ElseIf _drDiag("ICD_LEVEL") = 1 AndAlso Not ipPDiagFlag Then
                                _sRounds += "<div class='SubText'> Principal Diagnosis </div><br />"
                                ipPDiagFlag = True
                            End If
                            _sRounds += "<article>"
                            ' Rows whose ICD_TYPE is 1 get a "? " prefix before the code.
                            If _drDiag("ICD_TYPE") = 1 Then
                                _sRounds += "? "
                            End If
                            ' Code and description are appended as stored, without HTML encoding.
                            _sRounds = _sRounds & _drDiag("ICD_CODE") & "</b> - " & _drDiag("ICD_DESC") & " </article>"
                        Next

                        If _ipConsult.IPOthrDiagnosis.Trim().Length > 0 Then
                            _sRounds += "<div class='SubText'> Other Diagnosis </div><br />"
                            _sRounds += "<article style='word-break: break-word;'>"
                            ' The other-diagnosis text is free text, so it is trimmed and
                            ' HTML-encoded before it goes into the markup.
                            _sRounds += HttpUtility.HtmlEncode(_ipConsult.IPOthrDiagnosis.Trim())
                            _sRounds += "</article>"
                        End If

                        If _dt.Rows.Count > 0 Or _ipConsult.IPOthrDiagnosis.Trim().Length > 0 Then
                            _sRounds += "</div>"
                            _sRounds += "</div>"
                        End If
                    End If
                    If _sRounds <> "" Then
                        _sdata = _sdata.Replace("[Diagnosis]", _sRounds)
                    Else
                        _sdata = _sdata.Replace("[Diagnosis]", "")
                    End If
                End If
            End If
            'End:  Add Rounds Notes to print form

            'Start:  Add Patient Alleriges to print form
            _sRounds = ""
            ' The allergy section is built only when its placeholder is present. _sRounds was
            ' emptied just before, so the rounds header does not carry over here.
            If _sdata.IndexOf("[Allergies]") > 0 Then
                Dim _allergiesBll As New AllergiesBLL
                Dim _allergyXDt As New DataTable
                ' Two tables are read for the patient with the same limit argument but different
                ' type flags. _dt supplies drug rows with GenericName and MedicineItem, and
                ' _allergyXDt supplies rows with ALLERGYTYPE, ALGYTYPE and OtherAllergy.
                _dt = _allergiesBll.RetrieveAsDt(_patientNo, 50, "D")
                _allergyXDt = _allergiesBll.RetrieveAsDt(_patientNo, 50, "X")




                ' The wrapper is opened when either table has rows. The same condition closes it
                ' further down, which keeps the opened and closed divs in step.
                If (_dt IsNot Nothing AndAlso _dt.Rows.Count > 0) Or _allergyXDt.Rows.Count > 0 Then
                    _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow '>"
                    _sRounds += "<h4 style='background-color: orange;'>Allergies </h4>"
                    _sRounds += "<div class='DashContent' style='margin-bottom: 0px;' >"
                End If

                Dim _allergyrows As DataRow

                If _dt.Rows.Count > 0 Then
                    _sRounds += "<div class='SubText'> Drug Allergies </div><br />"
                End If

                _allergyNo = 1
                For Each _allergyrows In _dt.Rows
                    ' Each drug line is numbered and proper-cased. For example, GenericName "abc"
                    ' with MedicineItem "xyz" gives "1. Abc (Xyz) ". A DBNull MedicineItem drops
                    ' the bracketed part, and the text is not HTML-encoded.
                    _sRounds += "<article>" & _allergyNo & ". " & StrConv(_allergyrows("GenericName") & IIf(IsDBNull(_allergyrows("MedicineItem")), "", " (" & _allergyrows("MedicineItem") & ") "), VbStrConv.ProperCase) & "</article>"
                    _allergyNo = _allergyNo + 1
                Next
                ' Five passes over _allergyXDt follow, one for each ALLERGYTYPE in the fixed order
                ' E, F, P, S, O. Each pass restarts numbering at 1 and takes its caption from
                ' ALGYTYPE of its first matching row. For example, rows typed F, E, F print the E
                ' caption with "1.", then the F caption with "1." and "2.". Rows of any other type
                ' are never printed but still count toward opening the wrapper.
                _allergyNo = 1
                For Each _allergyrows In _allergyXDt.Rows
                    If _allergyrows("ALLERGYTYPE") = "E" Then
                        If _allergyNo = 1 Then
                            _sRounds = _sRounds & "<div class='SubText'> " & _allergyrows("ALGYTYPE") & " </div><br />"
                        End If

                        ' OtherAllergy is proper-cased and then HTML-encoded, unlike the drug
                        ' names above, which are proper-cased only.
                        _sRounds += "<article>" & _allergyNo & ". " & HttpUtility.HtmlEncode(StrConv(_allergyrows("OtherAllergy"), VbStrConv.ProperCase)) & "</article>"

                        _allergyNo = _allergyNo + 1
                    End If
                Next
                _allergyNo = 1
                ' Same pattern as the previous pass, restricted to type F rows.
                For Each _allergyrows In _allergyXDt.Rows
                    If _allergyrows("ALLERGYTYPE") = "F" Then
                        If _allergyNo = 1 Then
                            _sRounds = _sRounds & "<div class='SubText'> " & _allergyrows("ALGYTYPE") & " </div><br />"
                        End If

                        _sRounds += "<article>" & _allergyNo & ". " & HttpUtility.HtmlEncode(StrConv(_allergyrows("OtherAllergy"), VbStrConv.ProperCase)) & "</article>"

                        _allergyNo = _allergyNo + 1
                    End If
                Next

                _allergyNo = 1
                ' Same pattern, restricted to type P rows.
                For Each _allergyrows In _allergyXDt.Rows
                    If _allergyrows("ALLERGYTYPE") = "P" Then
                        If _allergyNo = 1 Then
                            _sRounds = _sRounds & "<div class='SubText'> " & _allergyrows("ALGYTYPE") & " </div><br />"
                        End If

                        _sRounds += "<article>" & _allergyNo & ". " & HttpUtility.HtmlEncode(StrConv(_allergyrows("OtherAllergy"), VbStrConv.ProperCase)) & "</article>"

                        _allergyNo = _allergyNo + 1
                    End If
                Next

                _allergyNo = 1
                ' Same pattern, restricted to type S rows.
                For Each _allergyrows In _allergyXDt.Rows
                    If _allergyrows("ALLERGYTYPE") = "S" Then
                        If _allergyNo = 1 Then
                            _sRounds = _sRounds & "<div class='SubText'> " & _allergyrows("ALGYTYPE") & " </div><br />"
                        End If

                        _sRounds += "<article>" & _allergyNo & ". " & HttpUtility.HtmlEncode(StrConv(_allergyrows("OtherAllergy"), VbStrConv.ProperCase)) & "</article>"

                        _allergyNo = _allergyNo + 1
                    End If
                Next
                _allergyNo = 1
                ' Same pattern, restricted to type O rows.
                For Each _allergyrows In _allergyXDt.Rows
                    If _allergyrows("ALLERGYTYPE") = "O" Then
                        If _allergyNo = 1 Then
                            _sRounds = _sRounds & "<div class='SubText'> " & _allergyrows("ALGYTYPE") & " </div><br />"
                        End If

                        _sRounds += "<article>" & _allergyNo & ". " & HttpUtility.HtmlEncode(StrConv(_allergyrows("OtherAllergy"), VbStrConv.ProperCase)) & "</article>"

                        _allergyNo = _allergyNo + 1
                    End If
                Next

                ' Closes the two divs opened at the wrapper, under the identical row-count
                ' condition.
                If _dt.Rows.Count > 0 Or _allergyXDt.Rows.Count > 0 Then
                    _sRounds += "</div>"
                    _sRounds += "</div>"
                End If
                ' When neither table had rows, nothing was appended, so the placeholder is simply
                ' removed.
                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Allergies]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Allergies]", "")
                End If
            End If
            'End:  Add Patient Alleriges to print form

            'Start:  Add Patient Vital Signs to print form

            _sRounds = ""
            ' The vital-signs table is built only when its placeholder is present in the text.
            If _sdata.IndexOf("[Vital Signs]") > 0 Then
                Dim _ipVitalSigns As New IPVitalSignsBLL
                ' With a visit serial on the consultation, vitals are read by that serial and the
                ' visit date. Otherwise they are read by the request's IPno with DateTime.MinValue
                ' as the date. The "N" flag is the same in both calls.
                If _ipConsult.VisitSlNo IsNot Nothing Then
                    _dt = _ipVitalSigns.GetIPPatientVitals(_ipConsult.VisitSlNo, _ipConsult.VisitDate, "N")
                Else
                    _dt = _ipVitalSigns.GetIPPatientVitals(Request("IPno"), System.DateTime.MinValue, "N")
                End If


                ' The box header and the table are written under two identical null-and-row
                ' checks. Together they open two divs that are closed after the table.
                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow W98' style='overflow: visible'> "
                        _sRounds += "<h4>Vital Signs</h4>"
                        _sRounds += "<div class='DashContent' style='margin-bottom: 0px; overflow: visible'>"


                    End If
                End If


                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<table class='TableData FS11 TableDataHover' style='width:100%;'>"
                        _sRounds += "<tr>"
                        _sRounds += "<td class='TableHead'>Time</td>"
                        _sRounds += "<td class='TableHead'>BP(mm/Hg)</td>"
                        _sRounds += "<td class='TableHead'>Pulse(/min)</td>"

                        ' The temperature header unit follows the hospital setting. In this table
                        ' the cell value is always read from the Temperature column, whichever
                        ' unit the header shows.
                        If _hosSettingsDto.DefaultUnitOfTemp = "C" Then
                            _sRounds += "<td class='TableHead'>TMP(<sup>o</sup>C)</td>"
                        Else
                            _sRounds += "<td class='TableHead'>TMP(<sup>o</sup>F)</td>"
                        End If

                        _sRounds += "<td class='TableHead'>RSP(/min)</td>"
                        _sRounds += "<td class='TableHead'>SPCO<sub>2</sub>(%)</td>"
                        _sRounds += "<td class='TableHead'>PCO<sub>2</sub>(%)</td>"
                        _sRounds += "<td class='TableHead'>CVP(mm/H<sub>2</sub>O)</td>"
                        _sRounds += "<td class='TableHead'>ETCO<sub>2</sub>(%)</td>"
                        _sRounds += "<td class='TableHead'>HCO<sub>3</sub>(%)</td>"
                        _sRounds += "<td class='TableHead'>pH(mol/L)</td>"
                        _sRounds += "</tr>"
                        Dim _drvitals As DataRow
                        For Each _drvitals In _dt.Rows
                            _sRounds += "<tr>"
                            _sRounds += "<td class='TableData'>"
                            ' Only the time of day is printed for each reading, using a 12-hour
                            ' clock with AM/PM.
                            _sRounds += _genFun.GetDateString(_drvitals("VTD_DATE"), "hh:mm:ss tt")
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            ' The BP cell shows only SBP. Each cell in this row stays empty when
                            ' its column is DBNull, and values are inserted without HTML encoding.
                            If Not IsDBNull(_drvitals("SBP")) Then
                                _sRounds &= _drvitals("SBP")
                            End If

                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            If Not IsDBNull(_drvitals("Pulse")) Then
                                _sRounds &= _drvitals("Pulse")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            If Not IsDBNull(_drvitals("Temperature")) Then
                                _sRounds &= _drvitals("Temperature")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            If Not IsDBNull(_drvitals("Respiration")) Then
                                _sRounds &= _drvitals("Respiration")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("SPO2")) Then
                                _sRounds &= _drvitals("SPO2")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("PCO2")) Then
                                _sRounds &= _drvitals("PCO2")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("CVP")) Then
                                _sRounds &= _drvitals("CVP")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("ETCO2")) Then
                                _sRounds &= _drvitals("ETCO2")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("HCO3")) Then
                                _sRounds &= _drvitals("HCO3")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("PH")) Then
                                _sRounds &= _drvitals("PH")
                            End If
                            _sRounds += "</td>"

                            _sRounds += "</tr>"

                        Next
                        _sRounds += "</table>"
                        _sRounds += "</div>"
                        _sRounds += "</div>"
                    End If
                End If

                ' If no vitals rows came back, _sRounds is still empty and the placeholder is
                ' removed.
                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Vital Signs]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Vital Signs]", "")
                End If
            End If
            'End:  Add Patient Vital Signs to print form

            'Start:  Add Patient Observations to print form

            _sRounds = ""
            ' The nurse-note table is built only when its placeholder is present in the text.
            If _sdata.IndexOf("[Nurse Notes]") > 0 Then
                Dim _nursenoteBll As New IPNursingNotesBLL
                Dim _procDateValue As Date
                ' Formatting the visit date as dd/MM/yyyy and parsing it back with the same
                ' pattern passes only the date part, at midnight, to the notes query.
                _genFun.ConvertToDate(_ipConsult.VisitDate.ToString("dd/MM/yyyy"), _procDateValue, "dd/MM/yyyy")
                ' Notes are read by the consultation's visit serial and that date. The last filter
                ' is passed as an empty string.
                _dt = _nursenoteBll.GetNursingNotes(_ipConsult.VisitSlNo, _procDateValue, "")
                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow' style='overflow: visible'> "
                        _sRounds += "<h4>Progress Notes : Nurses</h4>"
                        _sRounds += "<div class='DashContent' style='margin-bottom: 0px; overflow: visible'>"


                    End If
                End If


                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<table class='TableData FS11 TableDataHover' style='width:100%;'>"
                        _sRounds += "<tr>"
                        _sRounds += "<td class='TableHead'>Time</td>"
                        _sRounds += "<td class='TableHead'>Nurses Notes</td>"
                        _sRounds += "<td class='TableHead'>Action Plan</td>"
                        _sRounds += "<td class='TableHead'>Nurse</td>"
                        _sRounds += "</tr>"

                        Dim _drNote As DataRow
                        For Each _drNote In _dt.Rows

                            _sRounds += "<tr>"
                            _sRounds += "<td class='TableData'>"
                            _sRounds += _genFun.GetDateString(_drNote("NTD_DATE"), "hh:mm:ss tt")
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='word-break: break-word;'>"
                            ' The note and action-plan texts are HTML-encoded because they are
                            ' free text. The nurse name in the last column is inserted as stored.
                            If Not IsDBNull(_drNote("Nursing_Note")) Then
                                _sRounds &= HttpUtility.HtmlEncode(_drNote("Nursing_Note").ToString())
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'>"
                            If Not IsDBNull(_drNote("Planof_Action")) Then
                                _sRounds &= HttpUtility.HtmlEncode(_drNote("Planof_Action").ToString())
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'>"
                            If Not IsDBNull(_drNote("UseName")) Then
                                _sRounds &= _drNote("UseName")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "</tr>"

                        Next
                        _sRounds += "</table>"
                        _sRounds += "</div>"
                        _sRounds += "</div>"
                    End If
                End If

                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Nurse Notes]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Nurse Notes]", "")
                End If
            End If
            'End:  Add Patient Observations to print form

            'Start: Add Prescriptions to print form.

            _sRounds = ""
            _slNo = 0
            ' The prescription table is built only when its placeholder is present in the text.
            If _sdata.IndexOf("[Prescription]") > 0 Then
                Dim _medReqBLL As New IPMedicineRequestBLL
                Dim _drMedReg As DataRow
                Dim dValue As Double = 0
                Dim sAdvice As String = ""
                ' _dt is reset to an empty table, so the Rows.Count checks further down still work
                ' when OpnKey is zero and no query runs.
                _dt = New DataTable
                If _opnKey > 0 Then
                    ' Medicine requests are fetched by the consultation's OpnKey passed as a
                    ' string.
                    _dt = _medReqBLL.GetMedicineRequest(CStr(_ipConsult.OpnKey), "", False)
                End If

                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<div class='TSDashBoard SixtyPerW LGBorder LGShadow W98'>"
                        _sRounds += "<div class='DashContent' style='margin-bottom: 0px;' >"
                        _sRounds += "<table class='TableData FS11 TableDataHover' style='width: 100%;'>"
                        _sRounds += "<tr>"
                        _sRounds += "<td class='TableHead'>Sl#</td>"
                        _sRounds += "<td class='TableHead'>Medicine</td>"
                        _sRounds += "<td class='TableHead'>Dosage</td>"
                        _sRounds += "<td class='TableHead'>Frequency</td>"
                        _sRounds += "<td class='TableHead'>Route</td>"
                        _sRounds += "<td class='TableHead'>Period</td>"
                        _sRounds += "<td class='TableHead'>Remarks</td>"
                        _sRounds += "<td class='TableHead'>Status</td>"
                        _sRounds += "</tr>"
                        _slNo = 0

                        For Each _drMedReg In _dt.Rows
                            _slNo = _slNo + 1
                            sAdvice = ""

                            ' Val reads the leading number from the dosage text. For example, "2.5
                            ' ml" becomes 2.5. A DBNull dosage shows 0.
                            If Not IsDBNull(_drMedReg("Dosage")) Then
                                dValue = Val(_drMedReg("Dosage"))
                            Else
                                dValue = 0
                            End If


                            _sRounds += "<tr>"
                            _sRounds += "<td class='TableData'>" & _slNo & "</td>"
                            ' The medicine cell is "Generic (Brand)", with both names
                            ' proper-cased.
                            _sRounds += "<td class='TableData'>" & _
                                        StrConv(_drMedReg("GenericName"), VbStrConv.ProperCase) & _
                                        " (" & _
                                        StrConv(_drMedReg("MedicineName"), VbStrConv.ProperCase) & _
                                        ")" & _
                                        "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>" & dValue & " </td>"

                            _sRounds = _sRounds & "<td class='TableData'>" & _
                                        IIf(IsDBNull(_drMedReg("Frequency")), "", _drMedReg("Frequency")) & _
                                        "</td>"
                            _sRounds = _sRounds & "<td class='TableData'>" & _
                                        IIf(IsDBNull(_drMedReg("Route")), "", _drMedReg("Route")) & _
                                        "</td>"
                            ' A row with PeriodType "T" and Period 0 shows only PeriodTypeDesc.
                            ' Any other row shows the period number, a space, then the
                            ' description; for example, Period 5 gives "5 " followed by the
                            ' description. Either part is blank when DBNull.
                            If (Not IsDBNull(_drMedReg("PeriodType"))) AndAlso (_drMedReg("PeriodType") = "T") And (Not IsDBNull(_drMedReg("Period"))) AndAlso (_drMedReg("Period") = 0) Then
                                _sRounds = _sRounds & " <td class='TableData' style='text-align:left'>" & _
                                        IIf(IsDBNull(_drMedReg("PeriodTypeDesc")), "", _drMedReg("PeriodTypeDesc")) & _
                                        "</td>"
                            Else
                                _sRounds = _sRounds & " <td class='TableData' style='text-align:left'>" & _
                                        IIf(IsDBNull(_drMedReg("Period")), "", _drMedReg("Period")) & " " & _
                                        IIf(IsDBNull(_drMedReg("PeriodTypeDesc")), "", _drMedReg("PeriodTypeDesc")) & _
                                        "</td>"
                            End If

                            ' Remarks are HTML-encoded because they are free text. Frequency and
                            ' route are inserted as stored.
                            _sRounds = _sRounds & "<td class='TableData'>" & _
                                        IIf(IsDBNull(_drMedReg("Remarks")), "", HttpUtility.HtmlEncode(_drMedReg("Remarks").ToString())) & _
                                        "</td>"
                            ' ADV_STATUS 1, 2 and 3 map to Stop, Continue and Stop After Course.
                            ' Any other value leaves the status cell empty, because sAdvice is
                            ' cleared at the start of each row.
                            If _drMedReg("ADV_STATUS") = 1 Then
                                sAdvice = "Stop"
                            ElseIf _drMedReg("ADV_STATUS") = 2 Then
                                sAdvice = "Continue"
                            ElseIf _drMedReg("ADV_STATUS") = 3 Then
                                sAdvice = "Stop After Course"
                            End If
                            _sRounds += "<td class='TableData'>" & sAdvice & "</td>"
                            _sRounds += "</tr>"
                        Next
                        _sRounds += "</table>"
                    End If
                End If
                ' Other advice is appended after the table. When medicine rows exist it sits
                ' inside the wrapper divs; when there are none it stands alone.
                If _ipConsult.IPOthrAdvice.Trim().Length > 0 Then
                    _sRounds += "<div class='SubText'> Other Advices </div><br />"

                    _sRounds += "<article>"
                    _sRounds += HttpUtility.HtmlEncode(_ipConsult.IPOthrAdvice.Trim())
                    _sRounds += "</article>"
                End If
                ' Closes the two divs opened before the table, and only when rows exist, matching
                ' where they were opened.
                If _dt.Rows.Count > 0 Then
                    _sRounds += "</div>"
                    _sRounds += "</div>"
                End If
                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Prescription]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Prescription]", "")
                End If
            End If
            'End: Add Prescriptions to print form.

            'Start: Add Doctors Orders to print form.

            _sRounds = ""
            ' The orders section is built only when its placeholder is present in the text.
            If _sdata.IndexOf("[Doctors Orders]") > 0 Then

                Dim _invstBll As New IPInvestigationBLL

                Dim _invstDt As New DataTable
                Dim sProc As String = ""
                Dim sProcName As String = ""
                ' Investigations are loaded by OpnKey even when it is zero. The other filters are
                ' passed as Nothing or an empty string.
                _invstDt = _invstBll.LoadInvestigations(_opnKey, Nothing, Nothing, Nothing, Nothing, "")
                ' The box, header row and table are opened only when investigation rows exist. The
                ' table and divs are closed under the same condition below.
                If _invstDt.Rows.Count > 0 Then
                    _sRounds += "<div class='TSDashBoard LGBorder LGShadow W60 W98'>"
                    _sRounds += "<h4>Investigation Orders <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>"
                    _sRounds += "<div class='DashContent' style='margin-bottom: 0px;' >"
                    _sRounds += "<br/>"
                    _sRounds += "<table class='TableData' style='width:100%;'>"
                    _sRounds += "<tr>"
                    _sRounds += "<th class='TableHead' align='left' style='width:5px;'>Sl#</th>"
                    _sRounds += "<th class='TableHead' align='left;'  style='text-align:left;' >Time</th>"
                    _sRounds += "<th class='TableHead' align='left;'  style='text-align:left;' >Description</th>"
                    _sRounds += "<th class='TableHead' align='left' style='' >Remarks</th>"
                    _sRounds += "</tr>"
                End If
                Dim _orderNo As Integer
                Dim _drInvst As DataRow
                Dim _reqDate As Date
                ' Rows are sorted by PROCNAME ascending and then by ReqDate newest first. A bold
                ' group row is written each time PROCNAME differs from the previous row, so each
                ' group's heading appears once above its orders.
                For Each _drInvst In _invstDt.Select("", "PROCNAME Asc,ReqDate desc")
                    If Not _drInvst("PROCNAME") = sProc Then
                        sProc = _drInvst("PROCNAME")
                        _sRounds += "<tr>"
                        ' Two group names get longer labels: PROCEDURE shows as INVESTIGATIVE
                        ' PROCEDURE and TREATMENT as TREATMENT PROCEDURE. Any other name is shown
                        ' as stored.
                        If _drInvst("PROCNAME") = "PROCEDURE" Then
                            sProcName = "INVESTIGATIVE PROCEDURE"
                        ElseIf _drInvst("PROCNAME") = "TREATMENT" Then
                            sProcName = "TREATMENT PROCEDURE"
                        Else
                            sProcName = _drInvst("PROCNAME")
                        End If
                        _sRounds += "<td class='TableData' style='color:#000203;font-weight:bold;text-align:left;padding:5px;box-shadow: 1px 1px 1px 1px rgb(174, 215, 235);' colspan='4' >" & sProcName & "</td>"
                        _sRounds += "</tr>"
                        _sRounds += "<tr><td></td></tr>"
                    End If
                    ' _orderNo starts at the Integer default of 0 and is not reset per group, so
                    ' numbering runs across groups. For example, two PROCEDURE orders and one
                    ' TREATMENT order are numbered 1, 2 and 3.
                    _orderNo += 1
                    _sRounds += "<tr>"
                    _sRounds += "<td class='TableData'>" & _orderNo & "</td>"
                    ' ReqDate is parsed with a day-month-year, 12-hour pattern, and only the time
                    ' is printed, using invariant culture so the AM/PM marker does not depend on
                    ' the server's language.
                    _genFun.ConvertToDate(_drInvst("ReqDate"), _reqDate, "dd/MM/yyyy hh:mm:ss tt")
                    _sRounds += "<td class='TableData' style='text-align:left;'>" & _reqDate.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                    ' The description is proper-cased and the remarks are HTML-encoded; a DBNull
                    ' remark gives an empty cell.
                    _sRounds += "<td class='TableData' style='text-align:left;'>" & StrConv(_drInvst("Description"), VbStrConv.ProperCase) & "</td>"
                    _sRounds = _sRounds & "<td class='TableData' style='word-break:break-word;'>" & IIf(IsDBNull(_drInvst("Remarks")), "", HttpUtility.HtmlEncode(_drInvst("Remarks").ToString())) & "</td>"
                    _sRounds += "</tr>"
                Next
                If _invstDt.Rows.Count > 0 Then
                    _sRounds += "</table>"
                End If

                ' The consultation's other-investigation text gets its own small table,
                ' HTML-encoded. It is placed inside the wrapper when order rows exist and stands
                ' alone otherwise.
                If _ipConsult.IPOthrInvestigation.Length > 0 Then
                    _sRounds += "<table style='width:100%;margin-top:10px;margin-bottom:10px;'>"
                    _sRounds += "<tr>"
                    _sRounds += "<td class='TableData' style='width:50%;font-weight:bold;font-size:12px;color:Maroon;border-bottom:1px solid silver;'>Other&nbsp;Investigations&nbsp;:&nbsp;</td>"
                    _sRounds += "</tr>"
                    _sRounds += "<tr>"
                    _sRounds += "<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:Maroon;word-break:break-word;'>" & HttpUtility.HtmlEncode(_ipConsult.IPOthrInvestigation) & "</td>"
                    _sRounds += "</tr>"
                    _sRounds += "</table>"
                End If
                If _invstDt.Rows.Count > 0 Then
                    _sRounds += "</div>"
                    _sRounds += "</div>"
                End If

                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Doctors Orders]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Doctors Orders]", "")
                End If
            End If

            'End: Add Doctors Orders to print form

            'Start: Add Doctors Notes to print form

            _sRounds = ""
            ' The doctor progress-note table is built only when its placeholder is present in the
            ' text.
            If _sdata.IndexOf("[Progress Notes]") > 0 Then
                _dt = New DataTable
                If _opnKey > 0 Then
                    ' Rounds are fetched only for a positive OpnKey, using the consultation's own
                    ' patient number rather than the hidden field.
                    _dt = _ipVisitedBLL.GetRoundsofDoctor(_ipConsult.OpnKey, _ipConsult.PatientNo, 0, "S", "", "", "", "N")
                End If

                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow W98'>"
                        _sRounds += "<h4>Progress Notes : Doctor </h4>"
                        _sRounds += "<div class='DashContent' style='margin-bottom: 0px;' >"
                        _sRounds += "<br/>"
                        _sRounds += "<br/>"
                        _sRounds += "<table class='TableData FS11 TableDataHover' style='width: 100%;'>"
                        _sRounds += "<tr>"
                        _sRounds += "<td class='TableHead'>Date</td>"
                        _sRounds += "<td class='TableHead'>Rounds Visit Time</td>"
                        _sRounds += "<td class='TableHead'>Doctor Notes</td>"
                        _sRounds += "<td class='TableHead'>Remarks</td>"
                        _sRounds += "<td class='TableHead'>Prepared By</td>"
                        _sRounds += "</tr>"
                        _slNo = 0

                        Dim _drRounds As DataRow
                        For Each _drRounds In _dt.Rows

                            _sRounds += "<tr>"
                            _sRounds += "<td class='TableData'>"
                            ' Date and time both come from IRD_ROUNDSDATE when present, otherwise
                            ' from VSD_DATE. When both are DBNull the cells stay empty.
                            If Not IsDBNull(_drRounds("IRD_ROUNDSDATE")) Then
                                _sRounds += _genFun.GetDateString(_drRounds("IRD_ROUNDSDATE"), "dd/MM/yyyy")
                            ElseIf Not IsDBNull(_drRounds("VSD_DATE")) Then
                                _sRounds += _genFun.GetDateString(_drRounds("VSD_DATE"), "dd/MM/yyyy")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'>"
                            If Not IsDBNull(_drRounds("IRD_ROUNDSDATE")) Then
                                _sRounds += _genFun.GetDateString(_drRounds("IRD_ROUNDSDATE"), "hh:mm:ss tt")
                            ElseIf Not IsDBNull(_drRounds("VSD_DATE")) Then
                                _sRounds += _genFun.GetDateString(_drRounds("VSD_DATE"), "hh:mm:ss tt")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'>"
                            ' The notes cell joins the present fields, each followed by a comma.
                            ' For example, pain "A", sleep "B", drainage "D" and drainage volume
                            ' 50 give "A,B,D - 50 ML,". A DBNull or zero volume adds just ","
                            ' after the drainage text.
                            If Not IsDBNull(_drRounds("IRC_PAIN")) Then
                                _sRounds = _sRounds & _drRounds("IRC_PAIN") & ","
                            End If
                            If Not IsDBNull(_drRounds("IRC_SLEEP")) Then
                                _sRounds = _sRounds & _drRounds("IRC_SLEEP") & ","
                            End If
                            If Not IsDBNull(_drRounds("IRC_MOTION")) Then
                                _sRounds = _sRounds & _drRounds("IRC_MOTION") & ","
                            End If
                            If Not IsDBNull(_drRounds("IRC_URINE")) Then
                                _sRounds = _sRounds & _drRounds("IRC_URINE") & ","
                            End If
                            If Not IsDBNull(_drRounds("IRC_DRAINAGE")) Then
                                _sRounds &= _drRounds("IRC_DRAINAGE")
                            End If
                            If Not IsDBNull(_drRounds("IRN_DRAINAGEVOL")) Then
                                If _drRounds("IRN_DRAINAGEVOL") > 0 Then
                                    _sRounds = _sRounds & " - " & _drRounds("IRN_DRAINAGEVOL") & " ML" & ","
                                Else
                                    _sRounds += ","
                                End If
                            Else
                                _sRounds += ","
                            End If
                            If Not IsDBNull(_drRounds("IRC_DRESSING")) Then
                                _sRounds = _sRounds & _drRounds("IRC_DRESSING") & ","
                            End If

                            _sRounds += "</b> "
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'  style='word-break: break-word;'>"
                            ' Remarks are HTML-encoded free text, and DOC_NAME fills the Prepared
                            ' By column.
                            If Not IsDBNull(_drRounds("IRC_REMARKS")) Then
                                _sRounds &= HttpUtility.HtmlEncode(_drRounds("IRC_REMARKS").ToString())
                            End If
                            _sRounds += "</td>"

                            _sRounds += "<td class='TableData'>"
                            If Not IsDBNull(_drRounds("DOC_NAME")) Then
                                _sRounds &= _drRounds("DOC_NAME")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "</tr>"
                        Next
                        _sRounds += "</table>"
                    End If
                End If
                If _dt.Rows.Count > 0 Then
                    _sRounds += "</div>"
                    _sRounds += "</div>"
                End If
                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Progress Notes]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Progress Notes]", "")
                End If
            End If

            'End: Add Doctors Notes to print form

            'Start: Add Care Plan to print form
            _sRounds = ""
            ' The care plan repeats the same rounds query used for progress notes and shows only
            ' the rows that carry care-plan data.
            If _sdata.IndexOf("[Care Plan]") > 0 Then
                _dt = New DataTable
                If _opnKey > 0 Then
                    _dt = _ipVisitedBLL.GetRoundsofDoctor(_ipConsult.OpnKey, _ipConsult.PatientNo, 0, "S", "", "", "", "N")
                End If

                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        ' The care-plan box and header are written only if at least one row has
                        ' diet, nutrition, posted-for or desired-outcome data, or a non-zero pain
                        ' score.
                        If _dt.Select("IRC_DIET is not null or irn_painscore<>0 or irc_nutrition  is not null or irc_posted  is not null or irc_desired  is not null", "").Length > 0 Then
                            _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow W98'>"
                            _sRounds += "<h4>Care Plan</h4>"
                            _sRounds += "<div class='DashContent' style='margin-bottom: 0px;' >"
                            _sRounds += "<br/>"
                            _sRounds += "<br/>"
                            _sRounds += "<table class='TableData FS11 TableDataHover' style='width: 100%;'>"
                            _sRounds += "<tr>"
                            _sRounds += "<td class='TableHead'>Date</td>"
                            _sRounds += "<td class='TableHead'>Rounds Visit Time</td>"
                            _sRounds += "<td class='TableHead'>Diet</td>"
                            _sRounds += "<td class='TableHead'> Pain Score</td>"
                            _sRounds += "<td class='TableHead'>Nutrition</td>"
                            _sRounds += "<td class='TableHead'>Posted For</td>"
                            _sRounds += "<td class='TableHead'> Desired Outcome</td>"
                            _sRounds += "<td class='TableHead'> Prepared By</td>"
                            _sRounds += "</tr>"
                        End If
                        _slNo = 0
                        Dim _drRounds As DataRow
                        For Each _drRounds In _dt.Rows
                            ' This per-row test mirrors the Select filter above, so only rows
                            ' counted by that filter get a table row.
                            If Not IsDBNull(_drRounds("IRC_DIET")) Or Not Val(_drRounds("irn_painscore")) = 0 Or Not IsDBNull(_drRounds("irc_nutrition")) Or Not IsDBNull(_drRounds("irc_posted")) Or Not IsDBNull(_drRounds("irc_desired")) Then
                                _slNo += 1
                                _sRounds += "<tr>"
                                _sRounds += "<td class='TableData' >"
                                If Not IsDBNull(_drRounds("IRD_ROUNDSDATE")) Then
                                    _sRounds += _genFun.GetDateString(_drRounds("IRD_ROUNDSDATE"), "dd/MM/yyyy")
                                ElseIf Not IsDBNull(_drRounds("VSD_DATE")) Then
                                    _sRounds += _genFun.GetDateString(_drRounds("VSD_DATE"), "dd/MM/yyyy")
                                End If
                                _sRounds += "</td>"

                                _sRounds += "<td class='TableData' >"
                                If Not IsDBNull(_drRounds("IRD_ROUNDSDATE")) Then
                                    _sRounds += _genFun.GetDateString(_drRounds("IRD_ROUNDSDATE"), "hh:mm:ss tt")
                                ElseIf Not IsDBNull(_drRounds("VSD_DATE")) Then
                                    _sRounds += _genFun.GetDateString(_drRounds("VSD_DATE"), "hh:mm:ss tt")
                                End If
                                _sRounds += "</td>"
                                _sRounds += "<td class='TableData'>"
                                If Not IsDBNull(_drRounds("IRC_DIET")) Then
                                    _sRounds &= _drRounds("IRC_DIET")
                                End If
                                _sRounds += "</td>"
                                _sRounds += "<td class='TableData'>"
                                If Not IsDBNull(_drRounds("irn_painscore")) Then
                                    ' A pain score of 0 prints nothing and 11 prints "NA". Any
                                    ' other score prints as stored.
                                    If _drRounds("irn_painscore") = 0 Then
                                        _sRounds += ""

                                    ElseIf _drRounds("irn_painscore") = 11 Then
                                        _sRounds += "NA"

                                    Else
                                        _sRounds &= _drRounds("irn_painscore")

                                    End If
                                End If
                                _sRounds += "</td>"
                                _sRounds += "<td class='TableData'>"
                                If Not IsDBNull(_drRounds("irc_nutrition")) Then
                                    _sRounds &= _drRounds("irc_nutrition")
                                End If
                                _sRounds += "</td>"
                                _sRounds += "<td class='TableData'>"
                                If Not IsDBNull(_drRounds("irc_posted")) Then
                                    _sRounds &= _drRounds("irc_posted")
                                End If
                                _sRounds += "</td>"
                                _sRounds += "<td class='TableData'>"
                                If Not IsDBNull(_drRounds("irc_desired")) Then
                                    _sRounds &= _drRounds("irc_desired")
                                End If
                                _sRounds += "</td>"
                                _sRounds += "<td class='TableData'>"
                                If Not IsDBNull(_drRounds("DOC_NAME")) Then
                                    _sRounds &= _drRounds("DOC_NAME")
                                End If
                                _sRounds += "</td>"
                                _sRounds += "</tr>"
                            End If
                        Next
                        _sRounds += "</table>"
                    End If
                End If
                If _dt.Rows.Count > 0 Then
                    _sRounds += "</div>"
                    _sRounds += "</div>"
                End If
                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Care Plan]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Care Plan]", "")
                End If
            End If
            'End: Add Care Plan to print form

            'Start:  Add Patient Vital Signs(Anaesthetic Machine) to print form
            _sRounds = ""
            ' The anaesthetic-machine vitals table is built only when its placeholder is present
            ' in the text.
            If _sdata.IndexOf("[Vitals Anaesthetic Machine]") > 0 Then

                Dim _ipVitalSigns As New IPVitalSignsBLL

                Dim _drvitals As DataRow
                ' The default range runs from 00:00:01 AM today to now. The date part is formatted
                ' with invariant culture so it parses back with the same pattern.
                Dim _fromHrs As String = DateTime.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + " 00:00:01 AM"
                Dim _FromDate As DateTime
                _genFun.ConvertToDate(_fromHrs, _FromDate, "dd/MM/yyyy hh:mm:ss tt")
                Dim _ToDate As DateTime = DateTime.Now

                ' Both FrmDate and ToDate must be present to replace the default range, and their
                ' pattern has no seconds. A value that does not parse throws inside the Try, so
                ' the whole method logs the error and returns Nothing.
                If Not IsNothing(Request("FrmDate")) And Not IsNothing(Request("ToDate")) Then
                    If Not _genFun.ConvertToDate(Request("FrmDate"), _FromDate, "dd/MM/yyyy hh:mm tt") Then
                        Throw New Exception("From Date Format Error")
                    End If
                    If Not _genFun.ConvertToDate(Request("ToDate"), _ToDate, "dd/MM/yyyy hh:mm tt") Then
                        Throw New Exception("To Date Format Error")
                    End If
                End If
                ' Readings are keyed by the visit serial when the consultation has one, and
                ' otherwise by the request's IPno, the same choice made for the ordinary vitals
                ' table.
                If _ipConsult.VisitSlNo IsNot Nothing Then
                    _dt = _ipVitalSigns.GetVitalSignsAnaestheticMachine(_ipConsult.VisitSlNo, _FromDate, _ToDate, False)
                Else
                    _dt = _ipVitalSigns.GetVitalSignsAnaestheticMachine(Request("IPno"), _FromDate, _ToDate, False)
                End If
                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<div class='TSDashBoard W98 LGBorder LGShadow W98' style='overflow: visible'> "
                        ' The heading shows the range actually queried, formatted with invariant
                        ' culture.
                        _sRounds += "<h4>Vital Signs(Anaesthetic Machine, " & _FromDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & " to " & _ToDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & ") </h4>"
                        _sRounds += "<div class='DashContent' style='margin-bottom: 0px; overflow: visible'>"
                    End If
                End If
                If Not _dt Is Nothing Then
                    If _dt.Rows.Count > 0 Then
                        _sRounds += "<table class='TableData FS11 TableDataHover' style='width:100%;'>"
                        _sRounds += "<tr>"
                        _sRounds += "<td class='TableHead'>Date</td>"
                        _sRounds += "<td class='TableHead'>BP(mm/Hg)</td>"
                        _sRounds += "<td class='TableHead'>Pulse(/min)</td>"
                        If _hosSettingsDto.DefaultUnitOfTemp = "C" Then
                            _sRounds += "<td class='TableHead'>TMP(<sup>o</sup>C)</td>"
                        Else
                            _sRounds += "<td class='TableHead'>TMP(<sup>o</sup>F)</td>"
                        End If
                        _sRounds += "<td class='TableHead'>SpO2(%)</td>"
                        _sRounds += "<td class='TableHead'>BIS</td>"
                        _sRounds += "</tr>"

                        For Each _drvitals In _dt.Rows
                            _sRounds += "<tr>"
                            _sRounds += "<td class='TableData'>"
                            ' Unlike the ordinary vitals table, each reading shows its full date
                            ' and time.
                            _sRounds += _genFun.GetDateString(_drvitals("VitalsReadDate"), "dd/MM/yyyy hh:mm:ss tt")
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            If Not IsDBNull(_drvitals("SBP")) Then
                                _sRounds &= _drvitals("SBP")
                            End If
                            ' The slash is written when either BP part is present. For example,
                            ' SBP 120 with DBP 80 gives "120/80", SBP 120 alone gives "120/", and
                            ' both DBNull leave the cell empty.
                            If Not IsDBNull(_drvitals("SBP")) Or Not IsDBNull(_drvitals("DBP")) Then
                                _sRounds += "/"
                            End If
                            If Not IsDBNull(_drvitals("DBP")) Then
                                _sRounds &= _drvitals("DBP")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            If Not IsDBNull(_drvitals("Pulse")) Then
                                _sRounds &= _drvitals("Pulse")
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData' style='text-align:center'>"
                            ' The temperature value follows the same hospital setting as the
                            ' header: the Temperature column for "C" and the FarenHeat column
                            ' otherwise.
                            If _hosSettingsDto.DefaultUnitOfTemp = "C" Then

                                If Not IsDBNull(_drvitals("Temperature")) Then
                                    _sRounds &= _drvitals("Temperature")
                                End If
                            Else
                                If Not IsDBNull(_drvitals("FarenHeat")) Then
                                    _sRounds &= _drvitals("FarenHeat")
                                End If
                            End If
                            _sRounds += "</td>"
                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("SPO2")) Then
                                _sRounds &= _drvitals("SPO2")
                            End If
                            _sRounds += "</td>"

                            _sRounds += "<td class='TableData'style='text-align:center'>"
                            If Not IsDBNull(_drvitals("Bis")) Then
                                _sRounds &= _drvitals("Bis")
                            End If
                            _sRounds += "</td>"

                            _sRounds += "</tr>"

                        Next
                        _sRounds += "</table>"
                        _sRounds += "</div>"
                        _sRounds += "</div>"
                    End If
                End If

                If _sRounds <> "" Then
                    _sdata = _sdata.Replace("[Vitals Anaesthetic Machine]", _sRounds)
                Else
                    _sdata = _sdata.Replace("[Vitals Anaesthetic Machine]", "")
                End If
            End If
            'End:  Add Patient Vital Signs(Anaesthetic Machine) to print form


            Return _sdata

        Catch ex As Exception
            'write to log file
            _genFun.AddToLogFile("Method : " & _
                                      System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                      " , Exception: " & ex.Message & _
                                      " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' After logging the method name, message and raw URL, a fixed message is written into
            ' the response. Control then leaves the function without a Return, so the caller
            ' receives Nothing and any partly filled text is discarded.
            Response.Write("Failed to getCovertedDataIP")
        End Try

    End Function

End Class
