''' <summary>The application's menu; this page places it and calls nothing on it.</summary>
Partial Public Class UserControl_Menu
    Inherits System.Web.UI.UserControl
End Class
