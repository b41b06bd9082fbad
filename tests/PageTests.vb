Imports System.Diagnostics
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Each job through the module's pages as the start serves them.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' Module and entry share one id (see Portal.NewModule), so the same number fills both query
    ''' values.
    ''' </summary>
    Private Shared Function Url(ByVal id As Integer) As String
        Return Portal.Page & "?mid=" & id & "&EntryId=" & id
    End Function

    ''' <summary>
    ''' Gives the lowercase hex MD5 of the UTF-8 text, which is the form the gravatar URLs in the
    ''' page are expected to carry.
    ''' </summary>
    Private Shared Function Hash(ByVal text As String) As String
        Return BitConverter.ToString(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").ToLower()
    End Function

    ''' <summary>
    ''' Reads a file of the module straight from the running server, to check the scripts it serves.
    ''' </summary>
    Private Shared Function ModuleFile(ByVal path As String) As String
        Return New WebClient().DownloadString("http://127.0.0.1:8080/DesktopModules/Welnovel/DMX/Addons/Comments/" & path)
    End Function

    ''' <summary>
    ''' Writes a version 1 comment through the controller, skipping the page. The comment text is
    ''' the title plus " text".
    ''' </summary>
    Private Shared Function AddComment(ByVal entryId As Integer, ByVal userId As Integer, ByVal approved As Boolean, ByVal title As String, ByVal email As String, ByVal website As String) As Integer
        Return CommentsController.AddComment(New CommentInfo With {.EntryId = entryId, .Version = 1, .UserId = userId, .Approved = approved, .AddedDate = New Date(2026, 3, 4, 10, 20, 0),
                                                                  .Title = title, .Comment = title & " text", .Author = "", .Email = email, .Website = website})
    End Function

    <Fact>
    Public Sub TheViewListsTheEntrysComments()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s)
                                                              s.ShowGravatars = True
                                                              s.GravatarImageWidth = "40"
                                                              s.ShowWebsite = True
                                                              s.ShowCommentTitle = True
                                                              s.DateFormat = "yyyy-MM-dd HH:mm"
                                                          End Sub)
        ' This first comment has no title, so the view is expected to show "Re: Entry N" in its
        ' place.
        AddComment(id, 2, True, "", "alice@example.com", "http://alice.example.com")
        AddComment(id, 1, True, "Hello", "", "")
        Dim html As String = New Browser(id).Open(Url(id))

        Assert.Contains("2 Comment(s)", html)
        Assert.Matches("lblTitle[^>]*>Re: Entry " & id & "<", html)
        Assert.Matches("lblTitle[^>]*>Hello<", html)
        ' This comment is user 2's, so the author link shows that user's name and the stored
        ' website, marked nofollow.
        Assert.Contains("<a href=""http://alice.example.com"" rel=""nofollow"">alice</a>", html)
        ' The view is expected to show the stored time one hour later, in the configured format.
        Assert.Contains(">2026-03-04 11:20<", html)
        ' Only one of the two comments is by the entry's owner (user 2), so only one owner bubble
        ' appears.
        Assert.Single(Regex.Matches(html, "blog_bubble_owner"))
        ' The avatar URL carries the hash of the commenter's email and the configured width of 40.
        Assert.Contains("gravatar.com/avatar/" & Hash("alice@example.com") & "?s=40", html)
        ' Without an EntryId in the query, no comment list is shown.
        Assert.DoesNotContain("Comment(s)", New Browser(id).Open(Portal.Page & "?mid=" & id))
    End Sub

    <Fact>
    Public Sub CommentsShowForListedEntryTypesOnly()
        ' In the one-line lambdas, the text after the comma is NewModule's entry type. The default
        ' "Document" is expected to show under the list "Doc,Article" and a "Link" entry is not,
        ' while an empty list shows comments for any type.
        Dim listed As Integer = Portal.NewModule("All Users", Sub(s) s.EntryTypes = "Doc,Article")
        Dim unlisted As Integer = Portal.NewModule("All Users", Sub(s) s.EntryTypes = "Doc,Article", "Link")
        Dim unset As Integer = Portal.NewModule("All Users", Sub(s) s.EntryTypes = "", "Link")

        Assert.Contains("Comment(s)", New Browser(listed).Open(Url(listed)))
        Assert.DoesNotContain("Comment(s)", New Browser(unlisted).Open(Url(unlisted)))
        Assert.Contains("Comment(s)", New Browser(unset).Open(Url(unset)))
    End Sub

    <Fact>
    Public Sub AVisitorAddsACommentWithItsRequiredFields()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s) s.ShowCommentTitle = True)
        Dim browser As New Browser(id)
        browser.Open(Url(id))

        ' An empty comment is rejected with a message, and nothing is stored.
        Assert.Contains("Please enter a comment.", browser.PostBack("cmdAddComment", "txtAuthor", "Visitor", "txtComment", ""))
        Assert.Empty(Portal.Comments(id))

        ' Line breaks in the typed text are expected as <br /> in the page.
        Dim html As String = browser.PostBack("cmdAddComment", "txtAuthor", "Visitor", "txtComment", "First line" & vbCrLf & "second")
        Assert.Contains("1 Comment(s)", html)
        Assert.Contains("First line<br />second", html)
        Dim stored As CommentInfo = CType(Portal.Comments(id)(0), CommentInfo)
        ' The visitor's comment gets the default title, user -1 and approval, since nothing holds
        ' it back. The client's address is expected in the Email field.
        Assert.Equal(New Object() {"Visitor", "Re: Entry " & id, -1, True, "127.0.0.1"}, New Object() {stored.Author, stored.Title, stored.UserId, stored.Approved, stored.Email})
    End Sub

    <Fact>
    Public Sub ApprovalFollowsTheSettingsAndModeratorsAreAlwaysApproved()
        ' With anonymous comments held, the visitor's comment is stored unapproved and the count
        ' stays 0. The signed-in user's comment on the same module is approved.
        Dim anonymousHeld As Integer = Portal.NewModule("All Users", Sub(s) s.MustApproveAnonymous = True)
        Dim visitor As New Browser(anonymousHeld)
        visitor.Open(Url(anonymousHeld))
        Assert.Contains("0 Comment(s)", visitor.PostBack("cmdAddComment", "txtAuthor", "Visitor", "txtComment", "Held"))
        Dim alice As New Browser(anonymousHeld)
        alice.SignIn("alice")
        alice.Open(Url(anonymousHeld))
        alice.PostBack("cmdAddComment", "txtComment", "Shown")
        Assert.Equal({False, True}, Portal.Comments(anonymousHeld).Cast(Of CommentInfo)().Select(Function(c) c.Approved))

        Dim registeredHeld As Integer = Portal.NewModule("All Users", Sub(s) s.MustApproveComments = True)
        ' The browser was made for the first module, so its field-name prefix is switched to the
        ' new module's.
        alice.Prefix = "ctr" & registeredHeld & "$"
        alice.Open(Url(registeredHeld))
        ' With registered comments held too, the author still counts their own pending comment but
        ' sees no approve button.
        Dim ownPending As String = alice.PostBack("cmdAddComment", "txtComment", "Held for others")
        Assert.Contains("1 Comment(s)", ownPending)
        Assert.DoesNotContain("btApproveComment", ownPending)
        Dim admin As New Browser(registeredHeld)
        admin.SignIn("admin")
        admin.Open(Url(registeredHeld))
        ' Administrators moderate every test module (see Portal.NewModule), so the admin's comment
        ' (user 1) is approved at once.
        admin.PostBack("cmdAddComment", "txtComment", "Moderated")
        Assert.Equal({False, True}, Portal.Comments(registeredHeld).Cast(Of CommentInfo)().Select(Function(c) c.Approved))
        Assert.Equal({2, 1}, Portal.Comments(registeredHeld).Cast(Of CommentInfo)().Select(Function(c) c.UserId))
        ' A fresh anonymous browser sees only the approved comment.
        Assert.Contains("1 Comment(s)", New Browser(registeredHeld).Open(Url(registeredHeld)))
    End Sub

    <Fact>
    Public Sub CommentHtmlKeepsTheAllowedTagsAndNoScripts()
        ' The text mixes an event handler, bold, an image and a script, so each allow setting can
        ' be seen keeping or dropping its tags.
        Const Text As String = "<a href=""http://x.example"" onclick=""steal()"">link</a> <b>bold</b><img src=""http://x.example/i.png""><script>go()</script>"
        Dim anchors As Integer = Portal.NewModule("All Users", Sub(s)
                                                                  s.AllowCommentAnchors = True
                                                                  s.ShowCommentTitle = True
                                                              End Sub)
        Dim browser As New Browser(anchors)
        browser.Open(Url(anchors))
        browser.PostBack("cmdAddComment", "txtAuthor", "V", "txtCommentTitle", "<i>T</i>", "txtComment", Text)
        Dim stored As CommentInfo = CType(Portal.Comments(anchors)(0), CommentInfo)
        ' With anchors only, the link keeps its href but loses onclick. The other tags are dropped
        ' while their text stays, and the title is HTML-encoded.
        Assert.Equal("<a href=""http://x.example"">link</a> boldgo()", WebUtility.HtmlDecode(stored.Comment))
        Assert.Equal("&lt;i&gt;T&lt;/i&gt;", stored.Title)

        Dim imagesAndFormatting As Integer = Portal.NewModule("All Users", Sub(s)
                                                                               s.AllowCommentImages = True
                                                                               s.AllowCommentFormatting = True
                                                                           End Sub)
        browser = New Browser(imagesAndFormatting)
        browser.Open(Url(imagesAndFormatting))
        ' With images and formatting but no anchors, the link shrinks to its text even with an
        ' extra handler. Bold and image stay, and the page shows the same markup.
        Dim html As String = browser.PostBack("cmdAddComment", "txtAuthor", "V", "txtComment", Text.Replace("<a href", "<a onmouseover=""steal()"" href"))
        Assert.Equal("link <b>bold</b><img src=""http://x.example/i.png"">go()", WebUtility.HtmlDecode(CType(Portal.Comments(imagesAndFormatting)(0), CommentInfo).Comment))
        Assert.Contains("link <b>bold</b><img src=""http://x.example/i.png"">go()", html)
    End Sub

    <Fact>
    Public Sub ACaptchaMustBeTypedAsShown()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s) s.UseCaptcha = True)
        Dim browser As New Browser(id)
        browser.Open(Url(id))

        Assert.Contains("The code you typed is not the one shown.", browser.PostBack("cmdAddComment", "txtAuthor", "V", "txtComment", "Hi", "ctlCaptcha", "wrong"))
        Assert.Empty(Portal.Comments(id))
        ' Each render draws a new code, so the code to type is read from the page just returned,
        ' not from the first one.
        Dim code As String = Regex.Match(browser.Html, "class=""captcha"">(\d+)<").Groups(1).Value
        browser.PostBack("cmdAddComment", "txtAuthor", "V", "txtComment", "Hi", "ctlCaptcha", code)
        Assert.Single(Portal.Comments(id))
    End Sub

    <Fact>
    Public Sub TheEntrysOwnerIsMailedANewComment()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s) s.EmailNotification = True)
        ' Mail is delivered to a pickup folder, and this path climbs from the test binaries to it.
        Dim mailFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.run/mail")
        Dim before As Integer = IO.Directory.GetFiles(mailFolder).Length
        Dim browser As New Browser(id)
        browser.Open(Url(id))
        browser.PostBack("cmdAddComment", "txtAuthor", "V", "txtComment", "Thanks")

        ' The newest file by write time is taken as this test's mail, and exactly one file must
        ' have been added.
        Dim mail As String = IO.File.ReadAllText(IO.Directory.GetFiles(mailFolder).OrderBy(Function(f) IO.File.GetLastWriteTimeUtc(f)).Last())
        Assert.Equal(before + 1, IO.Directory.GetFiles(mailFolder).Length)
        ' The mail must go to the entry owner's address, name the entry in its subject, and carry
        ' the comment and a link back to the entry.
        Assert.Contains("alice@example.com", mail)
        Assert.Contains("Subject: New comment on Entry " & id, mail)
        Assert.Contains("Thanks", mail)
        Assert.Contains("Default.aspx?mid=" & id & "&EntryId=" & id, mail)
    End Sub

    <Fact>
    Public Sub AModeratorEditsApprovesAndDeletesComments()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s)
                                                          End Sub)
        ' The pending comment is added first, so it is list item ctl00 and the kept one is ctl01.
        Dim pending As Integer = AddComment(id, -1, False, "Pending", "", "")
        Dim kept As Integer = AddComment(id, -1, True, "Kept", "", "")
        Dim admin As New Browser(id)
        admin.SignIn("admin")
        Assert.Contains("2 Comment(s)", admin.Open(Url(id)))

        admin.PostBack("lstComments$ctl00$btApproveComment")
        Assert.True(CommentsController.GetComment(pending).Approved)

        ' Edit loads the comment into the text box, and posting the add button then saves over
        ' that comment instead of adding one.
        Assert.Contains("Kept text</textarea>", admin.PostBack("lstComments$ctl01$btEditComment"))
        admin.PostBack("cmdAddComment", "txtComment", "Edited")
        Assert.Equal("Edited", CommentsController.GetComment(kept).Comment)

        admin.PostBack("lstComments$ctl01$btEditComment")
        ' Delete in edit mode removes the comment being edited, leaving one.
        Assert.Contains("1 Comment(s)", admin.PostBack("cmdDeleteComment"))
        Assert.Null(CommentsController.GetComment(kept))

        ' The comment under edit is deleted outside the page, so saving it shows the module error
        ' box.
        admin.PostBack("lstComments$ctl00$btEditComment")
        CommentsController.DeleteComment(pending)
        Assert.Contains("NormalRed", admin.PostBack("cmdAddComment", "txtComment", "Edited meanwhile"))
    End Sub

    <Fact>
    Public Sub AVisitorWhoMayNotCommentSignsInFirst()
        ' Only registered users may add here, so an anonymous visitor gets the sign-in button
        ' instead of the add button.
        Dim id As Integer = Portal.NewModule("Registered Users", Sub(s)
                                                                     End Sub)
        Dim browser As New Browser(id)
        Assert.DoesNotContain("cmdAddComment", browser.Open(Url(id)))

        browser.PostBack("cmdLogin")
        ' The sign-in button leads to the login page with the entry kept in the query, and signing
        ' in leads back to the entry.
        Assert.Equal("?mid=" & id & "&ctl=login&EntryId=" & id, browser.Url.Query)
        browser.SignIn("alice")
        Assert.Equal("?mid=" & id & "&EntryId=" & id, browser.Url.Query)
        Assert.Contains("cmdAddComment", browser.Html)
        Assert.DoesNotContain("cmdLogin", browser.Html)
    End Sub

    <Fact>
    Public Sub GravatarsAndTheirPreviewFollowTheSettings()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s)
                                                              s.ShowGravatars = True
                                                              s.GravatarImageWidth = "80"
                                                              s.GravatarRating = "PG"
                                                              s.GravatarDefaultImageUrl = "custom"
                                                              s.GravatarCustomUrl = "http://img.example/me.png"
                                                          End Sub)
        Dim browser As New Browser(id)
        browser.SignIn("alice")
        Dim html As String = browser.Open(Url(id))
        ' Rating and the custom default image follow the width in the query, with the image URL
        ' encoded. The preview script hashes the email box as it is typed.
        Assert.Contains("http://www.gravatar.com/avatar/" & Hash("alice@example.com") & "?s=80&amp;r=PG&amp;d=http%3a%2f%2fimg.example%2fme.png", html)
        Assert.Contains("hex_md5(ctr" & id & "_txtEmail.value)", html)

        ' Runs the served MD5.js from standard input in a fresh node context and prints its
        ' hex_md5 of the address, which must equal the .NET hash.
        Dim node As New ProcessStartInfo("node", "-e ""const c = {}; require('vm').runInNewContext(require('fs').readFileSync(0, 'utf8'), c); console.log(c.hex_md5('alice@example.com'))""") With
            {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using run As Process = Process.Start(node)
            run.StandardInput.Write(ModuleFile("js/MD5.js"))
            run.StandardInput.Close()
            Assert.Equal(Hash("alice@example.com"), run.StandardOutput.ReadToEnd().Trim())
        End Using
    End Sub

    <Fact>
    Public Sub TheShareToolbarShowsWhenBookmarksAreOn()
        Dim shown As Integer = Portal.NewModule("All Users", Sub(s) s.ShowSocialBookmarks = True)
        Dim hidden As Integer = Portal.NewModule("All Users", Sub(s) s.ShowSocialBookmarks = False)

        ' The share toolbar is set up with the entry's title only where bookmarks are on, and its
        ' script file is served.
        Assert.Contains("initializeShareBadge(""ShareBadgePRO_Toolbar"",""Entry " & shown & """", New Browser(shown).Open(Url(shown)))
        Assert.DoesNotContain("initializeShareBadge", New Browser(hidden).Open(Url(hidden)))
        Assert.Contains("function addBadgeItem", ModuleFile("ShareBadge/js/ShareBadgePro.js"))
    End Sub

    <Fact>
    Public Sub SettingsAreShownSavedAndTheGravatarRowsFollowTheirBox()
        Dim id As Integer = Portal.NewModule("All Users", Sub(s)
                                                              s.ShowGravatars = True
                                                              s.DateFormat = "d MMM yyyy"
                                                              s.GravatarRating = "R"
                                                          End Sub)
        Dim browser As New Browser(id)
        ' The settings page shows the stored date format, the stored rating and the identicon
        ' choice.
        Dim html As String = browser.Open(Portal.Page & "?mid=" & id & "&ctl=Settings")
        Assert.Contains("value=""d MMM yyyy""", html)
        Assert.Matches("value=""R"" checked", html)
        Assert.Contains("images/identicon.png"" align=""middle""/> Identicon", html)

        ' Posting the gravatar box with its field removed unchecks it, and the rows that depend on
        ' it disappear.
        Assert.DoesNotContain("trGravatarRating", browser.PostBack("chkShowGravatars", "chkShowGravatars", Nothing))
        ' The date format is saved trimmed and captcha is turned on. Saving leads back to the
        ' module page.
        browser.PostBack("cmdUpdate", "txtDateFormat", " yyyy ", "chkUseCaptcha", "on")
        Assert.Equal("?mid=" & id, browser.Url.Query)
        Dim saved As New ModuleSettings(id)
        ' Gravatars are saved as off, because the box stayed unchecked in the form that the update
        ' posted.
        Assert.Equal(New Object() {"yyyy", "R", True, False}, New Object() {saved.DateFormat, saved.GravatarRating, saved.UseCaptcha, saved.ShowGravatars})
        Assert.Contains("value=""yyyy""", browser.Open(Portal.Page & "?mid=" & id & "&ctl=Settings"))
    End Sub

End Class
