<%@ Control Language="vb" AutoEventWireup="false" Inherits="UserControl_Footer" %>
<div class="footer"></div>
