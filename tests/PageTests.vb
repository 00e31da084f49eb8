' The page's jobs through the running site (scripts/test.sh starts it on SITE_URL), posted as a browser
' posts them: the hidden fields filled as the page script fills them.
Imports System.Configuration
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Each instance owns one HttpClient with its own cookie container, so the session cookie set at
''' sign-in goes with every later request. Html always holds the last response, and Post and Field
''' read from it.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' SITE_URL, when set, replaces the local default address.
    ''' </summary>
    Private Shared ReadOnly SiteUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8091")
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(SiteUrl)}
    Public Query As String
    Public Html As String

    ''' <summary>Signs in as the user through the sign-in stand-in and opens DynSave.aspx with the query.</summary>
    Public Sub New(ByVal query As String, Optional ByVal user As String = "U001")
        Me.Query = query
        ' ReturnUrl is escaped so its own query parameters stay inside it. The sign-in handler
        ' redirects there and HttpClient follows by default, so Html is the form page. An unknown
        ' user gets a 403, which fails the assert in Send.
        Html = Send(New HttpRequestMessage(HttpMethod.Get, "/SignIn.ashx?user=" & user & "&ReturnUrl=" & Uri.EscapeDataString("/DynSave.aspx?" & query)))
    End Sub

    Private Function Send(ByVal request As HttpRequestMessage) As String
        ' .Result blocks until the response arrives, so each call finishes before the next one
        ' starts.
        Dim response = _client.SendAsync(request).Result
        Dim body = response.Content.ReadAsStringAsync().Result
        ' Any non-success status fails the test, with the response body as the message.
        Assert.True(response.IsSuccessStatusCode, body)
        Return body
    End Function

    ''' <summary>The page's form fields (hidden and text inputs, the checked page) with the changes applied, posted back.</summary>
    Public Function Post(ByVal changes As Dictionary(Of String, String)) As String
        Dim fields As New Dictionary(Of String, String)
        ' Every named input tag is collected in page order, and a later tag with the same name
        ' overwrites an earlier one.
        For Each input As Match In Regex.Matches(Html, "<input [^>]*name=""([^""]+)""[^>]*>")
            Dim tag = input.Value
            ' Unchecked radios are skipped so only the selected page is posted. Submit and image
            ' buttons are skipped so no button event fires unless the changes name one.
            If tag.Contains("type=""radio""") AndAlso Not tag.Contains("checked") Then Continue For
            If tag.Contains("type=""submit""") OrElse tag.Contains("type=""image""") Then Continue For
            ' A tag without a value posts an empty string. HtmlDecode turns entities back into
            ' characters, so "&amp;" posts as "&".
            Dim value = Regex.Match(tag, "value=""([^""]*)""")
            fields(input.Groups(1).Value) = WebUtility.HtmlDecode(value.Groups(1).Value)
        Next
        ' Changes override scraped values and can add fields the page lacks, such as btnSave or
        ' __EVENTTARGET.
        For Each change In changes
            fields(change.Key) = change.Value
        Next
        ' The post goes to the same query so the page sees the same parameters. The reply replaces
        ' Html, so the next Post or Field works on the new page state.
        Html = Send(New HttpRequestMessage(HttpMethod.Post, "/DynSave.aspx?" & Query) With {.Content = New FormUrlEncodedContent(fields)})
        Return Html
    End Function

    ''' <summary>The repeater item's field name (hdnId, hdnValue, hdnOther) for an item code.</summary>
    Public Function Field(ByVal code As String, ByVal name As String) As String
        ' Finds the repeater item whose hdnId value is the code and keeps its name prefix, for
        ' example repChecklist$ctl03, which becomes repChecklist$ctl03$hdnValue. The name must
        ' come before the value in the tag, and the code goes into the pattern unescaped.
        Dim item = Regex.Match(Html, "name=""(repChecklist\$ctl\d+)\$hdnId""[^>]*value=""" & code & """")
        Assert.True(item.Success, code)
        Return item.Groups(1).Value & "$" & name
    End Function

    ''' <summary>Calls a page method as the page script does; returns the JSON answer.</summary>
    Public Function PageMethod(ByVal name As String, ByVal json As String) As String
        ' Page methods take a JSON body. The asserts below read the answer from its "d" member.
        Return Send(New HttpRequestMessage(HttpMethod.Post, "/DynSave.aspx/" & name) With {.Content = New StringContent(json, Encoding.UTF8, "application/json")})
    End Function

    ''' <summary>
    ''' Runs SQL directly on the site's database, both for setup and for checks. For statements with
    ''' no result set, ExecuteScalar returns Nothing.
    ''' </summary>
    Public Shared Function Scalar(ByVal sql As String) As Object
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Return New NpgsqlCommand(sql, connection).ExecuteScalar()
        End Using
    End Function
End Class

Public Class PageTests
    ''' <summary>
    ''' The admission form query. Tests add Serial, Admitdate or CallFrom to it.
    ''' </summary>
    Private Const IpForm As String = "FormCode=F001&IPNO=IP0001&PT_NO=P0001&DoCode=D001&OPIP=IP"
    ''' <summary>
    ''' The visit form query for another patient. Replacing V0001 with V0002 gives the closed
    ''' consultation.
    ''' </summary>
    Private Const OpForm As String = "FormCode=F001&VisitNo=V0001&PT_NO=P0002&DoCode=D001&OPIP=OP"

    Private Shared Function SummaryPage(ByVal page As Browser) As String
        ' Selects the second page item and names it as the event target, as the list's automatic
        ' postback does, which opens the Summary page.
        Return page.Post(New Dictionary(Of String, String) From {{"rdolPage", "2"}, {"__EVENTTARGET", "rdolPage$1"}})
    End Function

    <Fact>
    Public Sub OpensTheAdmittedPatientsFormWithHeaderPagesAndQuestions()
        ' Serial 2 opens a saved entry, which has its answers, a checked IA04 option and a log
        ' time.
        Dim html = New Browser(IpForm & "&Serial=2").Html
        Assert.Contains("john smith", html)
        Assert.Contains(">P0001<", html)
        Assert.Contains("Initial Assessment", html)
        Assert.Contains(">Summary<", html)
        Assert.Contains("value='Chest pain, resolved'", html)
        Assert.Matches("id='chkIA043'[^>]*checked|checked='checked' id='chkIA043'", html)
        Assert.Contains("02:30:15 PM", html) ' the save-point log
        Assert.DoesNotContain("value='IA08'", html)
        Browser.Scalar("INSERT INTO users VALUES ('U009', 'o''brien', 'Sean O''Brien', 'H01') ON CONFLICT DO NOTHING")
        Assert.Contains("sRealUsName = 'Sean O\u0027Brien'", New Browser(IpForm, "U009").Html)
    End Sub

    <Fact>
    Public Sub SwitchingToTheSummaryPageShowsItsQuestionsWithIpPlaceholdersFilled()
        Dim html = SummaryPage(New Browser(IpForm))
        Assert.Contains("value='IA08'", html)
        Assert.DoesNotContain("value='IA01'", html)
        For Each expected In {"Ward 3A", "City General Hospital", "Ahmed Said", "J18.9", "Mary Thomas"}
            Assert.Contains(expected, html)
        Next
        ' No bracketed placeholder may be left unfilled.
        Assert.DoesNotMatch("\[(Patient#|Ward|Diagnosis|Vital Signs|Nurse Notes|Doctors Orders|Progress Notes|Care Plan|Allergies)\]", html)
        ' NOT EXISTS keeps reruns from adding the row twice. The page must show the allergy
        ' recased and HTML-encoded, as asserted below.
        Browser.Scalar("INSERT INTO patient_allergies (pt_no, kind, allergytype, otherallergy) SELECT 'P0001', 'X', 'O', 'TAPE <ADHESIVE>' " &
                       "WHERE NOT EXISTS (SELECT 1 FROM patient_allergies WHERE otherallergy = 'TAPE <ADHESIVE>')")
        html = SummaryPage(New Browser(IpForm & "&Admitdate=" & Date.Today.ToString("dd/MM/yyyy"))) ' no rounds consultation that day
        Assert.Contains("Ward 3A", html)
        Assert.Contains("Tape &lt;Adhesive&gt;", html)
        Assert.DoesNotMatch("\[(Prescription|Vital Signs|Allergies)\]", html)
    End Sub

    <Fact>
    Public Sub OpVisitFillsOpPlaceholdersAndLocksAClosedConsultation()
        Dim page As New Browser(OpForm)
        ' The script that disables every input, which the page emits for a consultation it treats
        ' as closed.
        Const Locked As String = "$('input, select,  textarea').attr('disabled','disabled')"
        Assert.DoesNotContain(Locked, page.Html)
        Dim html = SummaryPage(page)
        For Each expected In {"fatima ali", "10:00", "J02.9", "Diagnosis"}
            Assert.Contains(expected, html)
        Next
        Assert.DoesNotMatch("\[(Complaints|Prescription|Vital Signs|Appointment Time|Insurance)\]", html)
        ' The closed visit is locked, both without a Serial and with an empty one.
        Assert.Contains(Locked, New Browser(OpForm.Replace("V0001", "V0002")).Html)
        Assert.Contains(Locked, New Browser(OpForm.Replace("V0001", "V0002") & "&Serial=").Html)
        ' The Fahrenheit setting must show in the summary. Finally restores Celsius even when the
        ' assert fails, so later tests see the usual unit.
        Browser.Scalar("UPDATE hospital_settings SET defaultunitoftemp = 'F'")
        Try
            Assert.Contains("38.1<sup> O</sup>F", SummaryPage(New Browser(OpForm)))
        Finally
            Browser.Scalar("UPDATE hospital_settings SET defaultunitoftemp = 'C'")
        End Try
    End Sub

    <Fact>
    Public Sub SaveStoresEveryControlTypeAndReopensWithTheAnswers()
        Dim page As New Browser(IpForm)
        Dim typed As New Dictionary(Of String, String) From {
            {"IA01", "Fever"}, {"IA02", "Three days"}, {"IA03", ""}, {"IA04", "Hypertension,""Asthma, COPD"""}, {"IA06", "<i>warm</i>"}}
        Dim changes As New Dictionary(Of String, String) From {{"btnSave", "Save"}}
        For Each answer In typed
            changes(page.Field(answer.Key, "hdnValue")) = answer.Value
        Next
        changes(page.Field("IA03", "hdnOther")) = "Wheelchair"
        Assert.Contains("Data Saved", page.Post(changes))
        ' The new entry's serial is read from the hidden hdnIcnslno field of the page returned
        ' after the save.
        Dim serial = Regex.Match(page.Html, "id=""hdnIcnslno""[^>]*value=""(\d+)""").Groups(1).Value

        Dim html = New Browser(IpForm & "&Serial=" & serial).Html
        Assert.Contains("value='Fever'", html)
        Assert.Contains(">Three days</textarea>", html)
        Assert.Contains("value='Wheelchair'", html)
        Assert.Matches("checked='checked'\s*id='chkIA041'", html)
        Assert.Matches("checked='checked'\s*id='chkIA043'", html)
        Assert.Contains("<i>warm</i>", html)
        ' One save must add exactly one log row for the entry.
        Assert.Equal(1L, Browser.Scalar("SELECT count(*) FROM checklist_log WHERE icn_slno = " & serial))
    End Sub

    <Fact>
    Public Sub SaveRefusesAMissingOrInvalidDateAndAPendingMandatoryForm()
        ' Counted first and compared at the end, so none of the refused saves below may add an
        ' entry.
        Dim before = Browser.Scalar("SELECT count(*) FROM checklist_entries")
        Const Enabled As String = "$('#btnSave,#btnPrint').removeAttr('disabled');"
        Dim page As New Browser(IpForm)
        ' After every refusal the page must enable Save and Print again.
        Assert.Contains("Please Select Entry Date", page.Post(New Dictionary(Of String, String) From {{"btnSave", "Save"}, {"txtDate", ""}}))
        Assert.Contains(Enabled, page.Html)
        Assert.Contains("Invalid Entry Date", page.Post(New Dictionary(Of String, String) From {{"btnSave", "Save"}, {"txtDate", "31/02/2026 10:00:00 AM"}}))
        Assert.Contains(Enabled, page.Html)
        ' Serial 99999 names no entry, so the save fails and the page reports it.
        Dim failed = New Browser(IpForm & "&Serial=99999").Post(New Dictionary(Of String, String) From {{"btnSave", "Save"}}) ' no such entry
        Assert.Contains(Enabled & "alert('Data Not Saved');", failed)
        ' hdnMandStatus "FALSE" marks a pending mandatory form, so the page must not report a
        ' save.
        Dim blocked = New Browser(OpForm).Post(New Dictionary(Of String, String) From {{"btnSave", "Save"}, {"hdnMandStatus", "FALSE"}})
        Assert.DoesNotContain("Data Saved", blocked)
        Assert.Equal(before, Browser.Scalar("SELECT count(*) FROM checklist_entries"))
    End Sub

    <Fact>
    Public Sub PageMethodsAnswerThePageScript()
        Dim page As New Browser(OpForm)
        ' For the visit the method answers with the pending form code. For the admission it
        ' answers with an empty string.
        Assert.Contains("""d"":""F001""", page.PageMethod("ValidateMandatoryPages", "{""paramData"":{""ckCode"":""F001"",""ipOpNo"":""V0001"",""OPIP"":""OP""}}"))
        Assert.Contains("""d"":""""", page.PageMethod("ValidateMandatoryPages", "{""paramData"":{""ckCode"":""F001"",""ipOpNo"":""IP0001"",""OPIP"":""IP""}}"))
        ' id and value are parallel "@"-separated lists, so IA01 gets "Cough" and IA02 gets "Two
        ' days". The row is then read back by serial 9100 and visit.
        Assert.Contains("""d"":true", page.PageMethod("SaveFormTable",
            "{""paramData"":{""id"":""@IA01@IA02"",""value"":""@Cough@Two days"",""name"":""InitialAssessment"",""vscslno"":""V0001"",""ckcode"":""F001""," &
            """ipno"":"""",""ptno"":""P0002"",""docode"":""D001"",""OPIP"":""OP"",""ICNSLNO"":""9100""}}"))
        Assert.Equal("Two days", Browser.Scalar("SELECT ia02 FROM dyninitialassessment WHERE icn_slno = 9100 AND visit_no = 'V0001'"))
    End Sub

    <Fact>
    Public Sub OpeningASavePointShowsItsAnswersReadOnlyWithTheUserWhoSaved()
        ' CallFrom=PR shows the details of the user who saved.
        Dim page As New Browser(IpForm & "&Serial=2&CallFrom=PR")
        Assert.Contains("doctor1", page.Html)
        Assert.Contains("$('#divUserDetails').show();", page.Html)
        ' An image button is clicked by posting its .x and .y coordinates, as a browser does. Post
        ' skips image inputs, so the test adds them here. ctl02 is the log repeater's first item.
        Dim html = page.Post(New Dictionary(Of String, String) From {{"rptrIpCheckListLog$ctl02$btView.x", "5"}, {"rptrIpCheckListLog$ctl02$btView.y", "5"}})
        Assert.Contains("value='Chest pain'", html)
        Assert.Matches("checked='checked'\s*id='chkIA041'", html)
        ' A save point opens read-only, so the Save button is hidden.
        Assert.Contains("$('#btnSave').hide();", html)
    End Sub

    <Fact>
    Public Sub PrintOpensThePrintDialogAndDynRecordsTheFormsUse()
        ' CallFrom=Print must make the page open the print dialog.
        Assert.Contains("window.print()", New Browser(IpForm & "&CallFrom=Print").Html)
        Dim before = CLng(Browser.Scalar("SELECT count(*) FROM dyn_form_usage"))
        ' Posting btnDyn must add exactly one usage row.
        Call New Browser(OpForm).Post(New Dictionary(Of String, String) From {{"btnDyn", "Dyn"}})
        Assert.Equal(before + 1, CLng(Browser.Scalar("SELECT count(*) FROM dyn_form_usage")))
    End Sub
End Class
