<%@ Page Language="C#" AutoEventWireup="false" Inherits="Samples.Samples.Atom.AtomProtected" %>
<!DOCTYPE html>
<html>
<head>
<title>Load a protected Atom feed</title>
<script type="text/javascript">
function EnableDisableURLControls() {
    var enter = document.getElementById('rdEnterUrl').checked;
    document.getElementById('ddlUrl').disabled = enter;
    document.getElementById('txtUrl').disabled = !enter;
    document.getElementById('txtUserName').disabled = !enter;
    document.getElementById('txtPassword').disabled = !enter;
    return true;
}
function ShowError() {
    var err = document.getElementById('lblError');
    err.style.display = err.style.display == 'none' ? '' : 'none';
    return false;
}
</script>
</head>
<body onload="EnableDisableURLControls()">
<form id="Form1" runat="server">
<h2>Load a feed protected by a user name and password</h2>
<table>
<tr><td><asp:RadioButton id="rdSelectUrl" runat="server" GroupName="url" Text="Select a sample feed" /></td>
    <td><asp:DropDownList id="ddlUrl" runat="server" /></td></tr>
<tr><td></td><td><asp:Label id="lblDisableUser" runat="server" Text="User name:" />
    <asp:TextBox id="txtDisableUser" runat="server" Text="feedreader" Enabled="false" />
    <asp:Label id="lblDisablePass" runat="server" Text="Password:" />
    <asp:TextBox id="txtDisablePass" runat="server" Text="********" Enabled="false" /></td></tr>
<tr><td><asp:RadioButton id="rdEnterUrl" runat="server" GroupName="url" Text="Enter the address of a feed" /></td>
    <td><asp:TextBox id="txtUrl" runat="server" Text="http://" Columns="60" /></td></tr>
<tr><td></td><td><asp:Label id="lblUserName" runat="server" Text="User name:" />
    <asp:TextBox id="txtUserName" runat="server" />
    <asp:Label id="lblPassword" runat="server" Text="Password:" />
    <asp:TextBox id="txtPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td></td><td><asp:Button id="btnLoad" runat="server" Text="Load" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<a name="bm"></a>
<p><asp:Label id="lblFeed" runat="server" Font-Bold="true" /></p>
<asp:DataGrid id="dgAtomFeed" runat="server" AutoGenerateColumns="true" Width="100%" />
<p><asp:Label id="lblEntry" runat="server" Font-Bold="true" /></p>
<asp:DataGrid id="dgEntry" runat="server" AutoGenerateColumns="true" Width="100%" />
</form>
</body>
</html>
