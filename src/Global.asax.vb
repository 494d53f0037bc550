' Starts the MVC application by registering areas and then the URL routes. Routes map paths of the
' form controller/action/id to controller actions.
Imports System.Web.Mvc
Imports System.Web.Routing

Partial Public Class MvcApplication
    Inherits System.Web.HttpApplication

    Sub Application_Start()
        AreaRegistration.RegisterAllAreas()

        RegisterRoutes(RouteTable.Routes)

    End Sub

    Shared Sub RegisterRoutes(ByVal routes As RouteCollection)
        ' Requests for .axd handler resources skip MVC routing.
        routes.IgnoreRoute("{resource}.axd/{*pathInfo}")
        ' With these defaults, / reaches Home's Index action. /Building/Edit/3 reaches Building's
        ' Edit action with id 3, and id may be left out.
        routes.MapRoute("Default", "{controller}/{action}/{id}", New With {.controller = "Home", .action = "Index", .id = UrlParameter.Optional})
    End Sub

End Class
