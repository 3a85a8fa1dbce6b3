''' <summary>The page's footer line.</summary>
Partial Public Class UserControl_Footer
    Inherits System.Web.UI.UserControl
End Class
