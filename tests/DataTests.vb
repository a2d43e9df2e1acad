Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DataTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every fact starts from a freshly made
    ''' database.
    ''' </summary>
    Public Sub New()
        TestDb.Create()
    End Sub

    <Fact>
    Public Sub BookingIsFoundByBothKeys()
        ' The two trailing filters are ignored. Booking 1 also exists under H1, so this checks
        ' that both keys are matched.
        Dim booking As DataTable = (New AppointmentBLL).GetAppointmentInfo(1, "H2", "", "S")
        Assert.Equal(1, booking.Rows.Count)
        Assert.Equal(7L, booking.Rows(0)("ApBk_AppToken"))
    End Sub

    <Fact>
    Public Sub StatusUpdateChangesOnlyTheNamedBooking()
        Dim failed As New PortalAppointmnetDTO With {.BkSlno = 1, .MultiHospitalCode = "H1", .ADCCANCEL = "N",
                                                    .RefNumber = "PAY1", .ResponseString = "Bank_denied"}
        ' UpdateAppointmentStatus returns a boxed Boolean, so it is compared with True.
        Assert.Equal(True, (New PortalUserBLL).UpdateAppointmentStatus(failed, Nothing, "F"))
        Dim rows As DataTable = TestDb.Query("SELECT ApBk_PayStatus, ApBk_RefNumber, ApBk_Response, ApBk_Cancel " &
                                             "FROM APPBOOKING ORDER BY ApBk_MhCode, ApBk_Slno")
        Assert.Equal({"F", "PAY1", "Bank_denied", "N"}, rows.Rows(0).ItemArray)
        ' The other two bookings keep a null pay status, so the WHERE clause touched only H1/1.
        Assert.All({rows.Rows(1), rows.Rows(2)}, Sub(row) Assert.True(IsDBNull(row("ApBk_PayStatus"))))

        failed.BkSlno = 3
        ' H1 has no booking 3, so no row changes and the result is False.
        Assert.Equal(False, (New PortalUserBLL).UpdateAppointmentStatus(failed, Nothing, "F"))
    End Sub
End Class
