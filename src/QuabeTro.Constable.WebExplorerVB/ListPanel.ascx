<%@ Control Language="C#" AutoEventWireup="false" Inherits="QuabeTro.Constable.WebExplorerVB.ListPanel" %>
<div class="ListPanel">
	<asp:Label id="ctlCaption" runat="server" /><br />
	<asp:TextBox id="ctlNewName" runat="server" /> <asp:Button id="ctlAdd" runat="server" Text="Add" /><br />
	<asp:ListBox id="ctlList" runat="server" Rows="6" Width="200" /><br />
	<asp:Button id="ctlRemove" runat="server" Text="Remove" />
</div>
