Imports System.Configuration
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports Npgsql
Imports NpgsqlTypes

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Each row read becomes one table row under the heading of its page, so pages come out in
    ''' query order, one heading and one table each.
    ''' </summary>
    Public Class EMRIPDynamicPageDisplayBLL

        ' A div with, for each dynamic page of the visit, its name and a table of its fields and values.
        Public Function GetHTMLDataForDynamicDisplay(ByVal VisitNo As String, ByVal Mode As String, ByVal VisitDate As Date, ByVal DoCode As String, ByVal PageCode As String, ByVal FieldCode As String, ByVal OpnKey As String, ByVal UserCode As String) As HtmlGenericControl
            Dim divData As New HtmlGenericControl("div")
            ' Read from the session, not passed in; a Nothing or empty value compares equal to ""
            ' in Visual Basic and so drops the hospital filter.
            Dim HoCode As String = HttpContext.Current.Session("HoCode")
            Dim strSql As String = "SELECT page_name, field_name, field_value FROM emr_dynamic_page_data WHERE visit_no = @VisitNo AND mode = @Mode AND visit_date = @VisitDate"
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
                ' The text is left empty here because optional filters are appended to strSql
                ' after their parameters are added; the full text is set just before execution.
                Dim cmd As New NpgsqlCommand("", con)
                cmd.Parameters.AddWithValue("VisitNo", VisitNo)
                cmd.Parameters.AddWithValue("Mode", Mode)
                cmd.Parameters.AddWithValue("VisitDate", NpgsqlDbType.Date, VisitDate)
                ' Visit number, mode and date always filter; each of the three optional filters
                ' below is added only for a non-empty value, so an empty DoCode returns rows of
                ' every doctor.
                If DoCode <> "" Then
                    strSql += " AND do_code = @DoCode"
                    cmd.Parameters.AddWithValue("DoCode", DoCode)
                End If
                If OpnKey <> "" Then
                    strSql += " AND opn_key = @OpnKey"
                    cmd.Parameters.AddWithValue("OpnKey", OpnKey)
                End If
                If HoCode <> "" Then
                    strSql += " AND ho_code = @HoCode"
                    cmd.Parameters.AddWithValue("HoCode", HoCode)
                End If
                ' Ordering by page_order first keeps all rows of a page together. For example,
                ' Vitals (order 1) comes before Notes (order 2), and within a page field_order 1
                ' precedes 2.
                cmd.CommandText = strSql + " ORDER BY page_order, page_name, field_order"
                con.Open()
                Using dr As NpgsqlDataReader = cmd.ExecuteReader()
                    ' Nothing until a row is read; a change of page_name from the previous row
                    ' opens a new heading and table, and the rows that follow go into that table.
                    Dim strPageName As String = Nothing
                    Dim tblPage As HtmlTable = Nothing
                    While dr.Read()
                        If dr("page_name") <> strPageName Then
                            strPageName = dr("page_name")
                            ' InnerText is HTML-encoded, so markup in names or values is shown as
                            ' text, not rendered.
                            divData.Controls.Add(New HtmlGenericControl("h3") With {.InnerText = strPageName})
                            tblPage = New HtmlTable()
                            divData.Controls.Add(tblPage)
                        End If
                        Dim row As New HtmlTableRow()
                        row.Cells.Add(New HtmlTableCell() With {.InnerText = dr("field_name")})
                        ' ToString turns a database NULL (DBNull) into an empty cell.
                        row.Cells.Add(New HtmlTableCell() With {.InnerText = dr("field_value").ToString()})
                        tblPage.Rows.Add(row)
                    End While
                End Using
            End Using
            ' With no matching rows the div is returned with no children.
            Return divData
        End Function

    End Class
End Namespace
