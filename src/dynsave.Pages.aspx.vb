' Fills the page radio list with the pages DynBLL.LoadPages1 returns for the Formcode query-string
' value, preselects the first one, and logs any exception rather than letting it escape.
Imports System.IO
Imports System.Data.OleDb
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page

    Private Sub FillPages()
        'to fill the page dropdown
        Try
            Dim dt As DataTable = New DataTable
            Dim objDynBll As New DynBLL

            dt = objDynBll.LoadPages1(Request.QueryString("Formcode"))
            rdolPage.DataSource = dt
            rdolPage.DataValueField = "NPAGENO"
            rdolPage.DataTextField = "CPAGENAME"
            rdolPage.DataBind()
            ' Guarding on the count keeps an empty result from indexing item zero and throwing.
            If rdolPage.Items.Count > 0 Then
                rdolPage.Items(0).Selected = True
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
