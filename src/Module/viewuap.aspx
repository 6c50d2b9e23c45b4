<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="viewuap.aspx.vb" Inherits="viewuap" ViewStateEncryptionMode="Always" %>

<%@ Register Assembly="HtmlSanitizer" Namespace="Ganss.Xss" TagPrefix="HtmlSanitizer" %>
<%@ Register Namespace="Telerik.Web.UI" Assembly="Telerik.Web.UI" TagPrefix="telerik" %>


<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server" id="Head1">
  <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8000.min.js"></script>
<style type="text/css">
    html,body,form 
    { 
    /* We need to change the autoflow here compare to stylesheet-7000.css as we are using a table to wrap all content so the Password Strength image will scroll with the page. 
        To ensure the image scrolls we need 'position: absolute' on the wrapping table */
    overflow: auto; 
    padding: 0;
    margin: 0;
    height: 100%; 
} 
</style>
<title></title>
<asp:Literal ID="litHead" runat="server" />
<telerik:RadCodeBlock runat="server" ID="RadCodeBlock1">
<script type="text/javascript" language="javascript">

    $(document).ready(function () {
        ResizeWindow();
    });

    //Automatically resize the window based on the different browser types
    function ResizeWindow() {
        //Get the Rad Window
        var oWindow = GetRadWindow();
        var BrowserHeight = $(window.top).height();
	    var x = $('#innerPageContainer').outerHeight();
	    var requiredHeight = x + 75; //Add extra height for the footer

	    if (requiredHeight > BrowserHeight) {
	        //Since the RadWindow is higher than the browser window, we need to allow overflow to occur
	        changecss('html', 'overflow', 'auto')
	        changecss('body', 'overflow', 'auto')
	        changecss('form', 'overflow', 'auto')
	        $('#innerPageContainer').height(requiredHeight); //Give the innerpage a little more height so we can see the entire page when scrolling occurs
	        oWindow.set_height(BrowserHeight - 20);
	    }
	    else {
	        oWindow.set_height(requiredHeight);
	    }

	    oWindow.center();
    }

    //This code is used to provide a reference to the radwindow "wrapper"
    function GetRadWindow() {
        var oWindow = null;
        if (window.radWindow) oWindow = window.radWindow;
        else if (window.frameElement.radWindow) oWindow = window.frameElement.radWindow;
        return oWindow;
    }

    function Accept_Clicked() {
        var oWindow = GetRadWindow();
        oWindow.close("Confirmed");
    }

    function Cancel_Clicked() {
        var oWindow = GetRadWindow();
        oWindow.close();
    }

    function Continue_Clicked() {
        var oWindow = GetRadWindow();
        oWindow.close("Confirmed");
    }	
</script>
</telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
    <div id="outerPageContainer" class="outerPageContainer" style="overflow: auto !important;">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer">
     <div id="paddingContainer" class="paddingContainer">
         <div class="title">User Acceptance Policy</div> 
    <div class="line" style="width: 225px"></div>  

    <asp:Label ID="UserAcceptancePolicy" runat="server" Text=""></asp:Label>
        <br /><br />
        <div style="text-align: center;">
    
    </div>
        </div> 
           </div> 
         
    <div id="popupFooter" class="popupFooter">
        <asp:LinkButton ID="AcceptButton" runat="server" CssClass="stLink2"
                Text="Accept" />
        <asp:LinkButton ID="ContinueButton" runat="server" CssClass="stLink2"
                Text="Continue" style="margin-right: 20px;"/>
        <asp:LinkButton ID="CancelButton" runat="server" CssClass="stLink2"
                CausesValidation="false" Text="Cancel" style="margin-right: 20px;" />
    </div>   
        </telerik:RadAjaxPanel>
        </div>
    </form>
</body>
</html>
