Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalSettingsDto
        ''' <summary>0 when the hospital books by slot, any other value when it books by token.</summary>
        Public Property AppointmentMode As Integer
    End Class
End Namespace
