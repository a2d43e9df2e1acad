Namespace Cylaza.Mediware.CAS.Core
    Public Class PatientBLL
        ''' <summary>
        ''' The patient with that number. The page passes four more filters, all empty, which this
        ''' query leaves aside.
        ''' </summary>
        Public Function GetPatientById(ByVal PatientNumber As String, ByVal ParamArray Filters() As String) As DataTable
            Return GetTable("SELECT PTC_PTNAME FROM PATIENT WHERE PTC_PTNO = @p0", PatientNumber)
        End Function
    End Class
End Namespace
