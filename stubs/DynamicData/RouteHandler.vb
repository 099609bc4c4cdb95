' Stands in for System.Web.DynamicData.DynamicDataRouteHandler's request handling: Mono's does not record
' the request's table (DynamicDataRouteHandler.GetRequestMetaTable stays empty), ignores the route's
' ViewName, and keeps every request (and handler) in dictionaries that are never emptied. This one keeps
' the table in HttpContext.Items and drops Mono's per-request entry when the page unloads at the end of
' the request. Set on the routes in Global.asax.vb (.RouteHandler = New DynamicDataMono.DynamicDataRouteHandler()).
Imports System.Collections
Imports System.Web
Imports System.Web.Compilation
Imports System.Web.DynamicData
Imports System.Web.Routing
Imports System.Web.UI

Namespace DynamicDataMono

    Public Class DynamicDataRouteHandler
        Inherits System.Web.DynamicData.DynamicDataRouteHandler
        Implements IRouteHandler

        Private Const TableKey As String = "DynamicDataMono.Table"

        ''' <summary>The table of the current request's route (Nothing outside a Dynamic Data route).</summary>
        Public Shared Function RequestTable(context As HttpContext) As System.Web.DynamicData.MetaTable
            If context Is Nothing Then Return Nothing
            Return TryCast(context.Items(TableKey), System.Web.DynamicData.MetaTable)
        End Function

        Private Function GetHandler(requestContext As RequestContext) As IHttpHandler Implements IRouteHandler.GetHttpHandler
            Dim rd = requestContext.RouteData
            Dim route = DirectCast(rd.Route, DynamicDataRoute)
            Dim table = route.GetTableFromRouteData(rd)
            Dim action = route.GetActionFromRouteData(rd)
            Dim ctx = HttpContext.Current
            ctx.Items(TableKey) = table
            Dim view = If(String.IsNullOrEmpty(route.ViewName), action, route.ViewName)
            Dim handler = CreateHandler(route, table, view)
            Dim page = TryCast(handler, Page)
            If page IsNot Nothing Then AddHandler page.Unload, Sub(s, e) Release(ctx)
            Return handler
        End Function

        Public Overrides Function CreateHandler(route As DynamicDataRoute, table As System.Web.DynamicData.MetaTable, action As String) As IHttpHandler
            For Each path In {GetCustomPageVirtualPath(table, action), GetScaffoldPageVirtualPath(table, action)}
                If Hosting.HostingEnvironment.VirtualPathProvider.FileExists(path) Then
                    Return DirectCast(BuildManager.CreateInstanceFromVirtualPath(path, GetType(Page)), IHttpHandler)
                End If
            Next
            Return Nothing
        End Function

        Protected Overrides Function GetCustomPageVirtualPath(table As System.Web.DynamicData.MetaTable, viewName As String) As String
            Return table.Model.DynamicDataFolderVirtualPath & "CustomPages/" & table.Name & "/" & viewName & ".aspx"
        End Function

        Protected Overrides Function GetScaffoldPageVirtualPath(table As System.Web.DynamicData.MetaTable, viewName As String) As String
            Return table.Model.DynamicDataFolderVirtualPath & "PageTemplates/" & viewName & ".aspx"
        End Function

        ' Mono's handler adds an entry per HttpContext (GetRequestContext, used when building action paths)
        ' to a static dictionary and never removes it.
        Private Shared ReadOnly ContextsField As Reflection.FieldInfo = GetType(System.Web.DynamicData.DynamicDataRouteHandler).GetField("contexts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Private Shared ReadOnly LockField As Reflection.FieldInfo = GetType(System.Web.DynamicData.DynamicDataRouteHandler).GetField("contextsLock", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)

        Private Shared Sub Release(ctx As HttpContext)
            ctx.Items.Remove(TableKey)
            Dim dict = TryCast(ContextsField?.GetValue(Nothing), IDictionary)
            If dict Is Nothing Then Return
            Dim lk = TryCast(LockField?.GetValue(Nothing), Threading.ReaderWriterLockSlim)
            If lk IsNot Nothing Then lk.EnterWriteLock()
            Try
                dict.Remove(ctx)
            Finally
                If lk IsNot Nothing Then lk.ExitWriteLock()
            End Try
        End Sub
    End Class

End Namespace
