<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="QuabeTro.Constable.WebExplorerVB.MainForm" %>
<%@ Register TagPrefix="qt" TagName="ListPanel" Src="ListPanel.ascx" %>
<!DOCTYPE html>
<html>
<head>
	<title>Authorization Policy Explorer (VB)</title>
	<style>
		.Tabs a { padding: 4px 12px; border: 1px solid #888; text-decoration: none; }
		.TabSelected { background: #ccd; font-weight: bold; }
		.ListPanel { display: inline-block; vertical-align: top; margin: 4px; }
		.Error { color: red; }
	</style>
</head>
<body>
<form id="MainForm" method="post" runat="server">
	<h2>Authorization Policy Explorer (VB)</h2>
	<div class="Tabs">
		<asp:LinkButton id="ctlEditTab" runat="server" CssClass="TabSelected">Edit</asp:LinkButton>
		<asp:LinkButton id="ctlTestTab" runat="server">Test</asp:LinkButton>
		<asp:LinkButton id="ctlXmlTab" runat="server">Xml</asp:LinkButton>
	</div>
	<asp:Label id="ctlError" runat="server" CssClass="Error" /><br />
	<asp:Label id="ctlDetailedError" runat="server" CssClass="Error" Font-Size="Small" />

	<asp:Panel id="panelEdit" runat="server">
		<div>
			<asp:Label id="Label5" runat="server" Text="Roles" /><qt:ListPanel id="ctlRolesPanel" runat="server" />
			<asp:Label id="Label9" runat="server" Text="States" /><qt:ListPanel id="ctlStatesPanel" runat="server" />
			<asp:Label id="Label8" runat="server" Text="Actions" /><qt:ListPanel id="ctlActionsPanel" runat="server" />
			<asp:Label id="Label10" runat="server" Text="Properties" /><qt:ListPanel id="ctlPropertiesPanel" runat="server" />
		</div>
		<h3><asp:Label id="Label11" runat="server" Text="Action rules" /></h3>
		<asp:Label id="Label7" runat="server" Text="Action" /> <asp:DropDownList id="ctlActionForActionRule" runat="server" />
		<asp:Label id="Label20" runat="server" Text="Role" /> <asp:DropDownList id="ctlRoleForActionRule" runat="server" />
		<asp:Label id="Label6" runat="server" Text="State" /> <asp:DropDownList id="ctlStateForActionRule" runat="server" />
		<asp:Label id="Label12" runat="server" Text="Target state" /> <asp:DropDownList id="ctlTargetStateForActionRule" runat="server" />
		<asp:CheckBox id="ctlActionRuleIsVisible" runat="server" Text="Visible" Checked="true" />
		<asp:CheckBox id="ctlActionRuleIsEnabled" runat="server" Text="Enabled" Checked="true" />
		<asp:Button id="ctlAddActionRule" runat="server" Text="Add" /><br />
		<asp:ListBox id="ctlActionRules" runat="server" Rows="8" Width="500" /><br />
		<asp:Button id="ctlRemoveActionRule" runat="server" Text="Remove" />
		<h3><asp:Label id="Label13" runat="server" Text="Property rules" /></h3>
		<asp:Label id="Label14" runat="server" Text="Property" /> <asp:DropDownList id="ctlPropertyForPropertyRule" runat="server" />
		<asp:Label id="Label15" runat="server" Text="Role" /> <asp:DropDownList id="ctlRoleForPropertyRule" runat="server" />
		<asp:Label id="Label16" runat="server" Text="State" /> <asp:DropDownList id="ctlStateForPropertyRule" runat="server" />
		<asp:CheckBox id="ctlPropertyRuleIsVisible" runat="server" Text="Visible" Checked="true" />
		<asp:CheckBox id="ctlPropertyRuleIsEnabled" runat="server" Text="Enabled" Checked="true" />
		<asp:Button id="ctlAddPropertyRule" runat="server" Text="Add" /><br />
		<asp:ListBox id="ctlPropertyRules" runat="server" Rows="8" Width="500" /><br />
		<asp:Button id="ctlRemovePropertyRule" runat="server" Text="Remove" />
		<p><asp:Button id="ctlReset" runat="server" Text="Reset" /> <asp:Button id="ctlClearModel" runat="server" Text="Clear" /></p>
	</asp:Panel>

	<asp:Panel id="panelTest" runat="server" Visible="false">
		<asp:Label id="Label18" runat="server" Text="Roles" /><br />
		<asp:ListBox id="ctlRolesForView" runat="server" SelectionMode="Multiple" Rows="5" /><br />
		<asp:Label id="Label2" runat="server" Text="State" /> <asp:DropDownList id="ctlStateForView" runat="server" />
		<asp:Button id="ctlViewAvailableActions" runat="server" Text="View" />
		<h3><asp:Label id="Label1" runat="server" Text="Available actions" /></h3>
		<asp:DataGrid id="ctlAvailableActions" runat="server" AutoGenerateColumns="false">
			<Columns>
				<asp:BoundColumn DataField="id" HeaderText="Action" />
				<asp:BoundColumn DataField="IsVisible" HeaderText="Visible" />
				<asp:BoundColumn DataField="IsEnabled" HeaderText="Enabled" />
				<asp:ButtonColumn ButtonType="PushButton" Text="Execute" CommandName="Execute" />
			</Columns>
		</asp:DataGrid>
		<h3><asp:Label id="Label3" runat="server" Text="Available properties" /></h3>
		<asp:DataGrid id="ctlAvailableProperties" runat="server" AutoGenerateColumns="false">
			<Columns>
				<asp:BoundColumn DataField="id" HeaderText="Property" />
				<asp:BoundColumn DataField="IsVisible" HeaderText="Visible" />
				<asp:BoundColumn DataField="IsEnabled" HeaderText="Enabled" />
			</Columns>
		</asp:DataGrid>
		<h3><asp:Label id="Label4" runat="server" Text="Executed actions" /></h3>
		<asp:Label id="ctlExecutedActionsLog" runat="server" />
	</asp:Panel>

	<asp:Panel id="panelXml" runat="server" Visible="false">
		<asp:Label id="Label17" runat="server" Text="Policy XML" /><br />
		<asp:TextBox id="ctlXmlSource" runat="server" TextMode="MultiLine" Rows="10" Columns="100" /><br />
		<asp:Button id="ctlLoadXmlFromXmlSource" runat="server" Text="Load XML" />
		<asp:Button id="ctlDownloadXML" runat="server" Text="Download XML" />
		<asp:Label id="ctlXmlResult" runat="server" />
	</asp:Panel>
</form>
</body>
</html>
