Imports Cylaza.Mediware.CAS.Core
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Discharge summary of an admission: the summary row per admission and doctor, its template
    ''' columns, NewMode detail rows, standard texts and attached images.
    ''' </summary>
    Public Class DischargeSummaryBLL

        ' The summary of admission @p0 for doctor @p3, narrowed by CvSlno @p1 and TrSlno @p2 where given.
        Private Const SummaryOf As String = " s.ip_no = @p0 AND s.do_code = @p3 AND (@p1 = '' OR s.cv_slno = @p1) AND (@p2 = '' OR s.tr_slno = @p2)"

        ''' <summary>
        ''' Sets the transfer serial on the admission's summary for the doctor, when one is given;
        ''' says whether a summary took it.
        ''' </summary>
        Public Function UpdateTrslno(ByVal trSlno As String, ByVal ipNo As String, ByVal doCode As String) As Boolean
            If trSlno & "" = "" Then Return False
            Return DataAccess.ExecuteNonQuery("UPDATE discharge_summary SET tr_slno = @p0 WHERE ip_no = @p1 AND do_code = @p2", trSlno, ipNo & "", doCode & "") > 0
        End Function

        Public Function GetDepartmentCode(ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT dp_code FROM doctor WHERE do_code = @p0", doCode & "")
        End Function

        Public Function GetDischargeSummary(ByVal ipNo As String, ByVal cvSlno As String, ByVal trSlno As String, ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT s.* FROM discharge_summary s WHERE" & SummaryOf & " ORDER BY s.ds_slno DESC LIMIT 1", ipNo & "", cvSlno & "", trSlno & "", doCode & "")
        End Function

        ''' <summary>
        ''' The department's template columns in display order, each with the text saved for it under
        ''' summary dsSlno in NewMode (DSC_DESCRIPTION). The page passes "", "E", "" and False for the
        ''' description, mode, control type and template filter; nothing narrows on them.
        ''' </summary>
        Public Function GetDischargeTemp(ByVal dpCode As String, ByVal description As String, ByVal mode As String, ByVal ctrlType As String,
                                         ByVal templatesOnly As Boolean, ByVal ipNo As String, ByVal dsSlno As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT t.slno, t.dtc_desc, t.dtc_displaydesc, t.dtc_ctrltype, t.dtc_texttype, t.dtc_dbcolumnname," &
                                           " t.dtc_predisdbcoulmnname, t.dtc_template, d.dsc_description FROM ds_template_column t" &
                                           " LEFT JOIN discharge_summary_detail d ON d.dtc_slno = t.slno AND d.ds_slno = @p1" &
                                           " WHERE t.dp_code = @p0 ORDER BY t.dtc_order, t.slno", dpCode & "", dsSlno)
        End Function

        ''' <summary>
        ''' The NewMode detail rows of summary dsSlno of the admission: of template column dtcSlno, or of
        ''' every column for 0.
        ''' </summary>
        Public Function GetDisSummaryDetl(ByVal ipNo As String, ByVal dsSlno As Long, ByVal dtcSlno As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT d.ds_slno, d.dtc_slno, d.dsc_description FROM discharge_summary_detail d" &
                                           " JOIN discharge_summary s ON s.ds_slno = d.ds_slno" &
                                           " WHERE s.ip_no = @p0 AND d.ds_slno = @p1 AND (@p2 = 0 OR d.dtc_slno = @p2) ORDER BY d.dtc_slno", ipNo & "", dsSlno, dtcSlno)
        End Function

        ''' <summary>
        ''' Saves the form in one transaction: mode "" adds the summary first, "E" edits summary dsSlno.
        ''' Each text goes into the summary's column ColumnName, or with NewMode "Y" into the detail row
        ''' of template column ColumnCode. False when the database refused.
        ''' </summary>
        Public Function SaveEditDisSummaryDetails(ByVal items As List(Of DischargeSummaryTransDto), ByVal ipNo As String, ByVal doCode As String, ByVal mode As String,
                                                  ByVal cvSlno As String, ByVal trSlno As String, ByVal dsSlno As Long, ByVal newMode As String) As Boolean
            Try
                Using _con As NpgsqlConnection = DataAccess.OpenConnection(), _trans As NpgsqlTransaction = _con.BeginTransaction()
                    If mode = "" Then
                        dsSlno = DataAccess.CreateCommand(_con, _trans, "INSERT INTO discharge_summary (ip_no, do_code, cv_slno, tr_slno) VALUES (@p0, @p1, @p2, @p3) RETURNING ds_slno",
                                                          ipNo & "", doCode & "", cvSlno & "", trSlno & "").ExecuteScalar()
                    End If
                    For Each _item As DischargeSummaryTransDto In items
                        If newMode = "Y" Then
                            DataAccess.CreateCommand(_con, _trans, "INSERT INTO discharge_summary_detail (ds_slno, dtc_slno, dsc_description) VALUES (@p0, @p1, @p2)" &
                                                     " ON CONFLICT (ds_slno, dtc_slno) DO UPDATE SET dsc_description = EXCLUDED.dsc_description",
                                                     dsSlno, CInt(_item.ColumnCode), DataAccess.UnDouble(_item.DischargeText)).ExecuteNonQuery()
                        Else
                            DataAccess.CreateCommand(_con, _trans, "UPDATE discharge_summary SET " & DataAccess.QuoteColumn(_item.ColumnName) & " = @p0 WHERE ds_slno = @p1",
                                                     DataAccess.UnDouble(_item.DischargeText), dsSlno).ExecuteNonQuery()
                        End If
                    Next
                    _trans.Commit()
                End Using
                Return True
            Catch ex As NpgsqlException
                Dim _gen As New GenFunction
                _gen.AddToLogFile("Method : SaveEditDisSummaryDetails , Exception: " & ex.Message, ex, ipNo, doCode)
                Return False
            End Try
        End Function

        ''' <summary>The department's standard texts (DTC_DESCRIPTION) of template column dtSlno, or of every column for 0.</summary>
        Public Function GetDischargeSummTemplate(ByVal dpCode As String, ByVal dtSlno As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT slno, dtc_description FROM ds_template_column WHERE dp_code = @p0 AND (@p1 = 0 OR slno = @p1) ORDER BY dtc_order, slno", dpCode & "", dtSlno)
        End Function

        ''' <summary>The images attached to the summary, in the order they were attached.</summary>
        Public Function GetDischargeImages(ByVal ipNo As String, ByVal cvSlno As String, ByVal trSlno As String, ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT i.imagefrom, i.icc_data, i.edc_desc FROM ds_image i JOIN discharge_summary s ON s.ds_slno = i.ds_slno WHERE" & SummaryOf &
                                           " ORDER BY i.img_slno", ipNo & "", cvSlno & "", trSlno & "", doCode & "")
        End Function
    End Class
End Namespace
