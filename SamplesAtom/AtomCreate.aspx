<%@ Page Language="C#" AutoEventWireup="true" Inherits="Samples.Atom.AtomCreate" %>
<!DOCTYPE html>
<html>
<head>
<title>Create an Atom feed</title>
<script type="text/javascript">
function clearLables() {
    var ids = ['lblCreated', 'hlOpenXMLtop', 'lblMsg', 'hlViewError', 'lblError', 'lblCreatedBottom', 'hlOpenXML'];
    for (var i = 0; i < ids.length; i++) {
        var el = document.getElementById(ids[i]);
        if (el) el.innerHTML = '';
    }
    return true;
}
function showVersionDiv() {
    var v03 = document.getElementById('ddlVersions').value == 'Atom 0.3';
    document.getElementById('lblFeedModify').innerHTML = v03 ? 'Modified:' : 'Updated:';
    document.getElementById('lblEntryModify').innerHTML = v03 ? 'Modified:' : 'Updated:';
    document.getElementById('rowIssued').style.display = v03 ? '' : 'none';
    document.getElementById('rowId').style.display = v03 ? 'none' : '';
    document.getElementById('rowSummary').style.display = v03 ? 'none' : '';
    return true;
}
function showVersion() {
    return showVersionDiv();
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
<h2>Create an Atom feed</h2>
<p><asp:Label id="lblCreated" runat="server" /> <asp:HyperLink id="hlOpenXMLtop" runat="server" /></p>
<table>
<tr><td>Version:</td><td><asp:DropDownList id="ddlVersions" runat="server" /></td></tr>
<tr><th colspan="2" align="left">Feed</th></tr>
<tr><td>Title:</td><td><asp:TextBox id="txtFeedTitle" runat="server" Columns="50" /></td></tr>
<tr><td>Link:</td><td><asp:TextBox id="txtFeedLinkHref" runat="server" Columns="50" /></td></tr>
<tr><td><asp:Label id="lblFeedModify" runat="server" Text="Modified:" /></td><td><asp:TextBox id="txtFeedModified" runat="server" /></td></tr>
<tr><td>Author:</td><td><asp:TextBox id="txtFeedAuthorName" runat="server" Columns="50" /></td></tr>
<tr><td>Id:</td><td><asp:TextBox id="txtFeedId" runat="server" Columns="50" /></td></tr>
<tr><th colspan="2" align="left">Entry</th></tr>
<tr><td>Title:</td><td><asp:TextBox id="txtEntryTitle" runat="server" Columns="50" /></td></tr>
<tr><td>Link:</td><td><asp:TextBox id="txtEntryLinkHref" runat="server" Columns="50" /></td></tr>
<tr id="rowId"><td><asp:Label id="lblEntryId" runat="server" Text="Id" /><asp:Label id="lblColon" runat="server" Text=":" /></td><td><asp:TextBox id="txtEntryId" runat="server" Columns="50" /></td></tr>
<tr><td><asp:Label id="lblEntryModify" runat="server" Text="Modified:" /></td><td><asp:TextBox id="txtEntryModified" runat="server" /></td></tr>
<tr id="rowIssued"><td><asp:Label id="lblEntryIssue" runat="server" Text="Issued:" /></td><td><asp:TextBox id="txtEntryIssued" runat="server" /></td></tr>
<tr id="rowSummary"><td>Summary:</td><td><asp:TextBox id="txtEntrySummary" runat="server" TextMode="MultiLine" Columns="50" Rows="3" /></td></tr>
<tr><td></td><td><asp:Button id="btnSave" runat="server" Text="Create" OnClick="btnSave_Click" />
    <asp:Button id="btnModified03" runat="server" Visible="false" /></td></tr>
</table>
<p><asp:Label id="lblMsg" runat="server" ForeColor="Red" />
<asp:HyperLink id="hlViewError" runat="server" />
<asp:Label id="lblError" runat="server" style="display:none" /></p>
<p><asp:Label id="lblCreatedBottom" runat="server" /> <asp:HyperLink id="hlOpenXML" runat="server" /></p>
</form>
</body>
</html>
