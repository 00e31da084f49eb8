' Converts a period-type enum value into its English unit name as a plain string, so the page can
' store or display a readable label instead of the enum value.
Imports System.Web.Script.Serialization
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Query.Criteria
Imports Cylaza.Sysatro.CAS.Query
Imports Cylaza.Sysatro.CAS.Domain.Enums
Imports Cylaza.Sysatro.CAS.CodeSet
Imports Cylaza.Sysatro.Lib

Partial Public Class ChecklistSave
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Process Functions"

    ''' <summary>
    ''' Each listed member maps to a string identical to its own name, for example PeriodTypes.Weeks
    ''' returns "Weeks".
    ''' </summary>
    Private Function GetPeriodType(ByVal nCode As EMRItemDto.PeriodTypes) As String
        Select Case nCode
            Case EMRItemDto.PeriodTypes.Days
                Return "Days"
            Case EMRItemDto.PeriodTypes.Weeks
                Return "Weeks"
            Case EMRItemDto.PeriodTypes.Hours
                Return "Hours"
            Case EMRItemDto.PeriodTypes.Months
                Return "Months"
            Case EMRItemDto.PeriodTypes.Years
                Return "Years"
            ' Any value without a listed case, including an undefined integer cast to the enum,
            ' returns an empty string rather than throwing.
            Case Else
                Return ""
        End Select
    End Function


#End Region

End Class
