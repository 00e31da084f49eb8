' Rules of the data layer that the page's jobs rest on, through the BLLs as the page calls them, against the
' sample database that scripts/setup-db.sh loads.
Imports System.Configuration
Imports System.Globalization
Imports Npgsql

''' <summary>
''' Each test works on the sample database through the BLLs directly. The only state the tests share
''' is the rows they write, so each one picks its own serial or reads only what it wrote.
''' </summary>
Public Class EntryTests
    Private ReadOnly _dyn As New DynBLL

    ''' <summary>
    ''' Saves one entry of form F001 for admission IP0001. IA01 gets the answer as its value, and
    ''' IA03 gets an empty value with "answer other" in its other-values field, so reads can check
    ''' both columns. Serial 0 asks for a new entry. The result is the serial SaveDynamicForm1
    ''' reports: the first test expects it to be positive for a new entry and equal to the one
    ''' passed for a later save.
    ''' </summary>
    Private Function Save(ByVal serial As Integer, ByVal answer As String) As Integer
        Dim master As New DynDto With {.IncSlno = serial, .FormCode = "F001", .PatientNo = "P0001", .IpNo = "IP0001",
                                       .UserCode = "U001", .EntryDate = New Date(2026, 12, 1, 9, 30, 0)}
        Return _dyn.SaveDynamicForm1(master, New List(Of DynDto) From {
            New DynDto With {.FormDetCode = "IA01", .IccValue = answer},
            New DynDto With {.FormDetCode = "IA03", .IccValue = "", .FormDetOtherValues = answer & " other"}})
    End Function

    ''' <summary>
    ''' Serial 0 loads the page with no entry behind it. A saved serial loads that entry's current
    ''' answers.
    ''' </summary>
    Private Function Page(ByVal pageNo As String, ByVal serial As Integer) As Dictionary(Of String, DataRow)
        Return Rows(_dyn.LoadForm(New DynDto With {.FormCode = "F001", .PageNo = pageNo, .IncSlno = serial}, ""))
    End Function

    ''' <summary>
    ''' Rows with a null CD_CODE are dropped. ToDictionary throws on a repeated code, so a page that
    ''' lists an item twice also fails the calling test.
    ''' </summary>
    Friend Shared Function Rows(ByVal form As DataTable) As Dictionary(Of String, DataRow)
        Return form.Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r("CD_CODE"))).ToDictionary(Function(r) CStr(r("CD_CODE")))
    End Function

    <Fact>
    Public Sub FirstSaveCreatesTheEntryLaterSavesUpdateItAndTheLogKeepsEachSavePoint()
        ' Serial 0 creates the entry, which must then have exactly one save point in the log.
        Dim serial As Integer = Save(0, "first")
        Assert.True(serial > 0)
        Dim log As DataTable = _dyn.GetIpCheckListLogSavePoints(New DynDto With {.IncSlno = serial})
        Assert.Equal(1, log.Rows.Count)
        Assert.Equal("Mary Thomas", log.Rows(0)("UserName"))
        ' The save-point time is read with the en-GB format (day before month) whatever the
        ' machine culture is. It is used below to load the entry as it stood at that point.
        Dim firstPoint As Date = Convert.ToDateTime(log.Rows(0)("LogDateTime"), CultureInfo.CreateSpecificCulture("en-GB").DateTimeFormat)

        Threading.Thread.Sleep(1100) ' save points are told apart to the second
        ' Passing the serial back updates the same entry instead of creating one, and the log
        ' grows to two save points.
        Assert.Equal(serial, Save(serial, "second"))
        Assert.Equal(2, _dyn.GetIpCheckListLogSavePoints(New DynDto With {.IncSlno = serial}).Rows.Count)

        ' The current answers follow the second save, while the entry date stays the one in the
        ' master.
        Dim now As Dictionary(Of String, DataRow) = Page("1", serial)
        Assert.Equal("second", now("IA01")("ICC_VALUE"))
        Assert.Equal("second other", now("IA03")("CKD_OTHERVALUE"))
        Assert.Equal(New Date(2026, 12, 1, 9, 30, 0), now("IA01")("ICD_ENTDATE"))
        ' Loading from the log at the first save point's time must still give the answers of the
        ' first save.
        Dim before = Rows(_dyn.LoadFormFromIpCheckListLog(New DynDto With {.FormCode = "F001", .PageNo = "1", .IncSlno = serial, .EntryDate = firstPoint}, ""))
        Assert.Equal("first", before("IA01")("ICC_VALUE"))
        Assert.Equal("first other", before("IA03")("CKD_OTHERVALUE"))
        Assert.Equal("Mary Thomas", _dyn.GetUserDetails(serial).Rows(0)("realname"))
    End Sub

    <Fact>
    Public Sub LoadFormGivesOnlyThePagesQuestionsAndNoAnswersForANewEntry()
        ' With serial 0 every ICC_VALUE is null. IA01 appears only on page 1 and IA08 only on page
        ' 2.
        Dim first = Page("1", 0)
        Dim second = Page("2", 0)
        Assert.Contains("IA01", first.Keys)
        Assert.DoesNotContain("IA08", first.Keys)
        Assert.Contains("IA08", second.Keys)
        Assert.DoesNotContain("IA01", second.Keys)
        Assert.All(first.Values, Sub(r) Assert.True(IsDBNull(r("ICC_VALUE"))))
        Assert.Equal("Initial Assessment", first("IA01")("CKL_NAME"))
    End Sub

    <Fact>
    Public Sub MandatoryFormsPassOnlyOnceSavedForThatAdmissionOrVisit()
        Dim bll As New MandatoryPageParameterSettingBLL
        ' The same form passes for admission IP0001 but fails for visit V0001 with OPIP "OP"; form
        ' F000 passes for that visit.
        Assert.True(bll.ValidateMandatoryPages("F001", "IP0001", ""))
        Assert.False(bll.ValidateMandatoryPages("F001", "V0001", "OP"))
        Assert.True(bll.ValidateMandatoryPages("F000", "V0001", "OP"))
    End Sub

    <Fact>
    Public Sub FlatTableRowIsInsertedThenUpdated()
        ' Serial 9001 is fixed so the query below can find the flat row. Saving "a" and then "b"
        ' must leave a single row that holds "b".
        Dim master As New DynDto With {.FormCode = "F001", .IpNo = "IP0001", .PatientNo = "P0001", .docode = "D001", .OPIP = "", .IncSlno = 9001}
        For Each answer In {"a", "b"}
            _dyn.SaveDynTableData(New List(Of DynDto) From {
                New DynDto With {.Tablename = "DYNInitialAssessment", .TableField = "IA01", .TableValue = answer}}, master)
        Next
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Dim rows As New DataTable
            ' The lowercase unquoted names reach DYNInitialAssessment and IA01 because PostgreSQL
            ' folds unquoted identifiers to lowercase.
            rows.Load(New NpgsqlCommand("SELECT ia01 FROM dyninitialassessment WHERE icn_slno = 9001", connection).ExecuteReader())
            Assert.Equal(1, rows.Rows.Count)
            Assert.Equal("b", rows.Rows(0)(0))
        End Using
    End Sub
End Class

Public Class ConsultationTests
    <Fact>
    Public Sub OpConsultationIsEditableUntilClosed()
        Dim bll As New OpConsultBLL
        ' Same patient and doctor: visit V0001 is still editable and V0002 is not.
        Assert.True(bll.IsEditable("V0001", "P0002", "D001"))
        Assert.False(bll.IsEditable("V0002", "P0002", "D001"))
    End Sub

    <Fact>
    Public Sub IpConsultationIsTheOneOfTheDateOrTheLatest()
        Dim bll As New IPConsultBLL
        ' A date two days back picks that date's consultation (key 1001). Date.MinValue gives no
        ' date, so the latest one (key 1002, visit serial "2") is returned.
        Assert.Equal(1001L, bll.GetIPConsultation("IP0001", "P0001", "D001", Date.Today.AddDays(-2), "", "", Date.MinValue).OpnKey)
        Dim latest As IPConsultDto = bll.GetIPConsultation("IP0001", "P0001", "D001", Date.MinValue, "", "", Date.MinValue)
        Assert.Equal(1002L, latest.OpnKey)
        Assert.Equal("2", latest.VisitSlNo)
    End Sub
End Class
