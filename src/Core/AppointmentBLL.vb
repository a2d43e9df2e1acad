Namespace Cylaza.Mediware.CAS.Core
    Public Class AppointmentBLL
        ''' <summary>
        ''' The booking that BookingSlno and MhCode name, with its patient's date of birth and sex
        ''' (Dob, Sex) and its doctor's name and specialty (DOC_NAME, SPC_DESC). The page passes
        ''' two more filters, both of which this query leaves aside.
        ''' </summary>
        Public Function GetAppointmentInfo(ByVal BookingSlno As Long, ByVal MhCode As String,
                                           ByVal ParamArray Filters() As String) As DataTable
            Return GetTable("SELECT b.*, p.PTD_DOB AS Dob, p.PTC_SEX AS Sex, d.DOC_NAME, d.SPC_DESC FROM APPBOOKING b " &
                            "LEFT JOIN PATIENT p ON p.PTC_PTNO = b.ApBk_PtNo LEFT JOIN DOCTOR d ON d.DOC_CODE = b.ApBk_DoctorCode " &
                            "WHERE b.ApBk_Slno = @p0 AND b.ApBk_MhCode = @p1", BookingSlno, MhCode)
        End Function
    End Class
End Namespace
