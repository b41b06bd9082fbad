<%@ Control AutoEventWireup="false" Inherits="Welnovel.DNN.Modules.DMX.Comments.Controls.Settings" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<table>
    <tr>
        <td><dnn:Label ID="lblShowGravatars" runat="server" /></td>
        <td><asp:CheckBox ID="chkShowGravatars" runat="server" AutoPostBack="true" /></td>
    </tr>
    <tr id="trGravatarImageWidth" runat="server">
        <td><dnn:Label ID="lblGravatarImageWidth" runat="server" /></td>
        <td><asp:TextBox ID="txtGravatarImageWidth" runat="server" /></td>
    </tr>
    <tr id="trGravatarRating" runat="server">
        <td><dnn:Label ID="lblGravatarRating" runat="server" /></td>
        <td><asp:RadioButtonList ID="rblGravatarRating" runat="server" RepeatDirection="Horizontal">
            <asp:ListItem Value="G" Text="G" /><asp:ListItem Value="PG" Text="PG" /><asp:ListItem Value="R" Text="R" /><asp:ListItem Value="X" Text="X" />
        </asp:RadioButtonList></td>
    </tr>
    <tr id="trGravatarDefaultImageUrl" runat="server">
        <td><dnn:Label ID="lblGravatarDefaultImageUrl" runat="server" /></td>
        <td><asp:RadioButtonList ID="rblDefaultImage" runat="server">
            <asp:ListItem Value="" /><asp:ListItem Value="identicon" /><asp:ListItem Value="wavatar" /><asp:ListItem Value="monsterid" /><asp:ListItem Value="custom" />
        </asp:RadioButtonList></td>
    </tr>
    <tr id="trGravatarDefaultImageCustomURL" runat="server">
        <td><dnn:Label ID="lblGravatarDefaultImageCustomURL" runat="server" /></td>
        <td><asp:TextBox ID="txtGravatarDefaultImageCustomURL" runat="server" Columns="50" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblShowWebsite" runat="server" /></td>
        <td><asp:CheckBox ID="chkShowWebsite" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblShowTitle" runat="server" /></td>
        <td><asp:CheckBox ID="chkShowCommentTitle" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblAllowCommentAnchors" runat="server" /></td>
        <td><asp:CheckBox ID="chkAllowCommentAnchors" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblAllowCommentImages" runat="server" /></td>
        <td><asp:CheckBox ID="chkAllowCommentImages" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblAllowCommentFormatting" runat="server" /></td>
        <td><asp:CheckBox ID="chkAllowCommentFormatting" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="plEntryTypeList" runat="server" /></td>
        <td><asp:TextBox ID="txtEntryTypeList" runat="server" Columns="50" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="plVersionSpecific" runat="server" /></td>
        <td><asp:CheckBox ID="chkVersionSpecific" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="plDateFormat" runat="server" /></td>
        <td><asp:TextBox ID="txtDateFormat" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblEnableBookmarks" runat="server" /></td>
        <td><asp:CheckBox ID="chkEnableBookmarks" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblEmailNotification" runat="server" /></td>
        <td><asp:CheckBox ID="chkEmailNotification" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblMustApproveAnonymous" runat="server" /></td>
        <td><asp:CheckBox ID="chkMustApproveAnonymous" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblMustApproveComments" runat="server" /></td>
        <td><asp:CheckBox ID="chkMustApproveComments" runat="server" /></td>
    </tr>
    <tr>
        <td><dnn:Label ID="lblUseCaptcha" runat="server" /></td>
        <td><asp:CheckBox ID="chkUseCaptcha" runat="server" /></td>
    </tr>
</table>
