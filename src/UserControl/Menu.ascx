<%@ Control Language="vb" AutoEventWireup="false" Inherits="UserControl_Menu" %>
<div class="menu"><a href="../logout.aspx">Sign out</a></div>
