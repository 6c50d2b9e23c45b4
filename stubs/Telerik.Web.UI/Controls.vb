' Stand-in for the commercial Telerik.Web.UI assembly: only the three controls the page uses,
' each the plain System.Web control it stands for.
Public Class RadCodeBlock
    Inherits System.Web.UI.Control
End Class

Public Class RadScriptManager
    Inherits System.Web.UI.ScriptManager
End Class

Public Class RadAjaxPanel
    Inherits System.Web.UI.WebControls.Panel
End Class
