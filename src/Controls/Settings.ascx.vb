' Settings editor for a DotNetNuke module. On the first request it copies each stored value from a
' ModuleSettings object for the current ModuleId into checkboxes, text boxes and radio lists. On
' save it copies the controls back, persists them and redirects to the page. The default-image
' radio items get their display text rebuilt as an inline image plus a localized label. Toggling
' the gravatar checkbox shows or hides the gravatar option rows, and both load and save send
' exceptions to ProcessModuleLoadException.
#Region " Namespaces "
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Services.Localization.Localization
Imports System.Web.UI.WebControls
#End Region

Namespace Controls
Partial Class Settings
    Inherits Entities.Modules.ModuleSettingsBase


#Region " Base Method Implementations "

    ''' <summary>
    ''' LoadSettings loads the settings from the Database and displays them
    ''' </summary>
    Public Overrides Sub LoadSettings()
        Try
            'Only Load Settings once on Page Load
            If Not (Page.IsPostBack) Then
                ' get settings from Database
                Dim objModuleSettings As New ModuleSettings(ModuleId)

                ' Each stored value is mapped to exactly one control, and UpdateSettings writes
                ' the same properties back, so a new setting needs an entry in both places.
                With objModuleSettings
                    chkAllowCommentAnchors.Checked = .AllowCommentAnchors
                    chkAllowCommentFormatting.Checked = .AllowCommentFormatting
                    chkAllowCommentImages.Checked = .AllowCommentImages
                    txtDateFormat.Text = .DateFormat
                    chkEmailNotification.Checked = .EmailNotification
                    txtEntryTypeList.Text = .EntryTypes
                    txtGravatarDefaultImageCustomURL.Text = .GravatarCustomUrl
                    Dim selectedRating As String = .GravatarRating
                    Dim selectedImage As String = .GravatarDefaultImageUrl
                    ' FindByValue returns Nothing when the stored value matches no item, and
                    ' IndexOf then yields -1, which clears the selection instead of throwing. For
                    ' example, a rating that is not in the list leaves no radio button selected.
                    rblGravatarRating.SelectedIndex = rblGravatarRating.Items.IndexOf(rblGravatarRating.Items.FindByValue(selectedRating))
                    rblDefaultImage.SelectedIndex = rblDefaultImage.Items.IndexOf(rblDefaultImage.Items.FindByValue(selectedImage))
                    txtGravatarImageWidth.Text = .GravatarImageWidth
                    chkMustApproveAnonymous.Checked = .MustApproveAnonymous
                    chkMustApproveComments.Checked = .MustApproveComments
                    chkShowCommentTitle.Checked = .ShowCommentTitle
                    chkShowGravatars.Checked = .ShowGravatars
                    chkEnableBookmarks.Checked = .ShowSocialBookmarks
                    chkShowWebsite.Checked = .ShowWebsite
                    chkUseCaptcha.Checked = .UseCaptcha
                    chkVersionSpecific.Checked = .VersionSpecific
                End With

                ' The radio item texts are rewritten with an image tag from ControlPath plus a
                ' resource string. Values are compared exactly, so an item whose value matches
                ' none of the five cases keeps the text it already had.
                For Each item As ListItem In rblDefaultImage.Items
                    If item.Value = "" Then
                        item.Text = "<img src=""" & ControlPath & "images/grayman.png"" align=""middle""/> " & GetString("liGrayMan.Text", LocalResourceFile)
                    End If
                    If item.Value = "identicon" Then
                        item.Text = "<img src=""" & ControlPath & "images/identicon.png"" align=""middle""/> " & GetString("liIdenticon.Text", LocalResourceFile)
                    End If
                    If item.Value = "wavatar" Then
                        item.Text = "<img src=""" & ControlPath & "images/wavatar.png"" align=""middle""/> " & GetString("liWavatar.Text", LocalResourceFile)
                    End If
                    If item.Value = "monsterid" Then
                        item.Text = "<img src=""" & ControlPath & "images/monsterid.png"" align=""middle""/> " & GetString("liMonsterID.Text", LocalResourceFile)
                    End If
                    If item.Value = "custom" Then
                        item.Text = "<img src=""" & ControlPath & "images/yourimagehere.png"" align=""middle""/> " & GetString("liCustom.Text", LocalResourceFile)
                    End If
                Next

            End If

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    ''' <summary>
    ''' UpdateSettings saves the modified settings to the Database
    ''' </summary>
    Public Overrides Sub UpdateSettings()
        Try
            ' A new ModuleSettings is built for the same module and then overwritten property by
            ' property with the control values. Text fields are trimmed before they are stored.
            Dim objModuleSettings As New ModuleSettings(ModuleId)
            With objModuleSettings
                .AllowCommentAnchors = chkAllowCommentAnchors.Checked
                .AllowCommentFormatting = chkAllowCommentFormatting.Checked
                .AllowCommentImages = chkAllowCommentImages.Checked
                .DateFormat = txtDateFormat.Text.Trim
                .EmailNotification = chkEmailNotification.Checked
                .EntryTypes = txtEntryTypeList.Text.Trim
                .GravatarCustomUrl = txtGravatarDefaultImageCustomURL.Text.Trim
                .GravatarRating = rblGravatarRating.SelectedValue
                .GravatarDefaultImageUrl = rblDefaultImage.SelectedValue
                .GravatarImageWidth = txtGravatarImageWidth.Text.Trim
                .MustApproveAnonymous = chkMustApproveAnonymous.Checked
                .MustApproveComments = chkMustApproveComments.Checked
                .ShowCommentTitle = chkShowCommentTitle.Checked
                .ShowGravatars = chkShowGravatars.Checked
                .ShowSocialBookmarks = chkEnableBookmarks.Checked
                .ShowWebsite = chkShowWebsite.Checked
                .UseCaptcha = chkUseCaptcha.Checked
                .VersionSpecific = chkVersionSpecific.Checked
                ' Persists the values. It has to run after all the assignments above, or later
                ' assignments would not be saved.
                .UpdateSettings()
            End With

            ' Sends the browser back to the module's page through NavigateURL, with the response
            ' ended, so the page reloads with the saved values.
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

    Private Sub chkShowGravatars_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowGravatars.CheckedChanged
        ' The four gravatar rows follow the checkbox state. This handler runs only when the
        ' checkbox raises CheckedChanged, and LoadSettings does not set these rows, so their
        ' visibility on the first request comes from wherever they were declared.
        trGravatarImageWidth.Visible = chkShowGravatars.Checked
        trGravatarRating.Visible = chkShowGravatars.Checked
        trGravatarDefaultImageUrl.Visible = chkShowGravatars.Checked
        trGravatarDefaultImageCustomURL.Visible = chkShowGravatars.Checked
    End Sub
End Class
End Namespace
