Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The gateway's failure post for booking 1 of hospital H1, signed in as portal user 7, through
''' the compiled page class.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' Each test gets a fresh database, because every post writes to booking H1/1.
    ''' </summary>
    Public Sub New()
        TestDb.Create()
    End Sub

    ''' <summary>
    ''' When no hash is passed, it is signed like the gateway's own post: the salt, "failure",
    ''' fifteen empty fields, then txnid and key, joined by "|". BitConverter's dashed hex has its
    ''' dashes removed before posting. The post runs as portal user "7".
    ''' </summary>
    Private Shared Function PostFailure(ByVal errorCode As String, Optional ByVal booking As Integer = 1,
                                        Optional ByVal hash As String = Nothing) As String
        ' The gateway signs status, txnid and key (and the fields it leaves empty) with the merchant salt.
        If hash Is Nothing Then hash = BitConverter.ToString(SHA512.Create().ComputeHash(Encoding.UTF8.GetBytes(
            ConfigurationManager.AppSettings("PayUSalt") & "|failure" & New String("|"c, 15) & "T1|K1")))
        ' The page's HTML with each run of white space made one space.
        Dim html As String = SiteHost.Post("Bkslno=" & booking & "&MhCode=H1", "payuMoneyId=PAY123&Error=" & errorCode &
                                           "&status=failure&txnid=T1&key=K1&hash=" & hash.Replace("-", ""), "7")
        ' Collapsing white space lets the tests match cells as "<td> value </td>" whatever the
        ' markup's layout.
        Return Regex.Replace(html, "\s+", " ")
    End Function

    ''' <summary>
    ''' Returns pay status, reference, reason and cancel flag of booking H1/1, in that order.
    ''' </summary>
    Private Shared Function Recorded() As Object()
        Return TestDb.Query("SELECT ApBk_PayStatus, ApBk_RefNumber, ApBk_Response, ApBk_Cancel FROM APPBOOKING " &
                            "WHERE ApBk_Slno = 1 AND ApBk_MhCode = 'H1'").Rows(0).ItemArray
    End Function

    <Fact>
    Public Sub FailedPaymentIsRecorded()
        PostFailure("e502")
        ' Error e502 is stored as Transaction_aborted, payuMoneyId as the reference, and the
        ' cancel flag as "N".
        Assert.Equal({"F", "PAY123", "Transaction_aborted", "N"}, Recorded())
    End Sub

    <Fact>
    Public Sub PostNotSignedByTheGatewayChangesNothing()
        ' A hash of "0" fails the check, so all four columns stay null.
        PostFailure("e502", hash:="0")
        Assert.Equal({DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value}, Recorded())
    End Sub

    <Fact>
    Public Sub FailedBookingIsShown()
        Dim html As String = PostFailure("e502")
        ' The expected age is worked from the current year, so the check stays true as years pass.
        For Each cell As String In {"Asha Menon", (Date.Now.Year - 2000) & "Y / F", "12 Lake Road", "9876543210",
                                    "asha.menon@mail.com",
                                    "Dr.Ravi Kumar ( <span style='color:rgba(52, 165, 207, 0.69);'>Cardiology</span> )",
                                    "20/12/2026 , 09:30 AM", "1500.00"}
            Assert.Contains("<td> " & cell & " </td>", html)
        Next
    End Sub

    <Fact>
    Public Sub TokenBookingShowsTheTokenInsteadOfTheTime()
        ' Any nonzero HSN_APPMODE means token booking, so the time cell shows token 5.
        TestDb.Create("UPDATE HOSPITALSETTINGS SET HSN_APPMODE = 1;")
        Assert.Contains("<td> 20/12/2026 , 5 </td>", PostFailure("e502"))
    End Sub

    <Fact>
    Public Sub BookingWithoutBirthDateSexOrAddressShowsThemBlank()
        ' Booking 2 has no birth date, sex or address, so those cells are empty.
        Assert.Contains("<td> John </td> </tr> <tr> <td> </td> </tr> <tr> <td> </td> </tr> <tr> <td> 9876543210 </td>",
                        PostFailure("e502", 2))
    End Sub

    <Theory>
    <InlineData("E308", "Transaction_failed")>
    <InlineData("", "User_closed_browser_widow")>
    Public Sub ErrorCodeIsReadWhateverItsCaseAndAnEmptyOneAsTheBrowserClosed(ByVal code As String, ByVal reason As String)
        PostFailure(code)
        ' Index 2 is ApBk_Response. Uppercase "E308" still maps to its reason, and an empty code
        ' maps to the browser-closed reason.
        Assert.Equal(reason, Recorded()(2))
    End Sub
End Class
