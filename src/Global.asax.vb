Imports System.Web.Mvc
Imports System.Web.Routing

Partial Public Class MvcApplication
    Inherits System.Web.HttpApplication

    Sub Application_Start()
        AreaRegistration.RegisterAllAreas()

        ' Areas register first, so their routes are matched before the ones added here.
        RegisterRoutes(RouteTable.Routes)

    End Sub

End Class
