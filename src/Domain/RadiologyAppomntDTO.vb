Namespace Cylaza.Sysatro.CAS.Domain
    ' A block of a machine's slots.
    Public Class RadiologyAppomntDTO
        Public Property EQBLK_No As Integer
        Public Property EQ_Code As String
        Public Property EQ_TypeCode As String
        Public Property EQBLK_Date As Date
        ''' <summary>
        ''' Only the time of day is stored from this and EQBLK_ToTime, and only the date from
        ''' EQBLK_Date.
        ''' </summary>
        Public Property EQBLK_FrmTime As Date
        Public Property EQBLK_ToTime As Date
        Public Property EQBLK_Remarks As String
        ''' <summary>
        ''' Written to BLOCK_CANCEL as one-character text.
        ''' </summary>
        Public Property EQBLK_Cancel As Char
        Public Property EQBLK_User As String
    End Class
End Namespace
