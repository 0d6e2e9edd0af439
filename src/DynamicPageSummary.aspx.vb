Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class EMR_DynamicPageSummary
    Inherits System.Web.UI.Page

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

    End Sub

    ''' <summary>
    ''' Reads request values, asks EMRIPDynamicPageDisplayBLL for a display control, renders it to
    ''' markup and puts that into DivData; any exception is only logged, so the page still renders.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objEMRIPDynamicPageDisplayBLL As New EMRIPDynamicPageDisplayBLL
        Dim Mode As String
        Dim DoCode As String = ""
        Dim dtVisitDate As Date
        Dim GF As New GenFunction
        Dim sbHtml As New System.Text.StringBuilder
        Try
            ' Only DoCode is read strictly from the query string; the other values use Request(),
            ' which also searches the form, cookies and server variables.
            If IsNothing(Request.QueryString("DoCode")) = False Then DoCode = Request.QueryString("DoCode")
            ' HoCode is stored only when it is non-empty, so an earlier session value survives
            ' requests that leave it out.
            If Request("HoCode") <> "" Then Session("HoCode") = Request("HoCode")
            ' The visit date is parsed day-first, in the dd/MM/yyyy pattern.
            GF.ConvertToDate(Request("VisitDate"), dtVisitDate, "dd/MM/yyyy")
            If IsNothing(Request("Mode")) = False Then
                Mode = Request("Mode")
            Else
                ' Mode defaults to "OP" when the request does not supply it.
                Mode = "OP"
            End If

            Dim ctlDynamicDisplay As HtmlGenericControl = objEMRIPDynamicPageDisplayBLL.GetHTMLDataForDynamicDisplay(Request("VisitNo"), Mode, dtVisitDate, DoCode, "", "", Request("OpnKey"), "")
            If IsNothing(ctlDynamicDisplay) = False Then
                ' The control is rendered through an HtmlTextWriter into a StringWriter to get its
                ' markup as a string.
                Dim stw As StringWriter = New StringWriter()
                Dim htmlW As HtmlTextWriter = New HtmlTextWriter(stw)
                ctlDynamicDisplay.RenderControl(htmlW)
                If stw.ToString().Length > 11 Then
                End If
                sbHtml.AppendLine(stw.ToString())
            End If

            ' Runs even when no control came back; DivData then gets an empty string in place of
            ' the placeholder whitespace.
            DivData.InnerHtml = sbHtml.ToString()
        Catch ex As Exception
            ' The log line records the method name, the exception message and the raw URL; the
            ' exception is not rethrown.
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

End Class
