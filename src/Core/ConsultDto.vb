Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>An OP consultation; the text fields are never Nothing.</summary>
    Public Class OpConsultDto
        Public Property OpnKey As Long
        ''' <summary>
        ''' Each text property here starts as "", which is what makes the summary's never-Nothing
        ''' rule hold for a new instance.
        ''' </summary>
        Public Property InsuranceSlNo As String = ""
        Public Property OtherDiagnosis As String = ""
        Public Property OtherAllergy As String = ""
        Public Property Complaints As String = ""
        Public Property HistoryOfComplaints As String = ""
        Public Property GeneralExam As String = ""
        Public Property LocalExam As String = ""
        Public Property VisitDate As Date
    End Class

    ''' <summary>A doctor's rounds consultation of an admission; VisitSlNo is Nothing when there is none.</summary>
    Public Class IPConsultDto
        Public Property OpnKey As Long
        ''' <summary>
        ''' Unlike the other text properties, this one has no initializer, so it stays Nothing in
        ''' the empty result that GetIPConsultation returns when no consultation matches.
        ''' </summary>
        Public Property VisitSlNo As String
        Public Property VisitDate As Date
        Public Property DoctorCode As String = ""
        Public Property PatientNo As String = ""
        Public Property IPOthrDiagnosis As String = ""
        Public Property IPOthrAdvice As String = ""
        Public Property IPOthrInvestigation As String = ""
    End Class

    ''' <summary>
    ''' The properties have no defaults; DoctorBLL.Retrieve sets each of them, turning a database
    ''' Null into "".
    ''' </summary>
    Public Class DoctorDto
        Public Property DocName As String
        Public Property DocQualification As String
        Public Property Speciality As String
        Public Property DocRegNo As String
    End Class

    Public Class HospitalSettingsDto
        ''' <summary>"C" or "F".</summary>
        Public Property DefaultUnitOfTemp As String = "C"
    End Class

    Public Class EMRItemDto
        ''' <summary>Period units as stored in PERIODTYPE.</summary>
        Public Enum PeriodTypes
            Days = 1
            Weeks = 2
            Hours = 3
            Months = 4
            Years = 5
        End Enum
    End Class

End Namespace
