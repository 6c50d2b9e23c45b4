<%@ Page Language="vb" %>
<%-- Plays the calling page: puts the session values the popup reads from the query string
     (e.g. /example.aspx?PageTitle=Policy&PolicyAlertOption=Mandatory&PassiveNode=True) and opens
     the popup in a frame that carries a stand-in for the client-side window. --%>
<script runat="server">
    Sub Page_Load()
        Session("PageTitle") = Request.QueryString("PageTitle")
        Session("PolicyAlertOption") = Request.QueryString("PolicyAlertOption")
        Session("PassiveNode") = (Request.QueryString("PassiveNode") = "True")
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Example</title></head>
<body>
    <iframe id="popup" src="/Module/viewuap.aspx" style="width: 600px; border: 1px solid #888;"></iframe>
    <p>Window closed with: <span id="result"></span></p>
    <script type="text/javascript">
        var frame = document.getElementById('popup');
        frame.radWindow = {
            set_height: function (height) { frame.style.height = height + 'px'; },
            center: function () { },
            close: function (arg) {
                frame.style.display = 'none';
                document.getElementById('result').textContent = arg === undefined ? '(no argument)' : arg;
            }
        };
    </script>
</body>
</html>
