Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Threading
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports Welnovel.DNN.Modules.DMX.UI

Namespace Controls

    ''' <summary>
    ''' Shows and manages reader comments for the entry named in the query. On first load it checks
    ''' whether that entry's type accepts comments, binds the list, and sets up the add form from
    ''' module settings and the ADD/MODERATE permissions read at Init. Postbacks return through the
    ''' list's item commands (edit, approve) and the add/delete buttons. An edit stores the comment
    ''' id in ViewState, so the next add click updates that comment instead of inserting one, and
    ''' delete reads the same key. Each change ends with BindCommentsList, which reloads the list
    ''' and resets the form. Gravatar URLs are built on the server from MD5 hashes, and for the live
    ''' preview by client script.
    ''' </summary>
    Public Class Comments
        Inherits ModuleBase

#Region "Enums"
#End Region

#Region "Controls"
        Protected WithEvents pnlComments As Panel
        Protected WithEvents lblComments As Label
        Protected WithEvents lstComments As DataList
        Protected WithEvents pnlLogin As Panel
        Protected WithEvents cmdLogin As LinkButton
        Protected WithEvents pnlAddComment As Panel
        Protected WithEvents valSummary As ValidationSummary
        Protected WithEvents valCommentAuthor As RequiredFieldValidator
        Protected WithEvents valCommentTitle As RequiredFieldValidator
        Protected WithEvents valComment As RequiredFieldValidator
        Protected WithEvents lblAuthor As Label
        Protected WithEvents tdAuthor As HtmlControls.HtmlTableCell
        Protected WithEvents txtAuthor As TextBox
        Protected WithEvents tdGravatarPreview As HtmlControls.HtmlTableCell
        Protected WithEvents imgGravatarPreview As Image
        Protected WithEvents trGravatarEmail As HtmlControls.HtmlTableRow
        Protected WithEvents lblEmail As Label
        Protected WithEvents txtEmail As TextBox
        Protected WithEvents trUseGravatar As HtmlControls.HtmlTableRow
        Protected WithEvents lblEmailExplanation As Label
        Protected WithEvents trCommentWebsite As HtmlControls.HtmlTableRow
        Protected WithEvents lblWebsite As Label
        Protected WithEvents txtWebsite As TextBox
        Protected WithEvents trCommentTitle As HtmlControls.HtmlTableRow
        Protected WithEvents lblCommentTitle As Label
        Protected WithEvents txtCommentTitle As TextBox
        Protected WithEvents lblComment As Label
        Protected WithEvents txtComment As TextBox
        Protected WithEvents rowCaptcha As HtmlControls.HtmlTableRow
        Protected WithEvents lblCaptcha As Label
        Protected WithEvents ctlCaptcha As DotNetNuke.UI.WebControls.CaptchaControl
        Protected WithEvents cmdAddComment As LinkButton
        Protected WithEvents cmdCancel As LinkButton
        Protected WithEvents cmdDeleteComment As LinkButton
        Protected WithEvents txtClientIP As TextBox
#End Region

