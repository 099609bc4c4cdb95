Partial Class ListUsuarios
    Inherits System.Web.UI.Page

End Class
