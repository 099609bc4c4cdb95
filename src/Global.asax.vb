Imports System
Imports System.Web
Imports System.Web.Routing
Imports System.Web.DynamicData

<Assembly: log4net.Config.XmlConfigurator()>

''' <summary>
''' Builds a Dynamic Data model scaffolding every table of VOL.EvimailDataContext and registers its
''' page routes once at application start.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Shared Sub RegisterRoutes(ByVal routes As RouteCollection)

        ' DataModel 
        Dim model As New System.Web.DynamicData.MetaModel()

        ' Registra seu DbContext
        ' se você possuir mais de um contexto
        ' crie uma linha RegisterDataContext para cada um delas
        model.RegisterContext(New DynamicDataMono.LinqToSqlDataModelProvider(GetType(VOL.EvimailDataContext)), New ContextConfiguration() With {.ScaffoldAllTables = True})
        model.FieldTemplateFactory = New DynamicDataMono.FieldTemplateFactory(model)

        ' Matches only the listed actions, so "X/Edit.aspx" is served but "X/ListDetails.aspx"
        ' fails the constraint and falls through to the next route.
        routes.Add(New DynamicDataRoute("{table}/{action}.aspx") With { _
            .Constraints = New RouteValueDictionary(New With {.action = "List|Details|Edit|Insert|Relatorio|AlterarSenha"}), _
            .Model = model, .RouteHandler = New DynamicDataMono.DynamicDataRouteHandler()})
        ' Handles what the route above rejects: ListDetails.aspx runs the List action through the
        ' ListDetails view.
        routes.Add(New DynamicDataRoute("{table}/ListDetails.aspx") With {.Action = PageAction.List, .ViewName = "ListDetails", .Model = model, .RouteHandler = New DynamicDataMono.DynamicDataRouteHandler()})

    End Sub

    Private Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Routes must be in the table before the first request is routed.
        RegisterRoutes(RouteTable.Routes)
    End Sub

End Class
