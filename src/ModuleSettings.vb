Imports DotNetNuke.Entities.Modules

''' <summary>
''' The comments module's settings, kept as DotNetNuke module settings under their property names.
''' A setting never saved reads as False or an empty string.
''' </summary>
Public Class ModuleSettings

    Private ReadOnly _moduleId As Integer
    ''' <summary>
    ''' Working copy of the module's saved settings, keyed by setting name; property setters change
    ''' only this table, and nothing reaches storage until UpdateSettings runs.
    ''' </summary>
    Private ReadOnly _settings As Hashtable

    Public Sub New(ByVal ModuleId As Integer)
        _moduleId = ModuleId
        ' Settings are read once, here; values saved afterwards through another instance are not
        ' seen by this one.
        _settings = New ModuleController().GetModuleSettings(ModuleId)
    End Sub

    ''' <summary>
    ''' Builds a new instance on each call, so each call reads the stored settings again rather than
    ''' sharing one table.
    ''' </summary>
    Public Shared Function GetModuleSettings(ByVal ModuleId As Integer) As ModuleSettings
        Return New ModuleSettings(ModuleId)
    End Function

    Public Sub UpdateSettings()
        Dim objModules As New ModuleController
        ' Writes back every key in the table, not only changed ones, so settings loaded but never
        ' set are rewritten with their loaded values; a key never saved and never set stays
        ' absent.
        For Each name As String In _settings.Keys
            ' Boolean setters store Value.ToString, which is "True" or "False", so CStr here
            ' writes exactly the text the getters compare with.
            objModules.UpdateModuleSetting(_moduleId, name, CStr(_settings(name)))
        Next
    End Sub

    Private Function GetText(ByVal name As String) As String
        ' CStr of a missing key gives Nothing, which If turns into an empty string; a Boolean
        ' getter then compares with "True", so a missing setting, "False" or even "true" all read
        ' as False.
        Return If(CStr(_settings(name)), "")
    End Function

    ''' <summary>
    ''' The entry types that take comments; an entry type is taken when it starts with one of them,
    ''' so an empty list takes every type.
    ''' </summary>
    Public ReadOnly Property EntryTypeList() As String()
        Get
            ' Split does no trimming: an EntryTypes of "Document, Link" gives "Document" and "
            ' Link" with a leading space, and that space becomes part of what an entry type must
            ' start with.
            Return EntryTypes.Split(","c)
        End Get
    End Property

    ''' <summary>
    ''' Every Boolean property works the same way under its own key: the setter stores the text of
    ''' the value in the table, and the getter is True only for the exact text "True".
    ''' </summary>
    Public Property AllowCommentAnchors() As Boolean
        Get
            Return GetText("AllowCommentAnchors") = "True"
        End Get
        Set(ByVal Value As Boolean)
            ' Changes only the in-memory table; UpdateSettings must be called to save it.
            _settings("AllowCommentAnchors") = Value.ToString
        End Set
    End Property

    Public Property AllowCommentFormatting() As Boolean
        Get
            Return GetText("AllowCommentFormatting") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("AllowCommentFormatting") = Value.ToString
        End Set
    End Property

    Public Property AllowCommentImages() As Boolean
        Get
            Return GetText("AllowCommentImages") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("AllowCommentImages") = Value.ToString
        End Set
    End Property

    Public Property EmailNotification() As Boolean
        Get
            Return GetText("EmailNotification") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("EmailNotification") = Value.ToString
        End Set
    End Property

    Public Property MustApproveAnonymous() As Boolean
        Get
            Return GetText("MustApproveAnonymous") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("MustApproveAnonymous") = Value.ToString
        End Set
    End Property

    Public Property MustApproveComments() As Boolean
        Get
            Return GetText("MustApproveComments") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("MustApproveComments") = Value.ToString
        End Set
    End Property

    Public Property ShowCommentTitle() As Boolean
        Get
            Return GetText("ShowCommentTitle") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("ShowCommentTitle") = Value.ToString
        End Set
    End Property

    Public Property ShowGravatars() As Boolean
        Get
            Return GetText("ShowGravatars") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("ShowGravatars") = Value.ToString
        End Set
    End Property

    Public Property ShowSocialBookmarks() As Boolean
        Get
            Return GetText("ShowSocialBookmarks") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("ShowSocialBookmarks") = Value.ToString
        End Set
    End Property

    Public Property ShowWebsite() As Boolean
        Get
            Return GetText("ShowWebsite") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("ShowWebsite") = Value.ToString
        End Set
    End Property

    Public Property UseCaptcha() As Boolean
        Get
            Return GetText("UseCaptcha") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("UseCaptcha") = Value.ToString
        End Set
    End Property

    Public Property VersionSpecific() As Boolean
        Get
            Return GetText("VersionSpecific") = "True"
        End Get
        Set(ByVal Value As Boolean)
            _settings("VersionSpecific") = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Text settings come back exactly as saved, with no check of their form, or as an empty string
    ''' when never saved.
    ''' </summary>
    Public Property DateFormat() As String
        Get
            Return GetText("DateFormat")
        End Get
        Set(ByVal Value As String)
            _settings("DateFormat") = Value
        End Set
    End Property

    ''' <summary>
    ''' EntryTypeList splits this text again on every read, so a new EntryTypes shows in the list at
    ''' once, before UpdateSettings.
    ''' </summary>
    Public Property EntryTypes() As String
        Get
            Return GetText("EntryTypes")
        End Get
        Set(ByVal Value As String)
            _settings("EntryTypes") = Value
        End Set
    End Property

    Public Property GravatarCustomUrl() As String
        Get
            Return GetText("GravatarCustomUrl")
        End Get
        Set(ByVal Value As String)
            _settings("GravatarCustomUrl") = Value
        End Set
    End Property

    Public Property GravatarRating() As String
        Get
            Return GetText("GravatarRating")
        End Get
        Set(ByVal Value As String)
            _settings("GravatarRating") = Value
        End Set
    End Property

    Public Property GravatarDefaultImageUrl() As String
        Get
            Return GetText("GravatarDefaultImageUrl")
        End Get
        Set(ByVal Value As String)
            _settings("GravatarDefaultImageUrl") = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as text, not a number; an unsaved width reads as an empty string, so a caller
    ''' converting it must handle that.
    ''' </summary>
    Public Property GravatarImageWidth() As String
        Get
            Return GetText("GravatarImageWidth")
        End Get
        Set(ByVal Value As String)
            _settings("GravatarImageWidth") = Value
        End Set
    End Property

End Class
