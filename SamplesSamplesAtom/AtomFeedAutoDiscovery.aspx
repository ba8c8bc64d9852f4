<%@ Page Language="C#" AutoEventWireup="false" Inherits="Samples.Samples.Atom.AtomFeedAutoDiscovery" %>
<!DOCTYPE html>
<html>
<head>
<title>Discover the Atom feeds of a site</title>
<script type="text/javascript">
function checkForBlank() {
    var box = document.getElementById('txtSiteURL');
    if (box.value.replace(/\s/g, '') == '' || box.value == 'http://') {
        alert('Please enter the address of a site.');
        return false;
    }
    return true;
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
<h2>Discover the Atom feeds of a site</h2>
<table>
<tr><td>Site address:</td><td><asp:TextBox id="txtSiteURL" runat="server" Columns="60" /></td></tr>
<tr><td></td><td><asp:Button id="btnDiscover" runat="server" Text="Discover" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<asp:DataGrid id="dgFeeds" runat="server" AutoGenerateColumns="true" Width="100%" />
</form>
</body>
</html>
