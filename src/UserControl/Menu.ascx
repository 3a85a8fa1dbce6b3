<%@ Control Language="C#" AutoEventWireup="false" Inherits="UserControl_Menu" %>
<div class="menu"><b>Inventory</b> &middot; <a href="../logout.aspx">Sign out</a></div>
