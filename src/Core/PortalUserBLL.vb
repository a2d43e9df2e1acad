Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Portal users, a hospital's portal settings and counters, and the payment status of a
    ''' booking.
    ''' </summary>
    Public Class PortalUserBLL
        Public Function UserDetails(ByVal PunSlno As Long) As DataTable
            Return GetTable("SELECT PUC_EMAIL, PUC_MOBILE FROM PORTALUSER WHERE PUN_SLNO = @p0", PunSlno)
        End Function

        Public Function GetPortalSettings(ByVal MhCode As String) As DataTable
            Return GetTable("SELECT * FROM PORTALSETTINGS WHERE PSC_MHCODE = @p0", MhCode)
        End Function

        Public Function GetOPCounters(ByVal MhCode As String) As DataTable
            Return GetTable("SELECT CN_CODE, BL_CODE FROM OPCOUNTER WHERE CN_MHCODE = @p0", MhCode)
        End Function

        ''' <summary>
        ''' Writes Status, the gateway's reference, its reason and the cancel flag onto the booking
        ''' that BkSlno and MultiHospitalCode name. Returns True when that booking was updated,
        ''' False when there is none. The page passes Nothing as Transaction: the update runs on
        ''' its own connection.
        ''' </summary>
        Public Function UpdateAppointmentStatus(ByVal Appointment As PortalAppointmnetDTO, ByVal Transaction As Object,
                                                ByVal Status As String) As Object
            Return Execute("UPDATE APPBOOKING SET ApBk_PayStatus = @p0, ApBk_RefNumber = @p1, ApBk_Response = @p2, " &
                           "ApBk_Cancel = @p3 WHERE ApBk_Slno = @p4 AND ApBk_MhCode = @p5", Status, Appointment.RefNumber,
                           Appointment.ResponseString, Appointment.ADCCANCEL, Appointment.BkSlno, Appointment.MultiHospitalCode) > 0
        End Function
    End Class
End Namespace
