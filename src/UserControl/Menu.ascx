<%@ Control Inherits="UserControl_Menu" %>
