#Region "Imports"

Imports System.Web.Services
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.UI
#End Region

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The client calls this shared page method with paramData. Its id and value entries are
    ''' "@"-separated lists that are paired by position onto table DYN&lt;name&gt;. A missing key, a
    ''' value list shorter than the id list, or an ICNSLNO that is not numeric throws, and the catch
    ''' then returns False.
    ''' </summary>
    <WebMethod()>
    Public Overloads Shared Function SaveFormTable(ByVal paramData As Dictionary(Of String, String)) As Boolean
        Dim ObjGenFun As New GenFunction
        Dim FormMasterBll As New DynBLL
        Dim FormTableData As List(Of DynDto) = New List(Of DynDto)
        Dim FormMasterData As New DynDto

        Try

            ' Index 0 is skipped, so any text before the first "@" is ignored. Example: id
            ' "@F1@F2" with value "@x@y" gives the pairs (F1,x) and (F2,y).
            Dim ColArray() As String = paramData("id").Split("@")

            Dim ValArray() As String = paramData("value").Split("@")

            For i As Integer = 1 To ColArray.Length - 1

                Dim NewDynData = New DynDto

                NewDynData.Tablename = "DYN" & paramData("name")
                NewDynData.TableValue = ValArray(i)
                NewDynData.TableField = ColArray(i)
                FormTableData.Add(NewDynData)
            Next
            FormMasterData.VistSlno = paramData("vscslno")
            FormMasterData.FormCode = paramData("ckcode")
            FormMasterData.IpNo = paramData("ipno")
            FormMasterData.PatientNo = paramData("ptno")
            FormMasterData.docode = paramData("docode")
            FormMasterData.OPIP = paramData("OPIP")
            ' CInt throws on empty or non-numeric text, which ends in False below.
            FormMasterData.IncSlno = CInt(paramData("ICNSLNO"))

            ' True is returned only when this call completes without throwing.
            FormMasterBll.SaveDynTableData(FormTableData, FormMasterData)
            Return True

        Catch ex As Exception

            ' Every failure is logged with the method name and URL, and reported to the caller as
            ' False.
            ObjGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

            Return False
        End Try

    End Function

    ''' <summary>
    ''' IsEditable treats an empty pt_no or DoCode as matching any. A closed consultation causes
    ''' every input, select and textarea to be disabled once the document is ready.
    ''' </summary>
    Private Sub DisableControls()
        Try
            Dim ocon As New OpConsultBLL
            If ocon.IsEditable(Request("VisitNo"), Request("pt_no"), Request("DoCode")) = False Then
                RunScript("$(document).ready(function() {    $('input, select,  textarea').attr('disabled','disabled'); });", False)
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes any placeholder tokens that substitution did not fill, so none appear as literal
    ''' text. Replace is case-sensitive, so tokens must match exactly as written here.
    ''' </summary>
    Private Function cleanCovertedData(ByVal _sdata As String) As String
        '------clean Extra data -------
        _sdata = _sdata.Replace("[Patient#]", "")
        _sdata = _sdata.Replace("[PatientName]", "")
        _sdata = _sdata.Replace("[Age#]", "")
        _sdata = _sdata.Replace("[Gender]", "")
        _sdata = _sdata.Replace("[Date Of Birth]", "")
        _sdata = _sdata.Replace("[Admission Date]", "")
        _sdata = _sdata.Replace("[Ward]", "")
        _sdata = _sdata.Replace("[Marital Status]", "")
        _sdata = _sdata.Replace("[Occupation]", "")
        _sdata = _sdata.Replace("[Religion]", "")
        _sdata = _sdata.Replace("[Mobile]", "")
        _sdata = _sdata.Replace("[Email]", "")
        _sdata = _sdata.Replace("[Address]", "")
        _sdata = _sdata.Replace("[Nationality]", "")
        _sdata = _sdata.Replace("[Insurance]", "")
        _sdata = _sdata.Replace("[Card NO.]", "")
        _sdata = _sdata.Replace("[Policy NO.]", "")
        _sdata = _sdata.Replace("[Deduction]", "")
        _sdata = _sdata.Replace("[Insurance Expiry Date]", "")
        _sdata = _sdata.Replace("[Appointment Time]", "")
        _sdata = _sdata.Replace("[Patient Registered Date]", "")
        _sdata = _sdata.Replace("[Company]", "")
        _sdata = _sdata.Replace("[Visit NO.]", "")
        _sdata = _sdata.Replace("[Emergency Contact]", "")
        _sdata = _sdata.Replace("[Emirates ID]", "")
        _sdata = _sdata.Replace("[Passport NO.]", "")
        _sdata = _sdata.Replace("[Issues Place]", "")
        _sdata = _sdata.Replace("[Passport Expiry Date]", "")

        _sdata = _sdata.Replace("[Hospital Name]", "")
        _sdata = _sdata.Replace("[Hospital Address]", "")
        _sdata = _sdata.Replace("[Hospital Email]", "")

        _sdata = _sdata.Replace("[DoctorName]", "")
        _sdata = _sdata.Replace("[Qualification]", "")
        _sdata = _sdata.Replace("[Speciality]", "")
        _sdata = _sdata.Replace("[Doctor Registraion No]", "")
        _sdata = _sdata.Replace("[Diagnosis]", "")
        _sdata = _sdata.Replace("[Prescription]", "")

        _sdata = _sdata.Replace("[Vital Signs]", "")
        _sdata = _sdata.Replace("[Allergies]", "")
        _sdata = _sdata.Replace("[Complaints]", "")
        _sdata = _sdata.Replace("[Nurse Notes]", "")
        _sdata = _sdata.Replace("[Doctors Orders]", "")
        _sdata = _sdata.Replace("[Progress Notes]", "")
        _sdata = _sdata.Replace("[Care Plan]", "")
        _sdata = _sdata.Replace("[Vitals Anaesthetic Machine]", "")
        '------clean Extra data -------
        Return _sdata
    End Function
    ''' <summary>
    ''' Maps M, F and T to words. O, any other code, an empty string and Nothing all give "Other".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String

        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function
End Class
