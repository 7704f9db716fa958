<%@ Control Inherits="UserControl_Footer" %>
<div></div>
