<%@ Page Language="C#" AutoEventWireup="true" Inherits="Samples.Atom.AtomConvert" %>
<!DOCTYPE html>
<html>
<head>
<title>Convert an Atom feed</title>
<script type="text/javascript">
function EnableDisableURLControls() {
    var enter = document.getElementById('rdEnterUrl').checked;
    document.getElementById('ddlURL').disabled = enter;
    document.getElementById('txtURL').disabled = !enter;
    return true;
}
function checkURL() {
    var box = document.getElementById('txtURL');
    if (document.getElementById('rdEnterUrl').checked && (box.value == '' || box.value == 'http://')) {
        alert('Please enter the address of a feed.');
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
<body onload="EnableDisableURLControls()">
<form id="Form1" runat="server">
<h2>Convert an Atom feed</h2>
<p><asp:Label id="lblCreated" runat="server" /> <asp:HyperLink id="hlOpenXMLtop" runat="server" /></p>
<table>
<tr><td><asp:RadioButton id="rdSelectUrl" runat="server" GroupName="url" Text="Select a sample feed" /></td>
    <td><asp:DropDownList id="ddlURL" runat="server" /></td></tr>
<tr><td><asp:RadioButton id="rdEnterUrl" runat="server" GroupName="url" Text="Enter the address of a feed" /></td>
    <td><asp:TextBox id="txtURL" runat="server" Columns="60" /></td></tr>
<tr><td><asp:Label id="lblConvertVer" runat="server" Text="Convert to" /></td>
    <td><asp:DropDownList id="ddlConvertVer" runat="server">
        <asp:ListItem Value="1.0">Atom 1.0</asp:ListItem>
        <asp:ListItem Value="0.3">Atom 0.3</asp:ListItem>
    </asp:DropDownList></td></tr>
<tr><td></td><td><asp:Button id="btnLoad" runat="server" Text="Convert" OnClick="btnLoad_Click" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<p><asp:Label id="lblCreatedBottom" runat="server" /> <asp:HyperLink id="hlOpenXML" runat="server" /></p>
</form>
</body>
</html>
