<%@ Control Inherits="UserControl_Footer" %>
