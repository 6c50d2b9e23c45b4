' Displays the system-wide user acceptance policy and records whether the user accepted it for the
' current session. The first load applies styling and loads the sanitized policy text. It then
' chooses buttons by PolicyAlertOption: "Mandatory" shows only Continue, any other value shows
' Accept and Cancel. Each button sets PolicyReadForActiveSession and registers a startup script
' calling the matching client function.
Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI

Partial Class viewuap
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' Setup runs only on the first request, so button postbacks skip the reload.
        If Not Page.IsPostBack Then

            litHead.Text = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            QuerySystemWideUAP()

            Page.Title = HttpUtility.HtmlEncode(Session("PageTitle"))

            If Session("PolicyAlertOption") = "Mandatory" Then
                AcceptButton.Visible = False
                CancelButton.Visible = False
                ContinueButton.Visible = True
            Else
                AcceptButton.Visible = True
                CancelButton.Visible = True
                ContinueButton.Visible = False
            End If

        End If

    End Sub

    Sub QuerySystemWideUAP()

        Dim dt As DataTable = Passwordstate.SystemSetting.QueryUserAcceptancePolicy()

        If dt.Rows.Count = 0 Then
            ' Records the page path and method name in session before redirecting to the not-found
            ' page.
            HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name
            ' Passing False keeps the response alive, so execution continues to Dispose.
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
            ' Several rows would each overwrite the text, so the last row wins.
            For Each dr As DataRow In dt.Rows
                Dim sanitizer As New Ganss.Xss.HtmlSanitizer
                UserAcceptancePolicy.Text = sanitizer.Sanitize(dr("UserAcceptancePolicy").ToString, "", Nothing)
            Next
        End If
        dt.Dispose()

    End Sub

    Protected Sub AcceptButton_Click(sender As Object, e As EventArgs) Handles AcceptButton.Click

        ' Passive nodes skip UAPAccepted but still set the session flag.
        If Session("PassiveNode") = False Then
            Passwordstate.Common.UAPAccepted()
        End If

        Session("PolicyReadForActiveSession") = "True"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "AcceptPolicy", "Accept_Clicked();", True)

    End Sub

    Protected Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click

        Session("PolicyReadForActiveSession") = "False"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RejectPolicy", "Cancel_Clicked();", True)

    End Sub

    Protected Sub ContinueButton_Click(sender As Object, e As EventArgs) Handles ContinueButton.Click

        Session("PolicyReadForActiveSession") = "True"
        ' Continue marks the policy read without calling UAPAccepted.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "AcceptPolicy", "Continue_Clicked();", True)

    End Sub

End Class
