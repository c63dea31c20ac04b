Namespace ASP

    ''' <summary>The site's application class, to which the page's ApplicationInstance casts.</summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
