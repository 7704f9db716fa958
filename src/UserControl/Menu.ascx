<%@ Control Inherits="UserControl_Menu" %>
<div></div>
