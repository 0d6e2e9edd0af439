Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Xunit

' Runs against the site that test.sh starts, with rows of its own in the database.
Public Class DynamicPageSummaryTests

    Private Const PageUrl As String = "http://127.0.0.1:8080/EMR/DynamicPageSummary.aspx"
    ''' <summary>
    ''' Relative to the test run's working directory. It must be the file AddToLogFile appends to
    ''' under the site's App_Data.
    ''' </summary>
    Private Const LogFile As String = "../../../../src/App_Data/ErrorLog.txt"

    ' Inserts rows of (ho_code, visit_no, mode, visit_date, do_code, opn_key, page_name, page_order, field_name, field_order, field_value).
    Private Sub InsertRows(ByVal ParamArray rows As Object()())
        Using con As New NpgsqlConnection("Host=localhost;Database=emr;Username=emr;Password=emr")
            con.Open()
            For Each row As Object() In rows
                ' VALUES without a column list fills columns in table order, so each row array
                ' needs eleven values in the order listed above; a shorter array throws at row(i).
                Dim cmd As New NpgsqlCommand("INSERT INTO emr_dynamic_page_data VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", con)
                For i As Integer = 0 To 10
                    cmd.Parameters.AddWithValue("p" & i, row(i))
                Next
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    Private Function NewVisitNo() As String
        ' A fresh number per call keeps rows left by earlier runs or other tests out of each
        ' query, since rows inserted here are not removed.
        Return "V" & Guid.NewGuid().ToString("N")
    End Function

    Private Function GetPage(ByVal query As String) As String
        Return New WebClient().DownloadString(PageUrl & query)
    End Function

    Private Function LogLength() As Long
        ' Zero when the log does not exist yet, so a test can compare lengths before the first
        ' entry is written.
        Return If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)
    End Function

    Private Sub AssertEmptyDivData(ByVal html As String)
        ' Accepts DivData holding nothing or one empty div, which is how a div with no rows
        ' renders.
        Assert.Matches(New Regex("<div id=""DivData"">\s*(<div></div>)?\s*</div>"), html)
    End Sub

    <Fact>
    Public Sub ShowsThePagesAndFieldsOfTheVisitInOrder()
        Dim visitNo As String = NewVisitNo()
        Dim day As New Date(2026, 3, 5)
        ' Each row whose value contains "other" differs from the query in exactly one filter:
        ' visit, mode, date, doctor, hospital or key.
        InsertRows(
            {"H1", visitNo, "IP", day, "D1", "K1", "Notes", 2, "Advice", 2, "rest <2 days>"},
            {"H1", visitNo, "IP", day, "D1", "K1", "Notes", 2, "Complaint", 1, "fever"},
            {"H1", visitNo, "IP", day, "D1", "K1", "Vitals", 1, "Pulse", 2, "72"},
            {"H1", visitNo, "IP", day, "D1", "K1", "Vitals", 1, "BP", 1, "120/80"},
            {"H1", NewVisitNo(), "IP", day, "D1", "K1", "Vitals", 1, "BP", 3, "other visit"},
            {"H1", visitNo, "OP", day, "D1", "K1", "Vitals", 1, "BP", 3, "other mode"},
            {"H1", visitNo, "IP", day.AddDays(1), "D1", "K1", "Vitals", 1, "BP", 3, "other date"},
            {"H1", visitNo, "IP", day, "D2", "K1", "Vitals", 1, "BP", 3, "other doctor"},
            {"H2", visitNo, "IP", day, "D1", "K1", "Vitals", 1, "BP", 3, "other hospital"},
            {"H1", visitNo, "IP", day, "D1", "K2", "Vitals", 1, "BP", 3, "other key"})

        ' VisitDate is day-first: 05/03/2026 is 5 March, matching day.
        Dim html As String = GetPage("?VisitNo=" & visitNo & "&Mode=IP&VisitDate=05/03/2026&DoCode=D1&HoCode=H1&OpnKey=K1")

        Assert.Matches("<title>\s*Treatment Summary\s*</title>", html)
        ' Expected order: Vitals (page_order 1) before Notes (2). BP (field_order 1) precedes
        ' Pulse, and Complaint precedes Advice even though Advice was inserted first. The angle
        ' brackets are HTML-encoded.
        Dim shown As String() = {"<h3>Vitals</h3>", ">BP<", ">120/80<", ">Pulse<", ">72<", "<h3>Notes</h3>", ">Complaint<", ">fever<", ">Advice<", ">rest &lt;2 days&gt;<"}
        Dim position As Integer = 0
        For Each text As String In shown
            Dim found As Integer = html.IndexOf(text, position)
            ' Searching from the previous match and requiring a later index forces each text to
            ' appear after the one before it.
            Assert.True(found > position, text & " in its place")
            position = found
        Next
        ' The word appears only in values of the excluded rows, so any row leaking past a filter
        ' fails here.
        Assert.DoesNotContain("other", html)
    End Sub

    <Fact>
    Public Sub WithoutModeShowsOutPatientRowsOfEveryDoctor()
        Dim visitNo As String = NewVisitNo()
        Dim day As New Date(2026, 3, 6)
        InsertRows(
            {"H1", visitNo, "OP", day, "D1", "K1", "Vitals", 1, "BP", 1, "first doctor"},
            {"H1", visitNo, "OP", day, "D2", "K2", "Vitals", 1, "Pulse", 2, "second doctor"},
            {"H1", visitNo, "IP", day, "D1", "K1", "Vitals", 1, "BP", 3, "in-patient"})

        ' Only visit number and date are given; the outpatient rows of both doctors must show, but
        ' not the inpatient row.
        Dim html As String = GetPage("?VisitNo=" & visitNo & "&VisitDate=06/03/2026")

        Assert.Contains(">first doctor<", html)
        Assert.Contains(">second doctor<", html)
        Assert.DoesNotContain("in-patient", html)
    End Sub

    <Fact>
    Public Sub AVisitDateThatIsNoDateShowsNothingAndLogsNothing()
        Dim visitNo As String = NewVisitNo()
        Dim logBefore As Long = LogLength()

        ' 31/02/2026 is no real date, and an empty value is no date either. Each must give empty
        ' DivData without adding a log entry.
        AssertEmptyDivData(GetPage("?VisitNo=" & visitNo & "&VisitDate=31/02/2026"))
        AssertEmptyDivData(GetPage("?VisitNo=" & visitNo & "&VisitDate="))

        Assert.Equal(logBefore, LogLength())
    End Sub

    <Fact>
    Public Sub AFailedLookupIsLoggedAndThePageStillAnswers()
        Dim logBefore As Long = LogLength()

        ' With no VisitNo the lookup is expected to fail. The failure is logged, yet the page
        ' still answers with empty DivData.
        AssertEmptyDivData(GetPage("?Mode=IP&VisitDate=05/03/2026"))

        ' Reads only what was appended since logBefore, so older entries cannot satisfy the
        ' checks.
        Dim entry As String = File.ReadAllText(LogFile).Substring(CInt(logBefore))
        Assert.Contains("Method : Page_Load", entry)
        Assert.Contains("/EMR/DynamicPageSummary.aspx?Mode=IP", entry)
    End Sub

End Class
