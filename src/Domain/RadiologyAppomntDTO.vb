Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A block of a radiology machine's time on one day.</summary>
    Public Class RadiologyAppomntDTO
        ''' <summary>
        ''' CancelBlockApp matches this key; CreateBlockAppnmnt returns the new value.
        ''' </summary>
        Public Property EQBLK_No As Integer
        Public Property EQBLK_Date As Date
        ''' <summary>
        ''' Only the time of day is stored, because of the ::time cast.
        ''' </summary>
        Public Property EQBLK_FrmTime As DateTime
        Public Property EQBLK_ToTime As DateTime
        Public Property EQBLK_Remarks As String
        Public Property EQBLK_User As String
        Public Property EQ_Code As String
        Public Property EQ_TypeCode As String
        ''' <summary>
        ''' Stored as a one-character string; the tests use N for live and Y for cancelled.
        ''' </summary>
        Public Property EQBLK_Cancel As Char
    End Class
End Namespace
