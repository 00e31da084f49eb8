Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' One checklist entry (master fields), one item's answer and definition (detail fields), or one
    ''' column of the form's flat table (table fields).
    ''' </summary>
    Public Class DynDto
        Public Property PatientNo As String
        Public Property IpNo As String
        Public Property VistSlno As String
        Public Property PageNo As String
        Public Property FormCode As String
        Public Property TbSlno As String
        Public Property UserCode As String
        Public Property docode As String
        Public Property OPIP As String
        Public Property IncSlno As Integer
        Public Property EntryDate As Date

        Public Property IccValue As String
        Public Property FormDetCode As String
        Public Property FormDetValues As String
        Public Property FormDetDesc As String
        Public Property FormControlType As String
        Public Property FormDetOther As String
        Public Property FormDetOtherCaption As String
        Public Property FormDetOtherValues As String

        Public Property Tablename As String
        Public Property TableField As String
        Public Property TableValue As String
    End Class

End Namespace
