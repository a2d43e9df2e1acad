Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>A booking's payment result, as the payment pages hand it to PortalUserBLL.</summary>
    Public Class PortalAppointmnetDTO
        ''' <summary>
        ''' Written to ApBk_Cancel by UpdateAppointmentStatus.
        ''' </summary>
        Public Property ADCCANCEL As String
        ''' <summary>
        ''' BkSlno and MultiHospitalCode together pick the booking that gets updated.
        ''' </summary>
        Public Property BkSlno As Long
        Public Property MultiHospitalCode As String
        ''' <summary>
        ''' Stored as ApBk_RefNumber, and ResponseString as ApBk_Response.
        ''' </summary>
        Public Property RefNumber As String
        Public Property ResponseString As String
        Public Property AppDate As Date
        Public Property tokenNo As Integer
        Public Property Fromdate As Date
        Public Property Mobile As String
        Public Property PatientName As String
        Public Property PatientNumber As String
        Public Property DoCode As String
    End Class
End Namespace