#Region "Properties"

        ''' <summary>
        ''' Filled lazily by the Settings property on first read, then reused for the rest of this
        ''' control instance.
        ''' </summary>
        Private _settings As ModuleSettings
        ''' <summary>
        ''' These four flags are set in Page_Init. _allowPost is narrowed further in Page_Load, but
        ''' only on the first (non-postback) load.
        ''' </summary>
        Private _canAdd As Boolean = False
        Private _canModerate As Boolean = False
        Private _loggedIn As Boolean = False
        Private _allowPost As Boolean = False

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Init runs before Load and before postback event handlers, so the permission and login
        ''' flags are ready for everything that reads them later.
        ''' </summary>
        Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            _canAdd = DotNetNuke.Security.Permissions.ModulePermissionController.HasModulePermission(Me.ModuleConfiguration.ModulePermissions, "ADD")
            _canModerate = DotNetNuke.Security.Permissions.ModulePermissionController.HasModulePermission(Me.ModuleConfiguration.ModulePermissions, "MODERATE")

            ' A UserId of -1 or less is treated as an anonymous visitor.
            _loggedIn = Me.UserId > -1

            ' This is only a first guess that an entry id was requested. On postbacks it keeps
            ' this value, because the entry-type and permission checks run only on the first load.
            _allowPost = Query.EntryId > -1

        End Sub

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                If Not Page.IsPostBack Then ' do initialization on first page load
                    ' validate selected entry type
                    If _allowPost Then
                        ' Comments are allowed only if the requested entry's type starts with one
                        ' of the configured prefixes. For example, a list entry "Blog" matches the
                        ' type "BlogPost". An empty list, or a missing entry, leaves posting off.
                        _allowPost = False 'start with assumption requested entry type should not allow comments
                        If Query.RequestedEntry IsNot Nothing Then
                            Dim aryEntryTypes As String() = Settings.EntryTypeList
                            For Each EntryType As String In aryEntryTypes
                                If Query.RequestedEntry.EntryType.StartsWith(EntryType) Then
                                    _allowPost = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Visibility is fixed before the permission narrowing below. Readers without
                    ' ADD or MODERATE still see the comments; only the add form depends on
                    ' permissions.
                    pnlComments.Visible = _allowPost 'may not want to render comments if request entry not set or entry type doesn't allow comments

                    ' Bookmarks depend only on an entry being found and the setting, not on
                    ' whether comments are allowed.
                    If ((Query.RequestedEntry IsNot Nothing) AndAlso (Settings.ShowSocialBookmarks)) Then
                        'Give clients share capability easy to use icons
                        'using the Page Request URL for easy crosspost
                        AddSocialBookmarks(Query.RequestedEntry.Title, Request.Url.PathAndQuery)
                    End If

                    'check if user can post to a valid entry
                    If _allowPost Then
                        ' After the type check, posting also needs either ADD or MODERATE
                        ' permission.
                        _allowPost = (Me.CanAdd Or Me.CanModerate)
                    End If

                    ' A visible panel means the type check found a requested entry, so
                    ' BindCommentsList can read Query.RequestedEntry here.
                    If pnlComments.Visible Then
                        ' bind data
                        BindCommentsList()
                    End If 'allow post

                    ' The form needs ADD itself. MODERATE alone passes the check above but does
                    ' not show this panel.
                    pnlAddComment.Visible = (_allowPost And Me.CanAdd)
                    ' The login link appears only for anonymous visitors without ADD. A logged-in
                    ' user without ADD sees neither the form nor the link.
                    pnlLogin.Visible = ((Not Me.CanAdd) And (Not Me.LoggedIn))

                    ' initialize user account fields if authenticted
                    txtAuthor.ReadOnly = Me.LoggedIn
                    ' Logged-in users cannot change their identity fields; these are filled from
                    ' the profile below.
                    txtEmail.ReadOnly = Me.LoggedIn
                    txtWebsite.ReadOnly = Me.LoggedIn

                    trGravatarEmail.Visible = Settings.ShowGravatars
                    trCommentWebsite.Visible = Settings.ShowWebsite
                    trCommentTitle.Visible = Settings.ShowCommentTitle
                    trUseGravatar.Visible = Settings.ShowGravatars
                    tdGravatarPreview.Visible = Settings.ShowGravatars

                    ' When the Gravatar preview cell is hidden, the author cell spans two columns
                    ' so the row keeps its width.
                    If Settings.ShowGravatars Then
                        tdAuthor.ColSpan = 1
                    Else
                        tdAuthor.ColSpan = 2
                    End If

                    ' The Website profile property is checked for Nothing before ToString, so a
                    ' profile without it leaves the field empty.
                    If (Me.UserInfo.UserID > -1) Then
                        txtEmail.Text = Me.UserInfo.Email.ToString
                        'Patch - Handle new public email properties by searching for Website property
                        If Me.UserInfo.Profile.GetPropertyValue("Website") IsNot Nothing Then
                            txtWebsite.Text = Me.UserInfo.Profile.GetPropertyValue("Website").ToString
                        End If
                        txtAuthor.Text = Me.UserInfo.DisplayName
                    End If

                End If 'not post back
                ' This runs on every request, postbacks included. On a postback,
                ' pnlComments.Visible comes back from ViewState as set on the first load.
                rowCaptcha.Visible = pnlComments.Visible And Settings.UseCaptcha
                ' The preview is rebuilt on every request, so the onchange script and the preview
                ' image URL always match the current email text and settings.
                AddGravatarImagePreview()
                ' Gives the client preview script the visitor's address to hash when no usable
                ' email has been typed.
                txtClientIP.Text = HttpContext.Current.Request.UserHostAddress.ToString() 'always update

                If rowCaptcha.Visible Then
                    ctlCaptcha.ErrorMessage = Localization.GetString("InvalidCaptcha", LocalResourceFile)
                    ctlCaptcha.Text = Localization.GetString("CaptchaText", LocalResourceFile)
                End If
            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub ' Page_Load

        Private Sub lnkAddComment_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        ''' <summary>
        ''' Called once per bound row. The FindControl results are used without Nothing checks, so
        ''' the item template must contain every one of these control IDs.
        ''' </summary>
        Private Sub lstComments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstComments.ItemDataBound
            Dim lnkEditComment As ImageButton = e.Item.FindControl("lnkEditComment")
            Dim lnkApproveComment As ImageButton = e.Item.FindControl("lnkApproveComment")
            Dim btEditComment As LinkButton = e.Item.FindControl("btEditComment")
            Dim btApproveComment As LinkButton = e.Item.FindControl("btApproveComment")
            Dim lblTitle As Label = e.Item.FindControl("lblTitle")
            Dim lnkUserName As HyperLink = e.Item.FindControl("lnkUserName")
            Dim lblCommentDate As Label = e.Item.FindControl("lblCommentDate")
            Dim imgGravatar As Image = e.Item.FindControl("imgGravatar")
            Dim divBlogBubble As Panel = e.Item.FindControl("divBlogBubble")
            Dim divBlogGravatar As Panel = e.Item.FindControl("divBlogGravatar")

            Dim objComment As CommentInfo = CType(e.Item.DataItem, CommentInfo)

            lnkEditComment.Visible = Me.CanModerate
            ' The entry owner's own comments get a separate CSS class. The match is made by
            ' comparing the entry's Owner with the comment's UserId.
            If Query.RequestedEntry.Owner = objComment.UserId Then
                divBlogBubble.CssClass = "blog_bubble_owner"
            End If
            btEditComment.Visible = lnkEditComment.Visible

            ' A Nothing or empty title both fall back to the localized "msgRe" prefix plus the
            ' entry title.
            If objComment.Title Is Nothing Then
                lblTitle.Text = Localization.GetString("msgRe", LocalResourceFile) & Query.RequestedEntry.Title
            Else
                If objComment.Title = "" Then
                    lblTitle.Text = Localization.GetString("msgRe", LocalResourceFile) & Query.RequestedEntry.Title
                Else
                    lblTitle.Text = objComment.Title
                End If
            End If
            lblTitle.Visible = Me.Settings.ShowCommentTitle

            ' The date is shown in the UI culture, with the module's date format and the portal's
            ' time zone offset.
            lblCommentDate.Text = Globals.FormatDate(objComment.AddedDate, _
                                Thread.CurrentThread.CurrentUICulture.Name, _
                                Settings.DateFormat, _
                                PortalSettings.TimeZoneOffset, False)

            ' The approve controls appear only on unapproved comments, and only to moderators.
            If Not objComment.Approved And Me.CanModerate Then
                lnkApproveComment.Visible = True
            Else
                lnkApproveComment.Visible = False
            End If
            btApproveComment.Visible = lnkApproveComment.Visible

            ' A typed author name takes priority. The account user name is used only when Author
            ' is empty.
            Dim strText As String
            If objComment.Author <> "" Then
                strText = objComment.Author
            Else
                strText = objComment.UserName
            End If

            Dim bShowWebsite As Boolean = Settings.ShowWebsite
            ' When a website is stored and shown, the name is first wrapped in the URL format
            ' resource ({0}=website, {1}=name). The result then goes into the plain user-name
            ' format below.
            If objComment.Website <> String.Empty AndAlso _
                bShowWebsite Then
                strText = String.Format(DotNetNuke.Services.Localization.Localization.GetString("lblFormatUserNameUrl.Text", LocalResourceFile), objComment.Website, strText)
            End If
            lnkUserName.Text = String.Format(DotNetNuke.Services.Localization.Localization.GetString("lblFormatUserName.Text", LocalResourceFile), strText)

            Dim bShowGravatar As Boolean = Settings.ShowGravatars
            Dim strGravatarSize As String = Settings.GravatarImageWidth
            If bShowGravatar And objComment.Email.Length > 5 Then
                imgGravatar.ImageUrl = GetGravatarUrl(objComment.Email)
                imgGravatar.Width = New Unit(strGravatarSize)
                ' The form's preview image is sized to match the listed avatars.
                imgGravatarPreview.Width = New Unit(strGravatarSize)
                divBlogGravatar.Visible = True
            Else
                divBlogGravatar.Visible = False
            End If


        End Sub

        ''' <summary>
        ''' The edit command copies a stored comment into the add form. The approve command marks a
        ''' comment approved and rebinds the list.
        ''' </summary>
        Private Sub lstComments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstComments.ItemCommand
            Select Case e.CommandName
                Case "EditComment"
                    ' Validators are switched off so that loading the comment into the form shows
                    ' no validation errors. cmdAddComment_Click switches them back on.
                    valCommentAuthor.Enabled = False
                    valCommentTitle.Enabled = False
                    valComment.Enabled = False
                    valSummary.Enabled = False

                    Dim objComment As CommentInfo = CommentsController.GetComment(Integer.Parse(CStr(e.CommandArgument)))

                    If Not objComment Is Nothing Then
                        txtCommentTitle.Text = objComment.Title
                        txtEmail.Text = objComment.Email
                        txtWebsite.Text = objComment.Website
                        ' The stored comment is HTML-encoded and may hold markup. It is decoded
                        ' and stripped so the text box shows plain text.
                        txtComment.Text = Globals.removeAllHtmltags(Server.HtmlDecode(objComment.Comment))
                        txtAuthor.Text = objComment.Author

                        ' This ViewState key is the handoff to the other handlers. The add click
                        ' updates this comment, the delete click removes it, and both clear the
                        ' key.
                        ViewState("CommentID") = objComment.CommentID
                        cmdAddComment.Text = Localization.GetString("msgUpdateComment", LocalResourceFile)
                        cmdDeleteComment.Visible = True
                    End If
                Case Else
                    ' Approval is applied only for moderators. Any other command name falls
                    ' through and does nothing.
                    If e.CommandName = "ApproveComment" And Me.CanModerate Then
                        Dim objComment As CommentInfo = CommentsController.GetComment(Integer.Parse(CStr(e.CommandArgument)))

                        If Not objComment Is Nothing Then
                            objComment.Approved = True
                            CommentsController.UpdateComment(objComment)
                        End If
                        BindCommentsList()
                    End If
            End Select
        End Sub

        Private Sub cmdAddComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddComment.Click
            Try
                ' Validation that ran before this handler may have skipped validators left
                ' disabled by an edit. Re-enabling them and calling Page.Validate runs it again
                ' with all of them.
                valCommentAuthor.Enabled = True
                valCommentTitle.Enabled = True
                valComment.Enabled = True
                valSummary.Enabled = True

                Page.Validate()

                ' A save needs a valid page plus one of three things: a passed captcha, the
                ' captcha turned off, or a moderator user. Moderators skip the captcha.
                If Page.IsValid And ((Settings.UseCaptcha And ctlCaptcha.IsValid) Or (Not Settings.UseCaptcha) Or Me.CanModerate) Then

                    Dim objComment As New CommentInfo

                    ' The update path reloads the stored record and clears the key, so the next
                    ' submission counts as new.
                    If Not ViewState("CommentID") Is Nothing Then
                        objComment = CommentsController.GetComment(Integer.Parse(CStr(ViewState("CommentID"))))
                        ViewState("CommentID") = Nothing
                    Else
                        ' The later CommentID > -1 test tells updates from inserts, so a fresh
                        ' object must start at -1 or below to reach AddComment.
                        objComment = CType(CBO.InitializeObject(objComment, GetType(CommentInfo)), CommentInfo)
                        objComment.EntryId = Query.RequestedEntry.EntryId
                        objComment.Version = Query.RequestedEntry.Version
                        objComment.UserId = Me.UserId
                        objComment.AddedDate = Now
                    End If

                    Dim objSecurity As New DotNetNuke.Security.PortalSecurity

                    ' Each free-text field goes through InputFilter with markup and scripting
                    ' filtered out before it is stored.
                    objComment.Title = objSecurity.InputFilter(txtCommentTitle.Text, PortalSecurity.FilterFlag.NoMarkup Or PortalSecurity.FilterFlag.NoScripting)
                    Dim allowAnchors As Boolean = Me.Settings.AllowCommentAnchors
                    Dim allowImages As Boolean = Me.Settings.AllowCommentImages
                    Dim allowFormatting As Boolean = Me.Settings.AllowCommentFormatting
                    ' The comment is first reduced to the anchors, images and formatting the
                    ' settings allow. It is then formatted and run through InputFilter.
                    objComment.Comment = objSecurity.InputFilter(Globals.FormatHTML(Globals.CleanCommentHtml(txtComment.Text, allowAnchors, allowImages, allowFormatting)), PortalSecurity.FilterFlag.NoMarkup Or PortalSecurity.FilterFlag.NoScripting)
                    objComment.Author = objSecurity.InputFilter(txtAuthor.Text, PortalSecurity.FilterFlag.NoMarkup Or PortalSecurity.FilterFlag.NoScripting)
                    ' An empty email is replaced by the client address. That stored value later
                    ' feeds the avatar hash when the list is rendered.
                    If txtEmail.Text <> String.Empty Then
                        objComment.Email = objSecurity.InputFilter(txtEmail.Text, PortalSecurity.FilterFlag.NoMarkup Or PortalSecurity.FilterFlag.NoScripting)
                    Else
                        objComment.Email = objSecurity.InputFilter(HttpContext.Current.Request.UserHostAddress.ToString(), PortalSecurity.FilterFlag.NoMarkup Or PortalSecurity.FilterFlag.NoScripting)
                    End If
                    ' The website is filtered first, then given an http prefix by
                    ' EnsureBeginningHttp.
                    objComment.Website = Globals.EnsureBeginningHttp(objSecurity.InputFilter(txtWebsite.Text, PortalSecurity.FilterFlag.NoMarkup Or PortalSecurity.FilterFlag.NoScripting))
                    ' Anonymous comments follow MustApproveAnonymous, and registered users'
                    ' comments follow MustApproveComments. The moderator rule below overrides
                    ' both.
                    If objComment.UserId = -1 Then
                        'Anonymous comment
                        If Settings.MustApproveAnonymous = True Then
                            objComment.Approved = False
                        Else
                            objComment.Approved = True
                        End If
                    Else
                        'Comment from registered user
                        If Settings.MustApproveComments = True Then
                            objComment.Approved = False
                        Else
                            objComment.Approved = True
                        End If
                    End If
                    If Me.CanModerate Then objComment.Approved = True 'moderators always get immediate approval
                    ' Only new comments trigger the email notification; updates never send mail.
                    If objComment.CommentID > -1 Then
                        CommentsController.UpdateComment(objComment)
                    Else
                        objComment.CommentID = CommentsController.AddComment(objComment)
                        'email notificaiton
                        If Settings.EmailNotification Then
                            sendMail(objComment)
                        End If
                    End If

                    ' Rebinding also resets the form fields and button text for the next entry.
                    BindCommentsList()
                End If
            Catch exc As Exception
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the comment picked by the last edit command. Without a stored id the click does
        ''' nothing.
        ''' </summary>
        Private Sub cmdDeleteComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteComment.Click
            If Not ViewState("CommentID") Is Nothing Then
                CommentsController.DeleteComment(Integer.Parse(CStr(ViewState("CommentID"))))
                ViewState("CommentID") = Nothing
                BindCommentsList()
            End If
        End Sub

        Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click

            ' EntryId is passed as a parameter to the login page URL. Redirect with True ends the
            ' current response.
            Dim strURL As String = DotNetNuke.Common.Globals.NavigateURL("login", New String() {"EntryId=" + Query.EntryId.ToString()})
            Response.Redirect(strURL, True)

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Registers the MD5 script once per page under the key "GR_MD5". The email box then gets
        ''' an onchange script that builds the same prefix + hash + suffix URL as the server.
        ''' </summary>
        Private Sub AddGravatarImagePreview()

            If Not Page.ClientScript.IsClientScriptBlockRegistered("GR_MD5") Then
                Dim strHeader As String
                strHeader = "<script src=""" + Me.ControlPath + "js/MD5.js"" type=""text/javascript""></script>"
                Page.ClientScript.RegisterClientScriptBlock(GetType(String), "GR_MD5", strHeader)
            End If
            Dim strEmailUrl As String = "'" + GravatarURLPrefix() + "' + hex_md5(" + txtEmail.ClientID + ".value) + '" + GravatarURLSuffix() + "'"
            Dim strIpUrl As String = "'" + GravatarURLPrefix() + "' + hex_md5(" + txtClientIP.ClientID + ".value) + '" + GravatarURLSuffix() + "'"
            ' On the client, an email longer than 5 characters is hashed. Otherwise the hidden
            ' client-address field is hashed, matching the server's fallback.
            txtEmail.Attributes.Add("onchange", "javascript:if(" + txtEmail.ClientID + ".value.length > 5) {" & imgGravatarPreview.ClientID & ".src=" + strEmailUrl + ";}else{" & imgGravatarPreview.ClientID & ".src=" + strIpUrl + ";}")
            ' The initial preview comes from the server. An empty email makes GetGravatarUrl hash
            ' the request address instead.
            imgGravatarPreview.ImageUrl = GetGravatarUrl(txtEmail.Text)
        End Sub

        ''' <summary>
        ''' Each script and stylesheet block is registered under its own key, so repeated calls on
        ''' one page add each block only once.
        ''' </summary>
        Private Sub AddSocialBookmarks(ByVal EntryTitle As String, ByVal EntryUrl As String)
            Dim strHeader As String
            'Chicklets Script to Register
            If Not Page.ClientScript.IsClientScriptBlockRegistered("SB_CHICKLETS") Then
                ' The image path is built as an absolute http URL from the portal alias.
                strHeader = "<script language=""javascript1.2"" type=""text/javascript"">var strImagePath = ""http://" & Me.PortalAlias.HTTPAlias & "/DesktopModules/Welnovel/DMX/Addons/Comments/ShareBadge/"";</script>" & _
                            "<script src=""" & Me.ControlPath & "ShareBadge/js/ShareBadgeChicklets.js""" & _
                                   "language=""javascript1.2"" type=""text/javascript""></script>"
                Page.ClientScript.RegisterClientScriptBlock(GetType(String), "SB_CHICKLETS", strHeader)
            End If

            'Share Badge Professional
            If Not Page.ClientScript.IsClientScriptBlockRegistered("SB_PRO") Then
                strHeader = "<script src=""" & Me.ControlPath & "ShareBadge/js/ShareBadgePro.js"" language=""javascript1.2"" type=""text/javascript""></script>"
                Page.ClientScript.RegisterClientScriptBlock(GetType(String), "SB_PRO", strHeader)
            End If
            If Not Page.ClientScript.IsClientScriptBlockRegistered("SB_PRO_CSS") Then
                strHeader = "<link rel=""stylesheet"" href=""" & Me.ControlPath & "ShareBadge/css/ShareBadge.css"" type=""text/css"" />"
                Page.ClientScript.RegisterClientScriptBlock(GetType(String), "SB_PRO_CSS", strHeader)
            End If
            If Not Page.ClientScript.IsStartupScriptRegistered("SB_PRO_TOOLBAR") Then
                ' Double quotes in the title are turned into single quotes so they cannot close
                ' the script's string literal. For example, He said "hi" becomes He said 'hi'.
                Dim strScript As String = "<script type=""text/javascript"">initializeShareBadge(""ShareBadgePRO_Toolbar"",""" & Replace(EntryTitle, """", "'") & """, """ & EntryUrl & """);" & _
                                                              "addBadgeItem(7);" & _
                                                              "addBadgeItem(33);" & _
                                                              "addBadgeItem(9);" & _
                                                              "addBadgeItem(14);" & _
                                                              "addBadgeItem(17);" & _
                                                              "addBadgeItem(20);" & _
                                                              "addBadgeItem(27);" & _
                                                              "addBadgeItem(28);" & _
                                                              "addBadgeItem(31);" & _
                                                              "addBadgeItem(32);" & _
                                                              "</script>"
                Page.ClientScript.RegisterStartupScript(GetType(String), "SB_PRO_TOOLBAR", strScript)
            End If
        End Sub


        ''' <summary>
        ''' Loads comments for the requested entry, either for the current version only or for every
        ''' version, depending on VersionSpecific. The moderator flag is passed to both queries.
        ''' </summary>
        Private Sub BindCommentsList()

            Dim objCommentList As ArrayList
            If Me.Settings.VersionSpecific Then
                objCommentList = CommentsController.GetCommentsByEntryAndVersion(Query.RequestedEntry.EntryId, Query.RequestedEntry.Version, Me.CanModerate)
            Else
                objCommentList = CommentsController.GetCommentsByEntry(Query.RequestedEntry.EntryId, Me.UserId, Me.CanModerate)
            End If
            ' set datasource to array list 
            lstComments.DataSource = objCommentList
            ' bind datalist to data
            lstComments.DataBind()

            ' The count shown is the number of rows the list actually rendered.
            lblComments.Text = String.Format(Localization.GetString("lblComments", LocalResourceFile), lstComments.Items.Count)

            '### FEEDBACK CONTROL ###
            txtCommentTitle.Text = Localization.GetString("msgRe", LocalResourceFile) & Query.RequestedEntry.Title
            ' The form is reset here, but ViewState "CommentID" is not cleared. Callers clear it
            ' themselves before rebinding.
            txtComment.Text = ""
            cmdAddComment.Text = Localization.GetString("msgAddComment", LocalResourceFile)
            cmdDeleteComment.Visible = False

        End Sub

        ''' <summary>
        ''' Shifts the date by TimeZone minutes and reads its month from the UI culture's calendar.
        ''' The month is 1-based and the names array is 0-based, so month 3 reads index 2.
        ''' </summary>
        Private Function GetMonth(ByVal dtDate As DateTime, ByVal TimeZone As Integer) As String
            Dim dtfDateTimeFormat As DateTimeFormatInfo = Thread.CurrentThread.CurrentUICulture.DateTimeFormat
            GetMonth = dtfDateTimeFormat.AbbreviatedMonthNames(Thread.CurrentThread.CurrentUICulture.Calendar.GetMonth(dtDate.AddMinutes(TimeZone)) - 1)
        End Function

        ''' <summary>
        ''' Uses the same minute offset and culture calendar as GetMonth, and returns the day of the
        ''' month as text.
        ''' </summary>
        Private Function GetDay(ByVal dtDate As DateTime, ByVal TimeZone As Integer) As String
            GetDay = Thread.CurrentThread.CurrentUICulture.Calendar.GetDayOfMonth(dtDate.AddMinutes(TimeZone)).ToString()
        End Function


        ''' <summary>
        ''' HashPasswordForStoringInConfigFile returns uppercase hex, which is lowercased here. The
        ''' email is lowercased before hashing. An empty email hashes the request address instead.
        ''' </summary>
        Private Function GetGravatarUrl(ByVal email As String) As String
            Dim strHashCode As String
            If email <> String.Empty Then
                strHashCode = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(email.ToLower, "md5").ToLower
            Else
                strHashCode = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(Request.UserHostAddress, "md5").ToLower
            End If

            Return GravatarURLPrefix() + strHashCode + GravatarURLSuffix()
        End Function

        Private Function GravatarURLPrefix() As String
            Dim strSecurePrefix As String
            If Request.Url.Scheme = "http" Then
                strSecurePrefix = "http://www"
            Else
                strSecurePrefix = "https://secure"
            End If

            Return strSecurePrefix + ".gravatar.com/avatar/"
        End Function

        ''' <summary>
        ''' Builds the size, rating and default-image query string. For example, width 48, rating
        ''' "g" and default "identicon" give "?s=48&amp;r=g&amp;d=identicon".
        ''' </summary>
        Private Function GravatarURLSuffix() As String
            Dim strImageWidth As String = Me.Settings.GravatarImageWidth
            Dim strRating As String = Me.Settings.GravatarRating

            Dim strDefaultImageUrl As String = Me.Settings.GravatarDefaultImageUrl
            Dim strCustomUrl As String = Me.Settings.GravatarCustomUrl

            Dim strDefaultImage As String

            ' The value "custom" sends the URL-encoded custom URL. Any other non-empty value is
            ' passed as-is. An empty value falls back to an encoded avatar URL for a fixed hash at
            ' the configured size.
            If strDefaultImageUrl <> String.Empty Then
                If strDefaultImageUrl = "custom" Then
                    strDefaultImage = HttpUtility.UrlEncode(strCustomUrl)
                Else
                    strDefaultImage = strDefaultImageUrl
                End If
            Else
                strDefaultImage = HttpUtility.UrlEncode(String.Format("{0}{1}?size={2}", GravatarURLPrefix(), "b6267c6fe44b457964aed2218e3ef8fe", strImageWidth))
            End If
            Return String.Format("?s={0}&r={1}&d={2}", strImageWidth, strRating, strDefaultImage)
        End Function

        ''' <summary>
        ''' Each token is replaced in both the subject and the body. The mail goes from the portal
        ''' address to the entry owner's account email, as HTML.
        ''' </summary>
        Private Sub sendMail(ByVal Comment As CommentInfo)
            Dim strSub, strBody As String
            strSub = Localization.GetString("msgMailSubject", LocalResourceFile)
            strBody = Localization.GetString("msgMailBody", LocalResourceFile)
            strSub = strSub.Replace("[ENTRYTITLE]", Query.RequestedEntry.Title)
            strBody = strBody.Replace("[ENTRYTITLE]", Query.RequestedEntry.Title)
            strSub = strSub.Replace("[TITLE]", Comment.Title)
            strBody = strBody.Replace("[TITLE]", Comment.Title)
            strSub = strSub.Replace("[COMMENT]", Comment.Comment)
            strBody = strBody.Replace("[COMMENT]", Comment.Comment)
            strSub = strSub.Replace("[DATE]", Now.ToShortDateString)
            strBody = strBody.Replace("[DATE]", Now.ToShortDateString)
            strSub = strSub.Replace("[USER]", Comment.UserName)
            strBody = strBody.Replace("[USER]", Comment.UserName)
            strSub = strSub.Replace("[URL]", Welnovel.DNN.Modules.DMX.Common.Urls.DMXUrlWithSuffix() + "EntryId=" + Query.EntryId.ToString)
            strBody = strBody.Replace("[URL]", Welnovel.DNN.Modules.DMX.Common.Urls.DMXUrlWithSuffix() + "EntryId=" + Query.EntryId.ToString)

            Dim objUserCtrl As New DotNetNuke.Entities.Users.UserController
            Dim entryAuthor As DotNetNuke.Entities.Users.UserInfo = objUserCtrl.GetUser(PortalId, Query.RequestedEntry.Owner)
            DotNetNuke.Services.Mail.Mail.SendMail(PortalSettings.Email, entryAuthor.Email, "", strSub, strBody, "", "html", "", "", "", "")
        End Sub


