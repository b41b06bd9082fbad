<%@ Control AutoEventWireup="false" Inherits="Welnovel.DNN.Modules.DMX.Comments.Controls.Comments" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<asp:Panel ID="pnlComments" runat="server" CssClass="dmx_comments">
    <h3><asp:Label ID="lblComments" runat="server" /></h3>
    <asp:DataList ID="lstComments" runat="server" Width="100%">
        <ItemTemplate>
            <asp:Panel ID="divBlogBubble" runat="server" CssClass="blog_bubble">
                <asp:Panel ID="divBlogGravatar" runat="server" CssClass="blog_gravatar"><asp:Image ID="imgGravatar" runat="server" AlternateText="Gravatar" /></asp:Panel>
                <asp:Label ID="lblTitle" runat="server" CssClass="blog_comment_title" />
                <div class="blog_comment"><%# Server.HtmlDecode(Eval("Comment").ToString()) %></div>
                <asp:HyperLink ID="lnkUserName" runat="server" /> - <asp:Label ID="lblCommentDate" runat="server" />
                <asp:ImageButton ID="lnkEditComment" runat="server" ImageUrl="~/images/edit.gif" AlternateText="Edit" CommandName="EditComment" CommandArgument='<%# Eval("CommentID") %>' CausesValidation="false" />
                <asp:LinkButton ID="btEditComment" runat="server" Text="Edit" CommandName="EditComment" CommandArgument='<%# Eval("CommentID") %>' CausesValidation="false" />
                <asp:ImageButton ID="lnkApproveComment" runat="server" ImageUrl="~/images/ok.gif" AlternateText="Approve" CommandName="ApproveComment" CommandArgument='<%# Eval("CommentID") %>' CausesValidation="false" />
                <asp:LinkButton ID="btApproveComment" runat="server" Text="Approve" CommandName="ApproveComment" CommandArgument='<%# Eval("CommentID") %>' CausesValidation="false" />
            </asp:Panel>
        </ItemTemplate>
    </asp:DataList>
    <asp:Panel ID="pnlLogin" runat="server">
        <asp:LinkButton ID="cmdLogin" runat="server" Text="Sign in to add a comment" CausesValidation="false" />
    </asp:Panel>
    <asp:Panel ID="pnlAddComment" runat="server">
        <asp:ValidationSummary ID="valSummary" runat="server" />
        <table>
            <tr>
                <td><asp:Label ID="lblAuthor" runat="server" Text="Name" /></td>
                <td id="tdAuthor" runat="server"><asp:TextBox ID="txtAuthor" runat="server" />
                    <asp:RequiredFieldValidator ID="valCommentAuthor" runat="server" ControlToValidate="txtAuthor" ErrorMessage="Please enter your name." Text="*" /></td>
                <td id="tdGravatarPreview" runat="server" rowspan="2"><asp:Image ID="imgGravatarPreview" runat="server" AlternateText="Gravatar" /></td>
            </tr>
            <tr id="trGravatarEmail" runat="server">
                <td><asp:Label ID="lblEmail" runat="server" Text="E-mail" /></td>
                <td><asp:TextBox ID="txtEmail" runat="server" /></td>
            </tr>
            <tr id="trUseGravatar" runat="server">
                <td></td>
                <td colspan="2"><asp:Label ID="lblEmailExplanation" runat="server" Text="Not shown; it picks your gravatar." /></td>
            </tr>
            <tr id="trCommentWebsite" runat="server">
                <td><asp:Label ID="lblWebsite" runat="server" Text="Website" /></td>
                <td colspan="2"><asp:TextBox ID="txtWebsite" runat="server" /></td>
            </tr>
            <tr id="trCommentTitle" runat="server">
                <td><asp:Label ID="lblCommentTitle" runat="server" Text="Title" /></td>
                <td colspan="2"><asp:TextBox ID="txtCommentTitle" runat="server" />
                    <asp:RequiredFieldValidator ID="valCommentTitle" runat="server" ControlToValidate="txtCommentTitle" ErrorMessage="Please enter a title." Text="*" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblComment" runat="server" Text="Comment" /></td>
                <td colspan="2"><asp:TextBox ID="txtComment" runat="server" TextMode="MultiLine" Rows="6" Columns="50" />
                    <asp:RequiredFieldValidator ID="valComment" runat="server" ControlToValidate="txtComment" ErrorMessage="Please enter a comment." Text="*" /></td>
            </tr>
            <tr id="rowCaptcha" runat="server">
                <td><asp:Label ID="lblCaptcha" runat="server" Text="Security code" /></td>
                <td colspan="2"><dnn:CaptchaControl ID="ctlCaptcha" runat="server" /></td>
            </tr>
        </table>
        <asp:LinkButton ID="cmdAddComment" runat="server" />
        <asp:LinkButton ID="cmdDeleteComment" runat="server" Text="Delete" CausesValidation="false" />
        <asp:TextBox ID="txtClientIP" runat="server" style="display:none" />
    </asp:Panel>
</asp:Panel>
