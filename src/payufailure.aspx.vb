' Handles the payment gateway's return to the failure page. On the first request it reads the
' booking serial and hospital code from the query string, fills the public display fields
' (patient, doctor, date, time or token, fee) from the appointment and portal-user tables, and
' copies several of them into ViewState. It then checks the posted hash and, only if it matches,
' writes a failed-payment status with the gateway reference and a readable error reason onto the
' booking. LoadDetails runs before UpdateAppointment because it sets PunSlno from the session,
' which UpdateAppointment then receives, and both read hosCode as shared page state.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class PP_PayUFailure
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents hidpttype As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPay As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Public so the page markup can render them; they are filled only on the first request,
    ''' because postbacks skip LoadDetails and nothing here restores them from ViewState.
    ''' </summary>
    Public PatientName As String = ""
    Public PatientAge As String = ""
    Public PatientAddress As String = ""
    Public PatientEmail As String = ""
    Public PatientContact As String = ""
    Public AppDoctor As String = ""
    Public AppSepecialty As String = ""
    Public AppDate As String = ""
    Public AppTime As String = ""
    Public AppToken As String = ""
    Public AppHospital As String = ""

    Public GatewayName As String = ""
    Public Amount As String = ""
    ''' <summary>
    ''' Set in Page_Load or LoadDetails and handed on to UpdateAppointment within the same request.
    ''' </summary>
    Dim bkslno As String = ""
    Dim hosCode As String = ""
    Dim PunSlno As String = ""
    Dim AppType As String = ""
    Dim PgSlno As String = ""

    Dim _genFun As New GenFunction
    ''' <summary>
    ''' Both steps run only when the request is not a postback, so a postback neither reloads the
    ''' display fields nor repeats the failed-status update.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            bkslno = Request.QueryString("Bkslno")
            hosCode = Request.QueryString("MhCode")
            LoadDetails()
            UpdateAppointment(bkslno, PgSlno, PunSlno)
        End If
    End Sub

    Private Sub LoadDetails()
        PunSlno = Session("PortalUserCode")
        ' Stored in ViewState so these values travel with the page across postbacks without the
        ' query string or session.
        ViewState("Bkslno") = bkslno
        ViewState("MhCode") = hosCode
        ViewState("PunSlno") = PunSlno
        Dim dtUserInfo As DataTable
        Dim dtapp As DataTable
        dtUserInfo = (New PortalUserBLL).UserDetails(Val(PunSlno))
        'New appointment table 
        dtapp = (New AppointmentBLL).GetAppointmentInfo(bkslno, hosCode, "", "S")
        Dim dtoption As HospitalSettingsDto
        Dim _setBLL As New SettingsBLL()
        dtoption = _setBLL.GetHospitalSettings()
        ' AppointmentMode 0 selects AppType "S" and any other value selects "T"; AppType later
        ' decides whether AppTime shows the booked start time or the token number.
        If dtoption.AppointmentMode = 0 Then
            AppType = "S"
        Else
            AppType = "T"

        End If
        Dim dtFeeDetails As DataTable = (New PortalUserBLL).GetPortalSettings(hosCode)
        ' With no settings row, Amount keeps its initial empty string; only the first row is read.
        If dtFeeDetails.Rows.Count > 0 Then
            If Not IsDBNull(dtFeeDetails.Rows(0)("PSN_APPAMOUNT")) Then
                ' Two decimals with digit grouping off, e.g. 1500 becomes "1500.00", not "1,500.00".
                Amount = FormatNumber(dtFeeDetails.Rows(0)("PSN_APPAMOUNT"), 2, , , TriState.False)
            Else
                Amount = ""
            End If
        End If
        ViewState("Amount") = Amount
        If dtapp.Rows.Count > 0 Then
            ' ProperCase capitalises the first letter of each word of the stored name.
            PatientName = StrConv(dtapp.Rows(0)("ApBk_PtName"), VbStrConv.ProperCase)
            ViewState("PatientName") = PatientName
            Dim dtDob As New Date
            Dim PatAge As Int64
            If Not IsDBNull(dtapp.Rows(0)("Dob")) Then
                ' Formats the birth date as dd/MM/yyyy and parses it back into dtDob, the value
                ' the age arithmetic below works from.
                _genFun.ConvertToDate(_genFun.GetDateString(CDate(dtapp.Rows(0)("Dob")), "dd/MM/yyyy"), dtDob, "dd/MM/yyyy")
                ' DateDiff by year counts year boundaries crossed, so one is taken off while this
                ' year's birthday is still to come, e.g. born 31/12/2000 gives 23 on 01/01/2024.
                PatAge = DateDiff(DateInterval.Year, dtDob, Date.Now.Date)
                If dtDob.AddYears(PatAge) > Date.Now.Date Then PatAge -= 1
                PatientAge = PatAge & "Y"
            Else
                PatientAge = ""
            End If
            ' With a birth date and a Sex value of "F" this gives e.g. "34Y / F"; with no birth
            ' date it starts with " / ", and with no sex only a trailing space is added.
            If Not IsDBNull(dtapp.Rows(0)("Sex")) Then
                PatientAge = PatientAge & " / " & dtapp.Rows(0)("Sex")
            Else
                PatientAge = PatientAge & " "
            End If
            If Not IsDBNull(dtapp.Rows(0)("ApBk_PtAddress")) Then
                PatientAddress = StrConv(dtapp.Rows(0)("ApBk_PtAddress"), VbStrConv.ProperCase)

            Else
                PatientAddress = ""
            End If
            ViewState("PatientAddress") = PatientAddress
            If Not IsDBNull(dtapp.Rows(0)("DOC_NAME")) Then
                AppDoctor = StrConv(dtapp.Rows(0)("DOC_NAME"), VbStrConv.ProperCase)
            Else
                AppDoctor = ""
            End If
            If Not IsDBNull(dtapp.Rows(0)("SPC_DESC")) Then
                AppSepecialty = StrConv(dtapp.Rows(0)("SPC_DESC"), VbStrConv.ProperCase)
            Else
                AppSepecialty = ""
            End If
            ' Embeds an HTML span around the specialty, which renders as coloured text only if the
            ' markup outputs AppDoctor without HTML encoding; with both values missing it still
            ' reads "Dr. (  )" plus the span.
            AppDoctor = "Dr." & AppDoctor & " ( <span style='color:rgba(52, 165, 207, 0.69);'>" & AppSepecialty & "</span> )"

            If Not IsDBNull(dtapp.Rows(0)("ApBk_AppDate")) Then
                AppDate = _genFun.GetDateString(CDate(dtapp.Rows(0)("ApBk_AppDate")), "dd/MM/yyyy")

            Else
                AppDate = ""
            End If

            ' For "S" the time comes from ApBk_AppFrom as e.g. "09:30 AM" and the token is blank;
            ' for "T" it is the reverse. The two are then joined with a space, so one side is
            ' always empty, e.g. token 12 gives " 12".
            If AppType = "S" Then
                AppTime = _genFun.GetDateString(CDate(dtapp.Rows(0)("ApBk_AppFrom")), "hh:mm tt")
                AppToken = ""
            Else

                AppTime = ""
                AppToken = CStr(dtapp.Rows(0)("ApBk_AppToken"))

            End If
            AppTime = AppTime & " " & AppToken
        End If
        ' Email is lower-cased for display, while the mobile number is taken as stored.
        If dtUserInfo.Rows.Count > 0 Then

            If Not IsDBNull(dtUserInfo.Rows(0)("PUC_EMAIL")) Then
                PatientEmail = StrConv(dtUserInfo.Rows(0)("PUC_EMAIL"), VbStrConv.Lowercase)

            Else
                PatientEmail = ""
            End If
            ViewState("PatientEmail") = PatientEmail

            If Not IsDBNull(dtUserInfo.Rows(0)("PUC_MOBILE")) Then
                PatientContact = dtUserInfo.Rows(0)("PUC_MOBILE")

            Else
                PatientContact = ""
            End If
            ViewState("PatientContact") = PatientContact
        End If
    End Sub
    ''' <summary>
    ''' Marks the booking's payment as failed ("F") and records the gateway reference and error
    ''' reason. Returns True only when the update reports Boolean True. A post whose hash is not
    ''' the gateway's changes nothing and returns False.
    ''' </summary>
    Private Function UpdateAppointment(ByVal BookingSlno As String, ByVal PgSlno As String, _
                                          ByVal PunSlno As String) As Boolean
        ' Checked before anything else, so a post that fails the hash check reads and writes
        ' nothing.
        If Not IsGatewayHashValid() Then Return False
        Dim AdvCode As String = ""
        Dim DtAdvfee As Double = Nothing
        Dim DtResult As Object
        Dim DtConfee As String = "0"
        Dim PortalSettings As DataTable
        Dim BlCode As String = ""
        Dim OpCounterCode As String = ""
        Dim DtAppToken As Integer = 0
        Dim ConfeeAuth As String = ""
        Dim AppointDetails As DataTable
        Dim UserDetails As DataTable

        Dim ConsPortalSettings As New DataTable
        ' The first settings row supplies the OP counter code and the advance and consultation
        ' codes and fees.
        PortalSettings = (New PortalUserBLL).GetPortalSettings(hosCode.ToString)
        If Not IsNothing(PortalSettings) Then
            If PortalSettings.Rows.Count > 0 Then
                OpCounterCode = PortalSettings.Rows(0)("PSC_OPCNTRCODE")
            End If
            'To Get Hospital Advance Details
            Dim dvDistinct As DataView
            dvDistinct = New DataView(PortalSettings)
            ' ToTable with distinct set to True keeps one row per unique PSC_ADVCODE and
            ' PSC_CONCODE pair.
            ConsPortalSettings = dvDistinct.ToTable(True, "PSC_ADVCODE", "PSC_CONCODE")
            If Not IsDBNull(PortalSettings.Rows(0)("PSC_ADVCODE")) Then
                AdvCode = PortalSettings.Rows(0)("PSC_ADVCODE")
                DtAdvfee = Val(PortalSettings.Rows(0)("PSN_ADVFEE"))
            End If
            'To Get Consultations Fee and Consultation Code
            If Not IsDBNull(PortalSettings.Rows(0)("PSC_CONCODE")) Then
                ConfeeAuth = PortalSettings.Rows(0)("PSC_CONCODE")
                DtConfee = Val(PortalSettings.Rows(0)("PSN_CONFEE"))
            End If
        End If

        Dim CountersDt As DataTable = (New PortalUserBLL).GetOPCounters(hosCode.ToString)
        If Not IsNothing(CountersDt) Then
            If CountersDt.Rows.Count > 0 Then
                ' BL_CODE is found by matching the counter's CN_CODE to the settings' counter
                ' code; no match leaves BlCode empty.
                Dim rowArray As DataRow() = CountersDt.Select("[CN_CODE]=" & "'" & OpCounterCode & "'")
                If rowArray.Count > 0 Then
                    If Not IsDBNull(rowArray(0).Item("BL_CODE")) Then
                        BlCode = rowArray(0).Item("BL_CODE")
                    End If
                End If
            End If
        End If
        Dim updateApp As New PortalAppointmnetDTO
        ' CLng requires a numeric booking serial; the first appointment row supplies the patient
        ' number, token, dates and doctor used in the update.
        AppointDetails = (New AppointmentBLL).GetAppointmentInfo(CLng(BookingSlno), hosCode, "", "S")
        Dim PatName As String = ""
        ' The name sent with the update comes from the patient record found by ApBk_PtNo, not from
        ' the booking's ApBk_PtName, and stays empty when no patient row is found.
        Dim dtpatdetails As DataTable = (New PatientBLL).GetPatientById(AppointDetails.Rows(0)("ApBk_PtNo"), "", "", "", "")


        If Not IsNothing(dtpatdetails) Then
            If dtpatdetails.Rows.Count > 0 Then
                PatName = dtpatdetails.Rows(0)("PTC_PTNAME")
            End If
        End If
        Dim PtMobile As String = ""
        ' The mobile number prefers the portal user's PUC_MOBILE and falls back to the booking's
        ' ApBk_PtMobile only when that column is null; with no user row it stays empty.
        UserDetails = (New PortalUserBLL).UserDetails(Val(PunSlno))
        If Not IsNothing(UserDetails) Then
            If UserDetails.Rows.Count > 0 Then
                If Not IsDBNull(UserDetails.Rows(0)("PUC_MOBILE")) Then
                    PtMobile = UserDetails.Rows(0)("PUC_MOBILE")
                Else
                    PtMobile = AppointDetails.Rows(0)("ApBk_PtMobile")
                End If
            End If
        End If

        With updateApp
            .ADCCANCEL = "N"
            .BkSlno = BookingSlno
            .MultiHospitalCode = hosCode.ToString
            ' The gateway reference and the mapped error reason are what the failed status records
            ' against this booking.
            .RefNumber = Request.Form("payuMoneyId").Trim
            .ResponseString = GetErrorCode(Request.Form("Error"))
            ' ApBk_CAppDate is parsed as dd/MM/yyyy into the DTO's AppDate.
            _genFun.ConvertToDate(AppointDetails.Rows(0)("ApBk_CAppDate"), .AppDate, "dd/MM/yyyy")
            .tokenNo = AppointDetails.Rows(0)("ApBk_AppToken")
            If Not IsDBNull(AppointDetails.Rows(0)("ApBk_AppFrom")) Then
                .Fromdate = CDate(AppointDetails.Rows(0)("ApBk_AppFrom"))
            Else
                ' A null start time sends Nothing instead of passing DBNull to CDate.
                .Fromdate = Nothing
            End If
            .Mobile = PtMobile
            .PatientName = PatName
            .PatientNumber = AppointDetails.Rows(0)("ApBk_PtNo")
            .DoCode = AppointDetails.Rows(0)("ApBk_DoctorCode")
        End With
        ' Status "F" marks the payment as failed; the second argument is passed as Nothing.
        DtResult = (New PortalUserBLL).UpdateAppointmentStatus(updateApp, Nothing, "F")
        ' Any non-Boolean result, such as Nothing, is treated the same as False.
        If TypeOf DtResult Is Boolean Then
            If CBool(DtResult) = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True when the posted hash is the gateway's reverse hash of the posted fields, the SHA-512 of
    ''' [additionalCharges|]salt|status||||||udf5|udf4|udf3|udf2|udf1|email|firstname|productinfo|amount|txnid|key,
    ''' with the merchant salt from the PayUSalt app setting.
    ''' </summary>
    Private Function IsGatewayHashValid() As Boolean
        ' Starts from the salt and appends each field after a pipe in this fixed reverse order.
        ' Each of the five empty names adds "|" followed by nothing, because Request.Form returns
        ' Nothing for a key that is not posted, and this produces the run of pipes between status
        ' and udf5. For example, salt "s" and status "failure" begin the text as
        ' "s|failure||||||".
        Dim hashText As String = System.Configuration.ConfigurationManager.AppSettings("PayUSalt")
        For Each field As String In {"status", "", "", "", "", "", "udf5", "udf4", "udf3", "udf2", "udf1", _
                                     "email", "firstname", "productinfo", "amount", "txnid", "key"}
            hashText = hashText & "|" & Request.Form(field)
        Next
        ' A non-empty additionalCharges value goes in front of the salt with its own pipe. When
        ' the field is absent, Nothing compares equal to "" in VB, so nothing is added.
        If Request.Form("additionalCharges") <> "" Then hashText = Request.Form("additionalCharges") & "|" & hashText
        ' SHA-512 yields 64 bytes, which BitConverter renders as 128 upper-case hex digits once
        ' the dashes are removed. The ordinal case-insensitive compare accepts the posted hash in
        ' either case, and a missing hash never matches.
        Dim hash As Byte() = SHA512.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(hashText))
        Return String.Equals(BitConverter.ToString(hash).Replace("-", ""), Request.Form("hash"), StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Maps the gateway's error code to a readable reason, matching case-insensitively through
    ''' ToLower, so "E308" and "e308" both give "Transaction_failed". Any code not listed, including
    ''' an empty string, falls through to the final default.
    ''' </summary>
    Private Function GetErrorCode(ByVal cErrorCode As String) As String

        Select Case cErrorCode.ToLower

            Case "e502"
                Return "Transaction_aborted"
            Case "e503"
                Return "Transaction_cancelled"
            Case "e308"
                Return "Transaction_failed"
            Case "e202"
                Return "Transaction_invalid"
            Case "e306"
                Return "Transaction_invalid_pg"
            Case "e703"
                Return "Transaction_number_error"
            Case "e501"
                Return "Unknown_error"
            Case "e500"
                Return "Unknown_error_pg"
            Case "e702"
                Return "Amount_difference"
            Case "e303"
                Return "Authentication_error"
            Case "e335"
                Return "Authentication_incomplete"
            Case "e312"
                Return "Bank_denied"
            Case "e208"
                Return "Bank_server_error"
            Case "e324"
                Return "Card_fraud_suspected"
            Case "e218"
                Return "Card_issuer_timed_out"
            Case "e900"
                Return "Card_not_enrolled"
            Case "e305"
                Return "Card_number_invalid"
            Case "e213"
                Return "Checksum_failure"
            Case "e313"
                Return "Cvc_failure"
            Case "e504"
                Return "Duplicate_transaction"
            Case "e311"
                Return "Expired_card"
            Case "e336"
                Return "Expiry_date_low_funds"
            Case "e219"
                Return "Incomplete_bank_response"
            Case "e712"
                Return "Incomplete_data"
            Case "e706"
                Return "Insufficient_funds"
            Case "e719"
                Return "Insufficient_funds_authentication_failure"
            Case "e713"
                Return "Insufficient_funds_expiry_invalid"
            Case "e718"
                Return "Insufficient_funds_invalid_cvv"
            Case "e903"
                Return "International_card_not_allowed"
            Case "e717"
                Return "Invalid_account_number"
            Case "e715"
                Return "Invalid_amount"
            Case "e709"
                Return "Invalid_card_name"
            Case "e902"
                Return "Invalid_card_type"
            Case "e331"
                Return "Invalid_email_id"
            Case "e323"
                Return "Invalid_expiry_date"
            Case "e327"
                Return "Invalid_login"
            Case "e211"
                Return "Network_error"
            Case "e000"
                Return "No_error"
            Case "e328"
                Return "Parameters_mismatch"
            Case "e600"
                Return "PayUMoney_api_error"
            Case "e716"
                Return "Permitted_bank_settings_error"
            Case "e708"
                Return "Pin_retries_exceeded"
            Case "e325"
                Return "Restricted_card"
            Case "e901"
                Return "Retry_limit_exceeded"
            Case "e201"
                Return "Brand_invalid"
            Case Else
                Return "User_closed_browser_widow"
        End Select
    End Function

End Class
