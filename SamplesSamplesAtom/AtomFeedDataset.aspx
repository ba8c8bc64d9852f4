<%@ Page Language="C#" AutoEventWireup="false" Inherits="Samples.Samples.Atom.AtomFeedDataset" %>
<!DOCTYPE html>
<html>
<head>
<title>Create an Atom feed from a database</title>
<script type="text/javascript">
function changeDropdown() {
    var ids = ['lblCreated', 'hlOpenXMLtop', 'lblMsg', 'hlViewError', 'lblError', 'lblCreatedBottom', 'hlOpenXML'];
    for (var i = 0; i < ids.length; i++) {
        var el = document.getElementById(ids[i]);
        if (el) el.innerHTML = '';
    }
}
function ShowError() {
    var err = document.getElementById('lblError');
    err.style.display = err.style.display == 'none' ? '' : 'none';
    return false;
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<h2>Create an Atom feed from a database</h2>
<p><asp:Label id="lblCreated" runat="server" /> <asp:HyperLink id="hlOpenXMLtop" runat="server" /></p>
<table>
<tr><td>Version:</td><td><asp:DropDownList id="ddlVersions" runat="server" /></td></tr>
<tr><td>Connection string:</td><td><asp:TextBox id="txtConnection" runat="server" Columns="80" ReadOnly="true" /></td></tr>
<tr><td>Feed query:</td><td><asp:TextBox id="txtFeedQuery" runat="server" Columns="80" ReadOnly="true" /></td></tr>
<tr><td>Entries query:</td><td><asp:TextBox id="txtEntriesQuery" runat="server" Columns="80" ReadOnly="true" /></td></tr>
<tr><td></td><td><asp:Button id="btnSave" runat="server" Text="Create" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<p><asp:Label id="lblCreatedBottom" runat="server" /> <asp:HyperLink id="hlOpenXML" runat="server" /></p>
</form>
</body>
</html>
