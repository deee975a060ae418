''' <summary>The application's footer; this page places it and calls nothing on it.</summary>
Partial Public Class UserControl_Footer
    Inherits System.Web.UI.UserControl
End Class