#End Region

#Region "Public Methods"


        ''' <summary>
        ''' Applies the same localized user-name format that the list uses for lnkUserName.
        ''' </summary>
        Public Function FormatUserName(ByVal UserName As String) As String

            Return String.Format(DotNetNuke.Services.Localization.Localization.GetString("lblFormatUserName.Text", LocalResourceFile), UserName)

        End Function


#End Region

#Region "Properties"
        ''' <summary>
        ''' CanAdd, CanModerate and LoggedIn are all fixed in Page_Init and never change during the
        ''' request.
        ''' </summary>
        Public ReadOnly Property CanAdd() As Boolean
            Get
                Return _canAdd
            End Get
        End Property

        Public ReadOnly Property CanModerate() As Boolean
            Get
                Return _canModerate
            End Get
        End Property

        Public ReadOnly Property LoggedIn() As Boolean
            Get
                Return _loggedIn
            End Get
        End Property

        ''' <summary>
        ''' Module settings are loaded once, on first access. The setter replaces the cached value,
        ''' so later reads use whatever was assigned.
        ''' </summary>
        Public Property Settings() As ModuleSettings
            Get
                If _settings Is Nothing Then
                    _settings = ModuleSettings.GetModuleSettings(Me.ModuleId)
                End If
                Return _settings
            End Get
            Set(ByVal Value As ModuleSettings)
                _settings = Value
            End Set
        End Property

#End Region

    End Class

End Namespace
