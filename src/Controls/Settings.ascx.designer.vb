Option Strict On
Option Explicit On

Namespace Controls
Partial Public Class Settings

    '''<summary>
    '''lblShowGravatars control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowGravatars As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkShowGravatars control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowGravatars As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''trGravatarImageWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trGravatarImageWidth As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblGravatarImageWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGravatarImageWidth As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtGravatarImageWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGravatarImageWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trGravatarRating control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trGravatarRating As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblGravatarRating control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGravatarRating As Global.System.Web.UI.UserControl

    '''<summary>
    '''rblGravatarRating control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblGravatarRating As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''trGravatarDefaultImageUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trGravatarDefaultImageUrl As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblGravatarDefaultImageUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGravatarDefaultImageUrl As Global.System.Web.UI.UserControl

    '''<summary>
    '''rblDefaultImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblDefaultImage As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''trGravatarDefaultImageCustomURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trGravatarDefaultImageCustomURL As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblGravatarDefaultImageCustomURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGravatarDefaultImageCustomURL As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtGravatarDefaultImageCustomURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGravatarDefaultImageCustomURL As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblShowWebsite control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowWebsite As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkShowWebsite control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowWebsite As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblShowTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowTitle As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkShowCommentTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowCommentTitle As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblAllowCommentAnchors control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAllowCommentAnchors As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkAllowCommentAnchors control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllowCommentAnchors As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblAllowCommentImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAllowCommentImages As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkAllowCommentImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllowCommentImages As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblAllowCommentFormatting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAllowCommentFormatting As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkAllowCommentFormatting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllowCommentFormatting As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''plEntryTypeList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plEntryTypeList As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtEntryTypeList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEntryTypeList As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''plVersionSpecific control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plVersionSpecific As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkVersionSpecific control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkVersionSpecific As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''plDateFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plDateFormat As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtDateFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDateFormat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblEnableBookmarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEnableBookmarks As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkEnableBookmarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEnableBookmarks As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblEmailNotification control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailNotification As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkEmailNotification control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEmailNotification As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblMustApproveAnonymous control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMustApproveAnonymous As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkMustApproveAnonymous control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkMustApproveAnonymous As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblMustApproveComments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMustApproveComments As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkMustApproveComments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkMustApproveComments As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblUseCaptcha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUseCaptcha As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkUseCaptcha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkUseCaptcha As Global.System.Web.UI.WebControls.CheckBox
End Class
End Namespace
