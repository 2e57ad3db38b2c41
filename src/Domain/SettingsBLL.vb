Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL

        ''' <summary>
        ''' Reads the hospital_settings row with the lowest hs_slno, so at least one row must exist
        ''' because Rows(0) is read without a count check. Only the exact text "Y" makes
        ''' DeptwiseTemplates True.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim _dt As DataTable = DataAccess.GetDataTable("SELECT deptwise_templates, web_image_path FROM hospital_settings ORDER BY hs_slno LIMIT 1")
            Dim _settings As New HospitalSettingsDto
            _settings.DeptwiseTemplates = _dt.Rows(0)("deptwise_templates") = "Y"
            _settings.WebImagePath = _dt.Rows(0)("web_image_path")
            Return _settings
        End Function

        ''' <summary>
        ''' A doctor with no doctor_settings row keeps the DTO's default "N". Otherwise the stored
        ''' value replaces it as it is.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Dim _dt As DataTable = DataAccess.GetDataTable("SELECT display_opconsult_data_ds FROM doctor_settings WHERE do_code = @p0", doCode & "")
            Dim _settings As New DoctorSettingsDto
            If _dt.Rows.Count > 0 Then
                _settings.DisplayOPConsultDatatoDS = _dt.Rows(0)("display_opconsult_data_ds")
            End If
            Return _settings
        End Function
    End Class
End Namespace
