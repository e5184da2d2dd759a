<%@ Control Language="C#" Inherits="UserControl_Menu" %>
<div class="menu"><a href="TransferOutDocument.aspx">Inventory</a></div>
