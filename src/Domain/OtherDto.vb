Namespace Cylaza.Sysatro.CAS.Domain
    ' Created by the page, which sets none of their members.
    Public Class DoctorDto
    End Class

    Public Class AppBlockDto
    End Class

    Public Class ScheduleDto
    End Class
End Namespace
