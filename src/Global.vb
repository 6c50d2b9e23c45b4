Namespace ASP
    ' The application class that the designer file's ApplicationInstance names.
    Public Class global_asax
        Inherits HttpApplication
    End Class
End Namespace
