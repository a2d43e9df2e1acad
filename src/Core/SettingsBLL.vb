Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class SettingsBLL
        ''' <summary>The hospital's settings; AppointmentMode stays 0 (slot booking) when no row is held.</summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim settings As New HospitalSettingsDto
            Dim table As DataTable = GetTable("SELECT HSN_APPMODE FROM HOSPITALSETTINGS")
            If table.Rows.Count > 0 Then settings.AppointmentMode = table.Rows(0)("HSN_APPMODE")
            Return settings
        End Function
    End Class
End Namespace
