Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The dynamic checklist form engine: the patient header, a form's pages and questions with the answers
    ''' of an entry (now or at a save point), saving an entry with its save point, and the form's flat table.
    ''' </summary>
    Public Class DynBLL

        ' The rows of one page of a form in display order (groups by their path of orders, then items),
        ' with a group that has no items of its own as one row with a Null CD_CODE.
        ' @p0 form code, @p1 page number, @p2 entry serial; the CTE "ans" gives the answers (cd_code, icc_value,
        ' ckd_othervalue) and is put in front by the caller.
        Private Const FormSql As String =
            ", grp AS (" &
            "  SELECT ckg_code, ARRAY[ckg_order] AS path FROM checklist_groups WHERE ckl_code = @p0 AND cparent_group IS NULL" &
            "  UNION ALL" &
            "  SELECT c.ckg_code, grp.path || c.ckg_order FROM checklist_groups c JOIN grp ON c.cparent_group = grp.ckg_code) " &
            "SELECT e.pt_no, e.icd_entdate, f.ckl_name, false AS svisible, g.ckg_code, g.ckg_name, g.ckg_level AS level, " &
            "  g.cparent_group, i.cd_code, i.item, i.ckc_type, i.ckd_control_type AS controltype, i.ckd_control_type, " &
            "  a.icc_value, i.ckd_values, i.answers, COALESCE(i.ckd_other, 'N') AS ckd_other, i.ckd_othercaption, " &
            "  a.ckd_othervalue, i.ckd_desc, i.ckd_combo_entry " &
            "FROM checklists f " &
            "JOIN checklist_groups g ON g.ckl_code = f.ckl_code AND g.npageno = @p1 " &
            "JOIN grp ON grp.ckg_code = g.ckg_code " &
            "LEFT JOIN checklist_items i ON i.ckg_code = g.ckg_code " &
            "LEFT JOIN ans a ON a.cd_code = i.cd_code " &
            "LEFT JOIN checklist_entries e ON e.icn_slno = @p2 AND e.ckl_code = f.ckl_code " &
            "WHERE f.ckl_code = @p0 " &
            "ORDER BY grp.path, i.ndisp_order, i.cd_code"

        ''' <summary>The patient of an admission ("IP") or of an OP visit (""): PTC_PTNAME, Age (years), PT_NO, PTC_SEX.</summary>
        Public Function LoadPatientDet1(ByVal no As String, ByVal type As String) As DataTable
            Dim source As String = If(type = "IP", "admissions WHERE ip_no = @p0", "op_visits WHERE visit_no = @p0")
            Return Query("SELECT p.ptc_ptname, date_part('year', age(current_date, p.ptd_dob))::integer AS age, p.pt_no, p.ptc_sex " &
                         "FROM patients p WHERE p.pt_no = (SELECT pt_no FROM " & source & ")", If(no, ""))
        End Function

        ''' <summary>The pages of a form: NPAGENO, CPAGENAME, in page order.</summary>
        Public Function LoadPages1(ByVal formCode As String) As DataTable
            Return Query("SELECT npageno, cpagename FROM checklist_pages WHERE ckl_code = @p0 ORDER BY npageno", If(formCode, ""))
        End Function

        ''' <summary>The rows of page dto.PageNo of form dto.FormCode with the answers of entry dto.IncSlno.</summary>
        Public Function LoadForm(ByVal dto As DynDto, ByVal conn As String) As DataTable
            Return QueryOn(conn,
                "WITH RECURSIVE ans AS (SELECT cd_code, icc_value, ckd_othervalue FROM checklist_entry_values WHERE icn_slno = @p2)" & FormSql,
                If(dto.FormCode, ""), CInt(Val(dto.PageNo)), dto.IncSlno)
        End Function

        ''' <summary>LoadForm's rows with the answers of entry dto.IncSlno as at its save point of time dto.EntryDate (to the second).</summary>
        Public Function LoadFormFromIpCheckListLog(ByVal dto As DynDto, ByVal conn As String) As DataTable
            Return QueryOn(conn,
                "WITH RECURSIVE ans AS (SELECT cd_code, icc_value, ckd_othervalue FROM checklist_log_values WHERE log_id = " &
                "  (SELECT max(log_id) FROM checklist_log WHERE icn_slno = @p2 AND log_datetime = date_trunc('second', @p3::timestamp)))" & FormSql,
                If(dto.FormCode, ""), CInt(Val(dto.PageNo)), dto.IncSlno, dto.EntryDate)
        End Function

        ''' <summary>
        ''' Saves entry master.IncSlno (a new one when 0) with its master fields and each detail's answer and
        ''' "other" text, records a save point with all the entry's answers, and returns the entry's serial.
        ''' </summary>
        Public Function SaveDynamicForm1(ByVal master As DynDto, ByVal details As List(Of DynDto)) As Integer
            Dim entryDate As Date = If(master.EntryDate = Date.MinValue, Date.Now, master.EntryDate)
            Dim fields As Object() = {master.FormCode, master.PatientNo, master.IpNo, master.VistSlno, master.TbSlno, master.UserCode, entryDate, master.IncSlno}
            Using connection = Connect()
                Using tx = connection.BeginTransaction()
                    Dim serial As Integer = master.IncSlno
                    If serial = 0 Then
                        serial = CInt(Command(connection,
                            "INSERT INTO checklist_entries (ckl_code, pt_no, ip_no, visit_no, tb_slno, user_code, icd_entdate) " &
                            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) RETURNING icn_slno", fields).ExecuteScalar())
                    Else
                        Command(connection,
                            "UPDATE checklist_entries SET ckl_code = @p0, pt_no = @p1, ip_no = @p2, visit_no = @p3, tb_slno = @p4, " &
                            "user_code = @p5, icd_entdate = @p6 WHERE icn_slno = @p7", fields).ExecuteNonQuery()
                    End If

                    For Each detail As DynDto In details
                        Command(connection,
                            "INSERT INTO checklist_entry_values (icn_slno, cd_code, icc_value, ckd_othervalue) VALUES (@p0, @p1, @p2, @p3) " &
                            "ON CONFLICT (icn_slno, cd_code) DO UPDATE SET icc_value = EXCLUDED.icc_value, ckd_othervalue = EXCLUDED.ckd_othervalue",
                            {serial, detail.FormDetCode, detail.IccValue, detail.FormDetOtherValues}).ExecuteNonQuery()
                    Next

                    Dim logId As Integer = CInt(Command(connection,
                        "INSERT INTO checklist_log (icn_slno, user_code, log_datetime) VALUES (@p0, @p1, date_trunc('second', @p2::timestamp)) RETURNING log_id",
                        {serial, master.UserCode, Date.Now}).ExecuteScalar())
                    Command(connection,
                        "INSERT INTO checklist_log_values (log_id, cd_code, icc_value, ckd_othervalue) " &
                        "SELECT @p0, cd_code, icc_value, ckd_othervalue FROM checklist_entry_values WHERE icn_slno = @p1",
                        {logId, serial}).ExecuteNonQuery()

                    tx.Commit()
                    Return serial
                End Using
            End Using
        End Function

        ''' <summary>realname, USERNAME of the user who saved entry serial.</summary>
        Public Function GetUserDetails(ByVal serial As Integer) As DataTable
            Return Query("SELECT u.realname, u.username FROM checklist_entries e JOIN users u ON u.user_code = e.user_code WHERE e.icn_slno = @p0", serial)
        End Function

        ''' <summary>The save points of entry dto.IncSlno, newest first: UserName (real name, else login name), LogDateTime (text "dd/MM/yyyy hh:mm:ss tt").</summary>
        Public Function GetIpCheckListLogSavePoints(ByVal dto As DynDto) As DataTable
            Return Query("SELECT COALESCE(NULLIF(u.realname, ''), u.username, l.user_code) AS username, " &
                         "to_char(l.log_datetime, 'DD/MM/YYYY HH12:MI:SS AM') AS logdatetime " &
                         "FROM checklist_log l LEFT JOIN users u ON u.user_code = l.user_code " &
                         "WHERE l.icn_slno = @p0 ORDER BY l.log_datetime DESC, l.log_id DESC", dto.IncSlno)
        End Function

        ''' <summary>
        ''' Writes the values into the form's flat table ("DYN" + form title without its first space, in lower case):
        ''' one row for the master's form, IP number (or visit number when OPIP is "OP") and serial, updated when
        ''' present, else inserted. Column names are the fields' TableField (item codes), in lower case.
        ''' </summary>
        Public Sub SaveDynTableData(ByVal fields As List(Of DynDto), ByVal master As DynDto)
            Dim title As String = Convert.ToString(Scalar("SELECT ckl_name FROM checklists WHERE ckl_code = @p0", If(master.FormCode, "")))
            If title = "" Then Throw New ArgumentException("No form " & master.FormCode)
            Dim space As Integer = title.IndexOf(" "c)
            Dim table As String = ("DYN" & If(space < 0, title, title.Remove(space, 1))).ToLowerInvariant()

            ' Key columns first (@p0 form, @p1 IP number, @p2 visit number, @p3 serial), then the item columns.
            Dim isOP As Boolean = master.OPIP = "OP"
            Dim columns As New List(Of String) From {"ckl_code", "ip_no", "visit_no", "icn_slno", "pt_no", "do_code", "opip"}
            Dim args As New List(Of Object) From {master.FormCode, NullIfEmpty(master.IpNo), NullIfEmpty(master.VistSlno), master.IncSlno,
                                                  NullIfEmpty(master.PatientNo), NullIfEmpty(master.docode), If(isOP, "OP", "IP")}
            For Each field As DynDto In fields
                columns.Add(If(field.TableField, "").Trim().ToLowerInvariant())
                args.Add(field.TableValue)
            Next

            Dim where As String = " WHERE ckl_code = @p0 AND " & If(isOP, "visit_no IS NOT DISTINCT FROM @p2", "ip_no IS NOT DISTINCT FROM @p1") & " AND icn_slno = @p3"
            Dim quoted As String = Quote(table)
            Using connection = Connect()
                Using tx = connection.BeginTransaction()
                    Dim sets = columns.Select(Function(c, i) Quote(c) & " = @p" & i)
                    If Command(connection, "UPDATE " & quoted & " SET " & String.Join(", ", sets) & where, args.ToArray()).ExecuteNonQuery() = 0 Then
                        Command(connection, "INSERT INTO " & quoted & " (" & String.Join(", ", columns.Select(Function(c) Quote(c))) & ") VALUES (" &
                                String.Join(", ", columns.Select(Function(c, i) "@p" & i)) & ")", args.ToArray()).ExecuteNonQuery()
                    End If
                    tx.Commit()
                End Using
            End Using
        End Sub

        Private Shared Function Quote(ByVal identifier As String) As String
            Return """" & identifier.Replace("""", """""") & """"
        End Function

        Private Shared Function NullIfEmpty(ByVal value As String) As Object
            Return If(String.IsNullOrEmpty(value), Nothing, value)
        End Function

    End Class

End Namespace
