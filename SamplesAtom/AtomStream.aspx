<%@ Page Language="C#" AutoEventWireup="true" Inherits="Samples.Atom.AtomStream" %>
<!DOCTYPE html>
<html>
<head>
<title>Stream an Atom feed</title>
<script type="text/javascript">
function EnableDiableURLControls() {
    var enter = document.getElementById('rdEnterUrl').checked;
    document.getElementById('ddlURL').disabled = enter;
    document.getElementById('txtURL').disabled = !enter;
    return true;
}
function ShowError() {
    var err = document.getElementById('lblError');
    err.style.display = err.style.display == 'none' ? '' : 'none';
    return false;
}
</script>
</head>
<body onload="EnableDiableURLControls()">
<form id="Form1" runat="server">
<h2>Stream an Atom feed</h2>
<table>
<tr><td><asp:RadioButton id="rdSelectUrl" runat="server" GroupName="url" Text="Select a sample feed" /></td>
    <td><asp:DropDownList id="ddlURL" runat="server" /></td></tr>
<tr><td><asp:RadioButton id="rdEnterUrl" runat="server" GroupName="url" Text="Enter the address of a feed" /></td>
    <td><asp:TextBox id="txtURL" runat="server" Columns="60" /></td></tr>
<tr><td></td><td><asp:Button id="btnCreate" runat="server" Text="Open" OnClick="btnCreate_Click" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" /> <asp:HyperLink id="hlOpenXML" runat="server" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<p><asp:Label id="lblFeed" runat="server" Font-Bold="true" /></p>
<asp:DataGrid id="dgAtomFeed" runat="server" AutoGenerateColumns="true" Width="100%" />
<p><asp:Label id="lblEntry" runat="server" Font-Bold="true" /></p>
<asp:DataGrid id="dgEntry" runat="server" AutoGenerateColumns="true" Width="100%" />
</form>
</body>
</html>
