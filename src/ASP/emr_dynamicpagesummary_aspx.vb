Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    ''' <summary>
    ''' Page class that builds the fixed markup for the treatment summary page on top of the
    ''' EMR_DynamicPageSummary code-behind. Implementing IRequiresSessionState gives its requests
    ''' read/write session access, which the code-behind needs to store HoCode.
    ''' </summary>
    Public Class emr_dynamicpagesummary_aspx
        Inherits Global.EMR_DynamicPageSummary
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Shared by every instance in the app domain: the first constructed page loads the string
        ''' resource and file dependencies into the two fields below, and later instances reuse
        ''' them.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            ' Set on every instance, outside the guard, because each page object needs its own
            ' virtual path.
            Me.AppRelativeVirtualPath = "~/EMR/DynamicPageSummary.aspx"
            ' Guarded so the resource read and the dependency wrapping run only while the flag is
            ' still False; after that, the shared values are reused.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' An upper bound of 1 gives two slots: the markup file and its code-behind.
                Dim dependencies(1) As String
                dependencies(0) = "~/EMR/DynamicPageSummary.aspx"
                dependencies(1) = "~/EMR/DynamicPageSummary.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' False turns off wiring Page_* methods by name, so the code-behind's handlers run only
        ''' through their Handles clauses.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlMeta
            Dim meta As New HtmlMeta()
            ' http-equiv is written as a plain attribute through IAttributeAccessor, so it renders
            ' exactly as named.
            CType(meta, IAttributeAccessor).SetAttribute("http-equiv", "Content-Type")
            meta.Content = "text/html; charset=utf-8"
            Return meta
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlTitle
            Dim title As New HtmlTitle()
            Dim parser As IParserAccessor = title
            ' The title text is added as a literal child so it renders between the title tags.
            parser.AddParsedSubObject(New LiteralControl("Treatment Summary"))
            Return title
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRStyle.css"
            ' rel and type are written as plain attributes alongside Href.
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As New HtmlLink()
            ' Unlike the two stylesheet links above, this one gets rel but no type attribute.
            link.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            Dim head As New HtmlHead("head")
            Dim meta As HtmlMeta = __BuildControl__control3()
            Dim title As HtmlTitle
            Dim styleLink As HtmlLink
            Dim recordLink As HtmlLink
            Dim jqueryLink As HtmlLink
            ' The order of AddParsedSubObject calls is the render order inside head: meta, title,
            ' the two EMR stylesheets, the jQuery UI stylesheet, then the resource literal.
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(meta)
            title = __BuildControl__control4()
            parser.AddParsedSubObject(title)
            styleLink = __BuildControl__control5()
            parser.AddParsedSubObject(styleLink)
            recordLink = __BuildControl__control6()
            parser.AddParsedSubObject(recordLink)
            jqueryLink = __BuildControl__control7()
            parser.AddParsedSubObject(jqueryLink)
            ' The text comes from the shared string resource, taking 548 characters from offset 0,
            ' so it depends on FrameworkInitialize having set the resource pointer first.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 548, True))
            Return head
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlDivData() As HtmlGenericControl
            Dim control As New HtmlGenericControl("div")
            ' Assigning the field lets Page_Load write into this div through DivData.InnerHtml.
            Me.DivData = control
            control.ID = "DivData"
            Dim parser As IParserAccessor = control
            ' Placeholder whitespace only; Page_Load replaces these children when it sets
            ' InnerHtml.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    " & vbCrLf & "    "))
            Return control
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            ' Exposes the form through form1 before its children are added.
            Me.form1 = form
            form.ID = "form1"
            Dim divControl As HtmlGenericControl
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            divControl = __BuildControlDivData()
            parser.AddParsedSubObject(divControl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_dynamicpagesummary_aspx)
            ' Culture is set up before any control is built.
            Me.InitializeCulture()
            Dim head As HtmlHead
            Dim form As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            head = __BuildControl__control2()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            form = __BuildControlform1()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' This must come before __BuildControlTree, since the head's resource literal reads
            ' through this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation for later reads of query string, form and cookie values,
            ' including the ones Page_Load makes.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1558989260
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Adds nothing and passes the request straight to the base page pipeline.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
