Namespace Cylaza.Sysatro.CAS.Core
    ' Created by the page, which calls none of their members.
    Public Class ScheduleBLL
    End Class

    Public Class SpecialityBLL
    End Class

    Public Class AppBlockBLL
    End Class

    Public Class SalutationBLL
    End Class

    Public Class AppointmentBLL
    End Class
End Namespace
