<%@ Page Language="C#" AutoEventWireup="false" Inherits="Samples.Atom.AtomCombine" %>
<!DOCTYPE html>
<html>
<head>
<title>Combine Atom feeds</title>
<script type="text/javascript">
function EnableDisable() {
    var typed = document.getElementById('rdtxt').checked;
    document.getElementById('ddlUrls').disabled = typed;
    document.getElementById('txtEnterUrl').disabled = !typed;
    return true;
}
function AddUrls() {
    var box = document.getElementById('txtEnterUrl');
    if (document.getElementById('rdtxt').checked && (box.value == '' || box.value == 'http://')) {
        alert('Please enter the address of a feed.');
        return false;
    }
    return true;
}
function Aggregate() {
    if (document.getElementById('lbURL').options.length == 0) {
        alert('Please add at least one feed address.');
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
<body onload="EnableDisable()">
<form id="Form1" runat="server">
<h2>Combine Atom feeds</h2>
<p><asp:Label id="lblCreated" runat="server" /> <asp:HyperLink id="hlOpenXMLTop" runat="server" /></p>
<table>
<tr><td><asp:RadioButton id="rdddl" runat="server" GroupName="url" Text="Select a sample feed" /></td>
    <td><asp:DropDownList id="ddlUrls" runat="server" /></td></tr>
<tr><td><asp:RadioButton id="rdtxt" runat="server" GroupName="url" Text="Enter the address of a feed" /></td>
    <td><asp:TextBox id="txtEnterUrl" runat="server" Text="http://" Columns="60" /></td></tr>
<tr><td></td><td><asp:Button id="btnAddUrls" runat="server" Text="Add" OnClick="btnAddUrls_Click" />
    <asp:Button id="btnRemove" runat="server" Text="Remove" OnClick="btnRemove_Click" /></td></tr>
<tr><td>Feeds to combine:</td><td><asp:ListBox id="lbURL" runat="server" Rows="5" Width="100%" /></td></tr>
<tr><th colspan="2" align="left">Combined feed</th></tr>
<tr><td>Title:</td><td><asp:TextBox id="txtchTitle" runat="server" Text="Combined feed" Columns="50" /></td></tr>
<tr><td>Link:</td><td><asp:TextBox id="txtchLink" runat="server" Text="http://www.feedtools.example/" Columns="50" /></td></tr>
<tr><td>Id:</td><td><asp:TextBox id="txtchFeedId" runat="server" Text="http://www.feedtools.example/combined" Columns="50" /></td></tr>
<tr><td>Author:</td><td><asp:TextBox id="txtchAuthor" runat="server" Text="Sample author" Columns="50" /></td></tr>
<tr><th colspan="2" align="left">Keep the entries whose</th></tr>
<tr><td colspan="2"><asp:DropDownList id="ddlitem" runat="server" />
    <asp:DropDownList id="ddloption" runat="server" />
    <asp:TextBox id="txtKeyword" runat="server" /> (leave empty to keep all)</td></tr>
<tr><td></td><td><asp:Button id="btnAggregate" runat="server" Text="Combine" OnClick="btnAggregate_Click" />
    <asp:Button id="btnNext" runat="server" Visible="false" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<p><asp:Label id="lblCreatedBottom" runat="server" /> <asp:HyperLink id="hlOpenXML" runat="server" /></p>
</form>
</body>
</html>
