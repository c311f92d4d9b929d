''' <summary>The site's page header: its title and the way out.</summary>
Partial Public Class header
    Inherits System.Web.UI.UserControl
End Class
