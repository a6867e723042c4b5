Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Declares no members, so an instance carries no state of its own.
    ''' </summary>
    Public Class AppBlockDto
    End Class
End Namespace
