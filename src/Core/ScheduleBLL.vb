Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Declares no members, so an instance carries no state of its own.
    ''' </summary>
    Public Class ScheduleBLL
    End Class
End Namespace
