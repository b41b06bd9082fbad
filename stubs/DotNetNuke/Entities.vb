' Stand-in for DotNetNuke's modules, users and portal (the host portal is not rebuilt). Modules,
' their permissions and settings, and users with their roles live in the portal's tables.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Data
Imports DotNetNuke.Data

Namespace DotNetNuke.Entities.Modules
    Public Class ModuleInfo
        Public Property ModuleID As Integer
        ''' <summary>Permission key to the role names holding it.</summary>
        Public ReadOnly Property ModulePermissions As New NameValueCollection
    End Class

    Public Class ModuleController
        Public Function GetModule(ByVal ModuleId As Integer) As ModuleInfo
            Dim objModule As New ModuleInfo With {.ModuleID = ModuleId}
            For Each row As DataRow In Rows("SELECT PermissionKey, RoleName FROM {t}ModulePermissions WHERE ModuleID = @p0", ModuleId).Rows
                objModule.ModulePermissions.Add(CStr(row("PermissionKey")), CStr(row("RoleName")))
            Next
            Return objModule
        End Function

        Public Function GetModuleSettings(ByVal ModuleId As Integer) As Hashtable
            Dim settings As New Hashtable
            For Each row As DataRow In Rows("SELECT SettingName, SettingValue FROM {t}ModuleSettings WHERE ModuleID = @p0", ModuleId).Rows
                settings(row("SettingName")) = row("SettingValue")
            Next
            Return settings
        End Function

        Public Sub UpdateModuleSetting(ByVal ModuleId As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            Rows("REPLACE INTO {t}ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (@p0, @p1, @p2)", ModuleId, SettingName, SettingValue)
        End Sub
    End Class

    ''' <summary>A module's control in the portal page; the page sets ModuleConfiguration before adding it.</summary>
    Public Class PortalModuleBase
        Inherits System.Web.UI.UserControl

        Public Property ModuleConfiguration As ModuleInfo

        Public ReadOnly Property ModuleId As Integer
            Get
                Return ModuleConfiguration.ModuleID
            End Get
        End Property

        Public ReadOnly Property UserInfo As Users.UserInfo
            Get
                Return Users.UserController.GetCurrentUserInfo()
            End Get
        End Property

        Public ReadOnly Property UserId As Integer
            Get
                Return UserInfo.UserID
            End Get
        End Property

        Public ReadOnly Property PortalId As Integer
            Get
                ' Always 0 in this stub, whereas DotNetNuke returns the current portal's ID from
                ' its portal settings.
                Return 0
            End Get
        End Property

        Public ReadOnly Property PortalSettings As New Portals.PortalSettings

        Public ReadOnly Property PortalAlias As Portals.PortalAliasInfo
            Get
                Return New Portals.PortalAliasInfo With {.HTTPAlias = Request.Url.Authority}
            End Get
        End Property

        Public ReadOnly Property ControlPath As String
            Get
                Return TemplateSourceDirectory & "/"
            End Get
        End Property

        Public ReadOnly Property LocalResourceFile As String
            Get
                Return ControlPath & "App_LocalResources/" & IO.Path.GetFileName(AppRelativeVirtualPath)
            End Get
        End Property
    End Class

    Public MustInherit Class ModuleSettingsBase
        Inherits PortalModuleBase
        Public MustOverride Sub LoadSettings()
        Public MustOverride Sub UpdateSettings()
    End Class
End Namespace

Namespace DotNetNuke.Entities.Users
    Public Class UserProfile
        Friend ReadOnly Properties As New Hashtable
        ''' <summary>
        ''' Only Website is ever filled by this stub, so any other property name gives Nothing,
        ''' while DotNetNuke's profile holds every defined profile property.
        ''' </summary>
        Public Function GetPropertyValue(ByVal propName As String) As String
            Return CStr(Properties(propName))
        End Function
    End Class

    Public Class UserInfo
        Public Property UserID As Integer = -1
        Public Property DisplayName As String = ""
        Public Property Email As String = ""
        Public Property Roles As String() = New String() {}
        Public ReadOnly Property Profile As New UserProfile
    End Class

    Public Class UserController
        Private Shared Function GetUserWhere(ByVal condition As String, ByVal value As Object) As UserInfo
            Dim table As DataTable = Rows("SELECT * FROM {t}Users WHERE " & condition & " = @p0", value)
            If table.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = table.Rows(0)
            Dim objUser As New UserInfo With {.UserID = CInt(row("UserID")), .DisplayName = CStr(row("DisplayName")), .Email = CStr(row("Email")), .Roles = CStr(row("Roles")).Split(","c)}
            objUser.Profile.Properties("Website") = If(IsDBNull(row("Website")), Nothing, row("Website"))
            Return objUser
        End Function

        ''' <summary>
        ''' PortalId is ignored in this stub, unlike DotNetNuke, which looks the user up within the
        ''' given portal.
        ''' </summary>
        Public Function GetUser(ByVal PortalId As Integer, ByVal UserId As Integer) As UserInfo
            Return GetUserWhere("UserID", UserId)
        End Function

        Public Shared Function GetUserByName(ByVal Username As String) As UserInfo
            Return GetUserWhere("Username", Username)
        End Function

        ''' <summary>The signed-in user (forms cookie), or an anonymous one with UserID -1; read once a request.</summary>
        Public Shared Function GetCurrentUserInfo() As UserInfo
            Dim context As HttpContext = HttpContext.Current
            If context.Items("UserInfo") Is Nothing Then
                Dim objUser As UserInfo = Nothing
                If context.Request.IsAuthenticated Then objUser = GetUserByName(context.User.Identity.Name)
                context.Items("UserInfo") = If(objUser, New UserInfo)
            End If
            Return CType(context.Items("UserInfo"), UserInfo)
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Portals
    ''' <summary>The portal's e-mail and time zone, from web.config's appSettings.</summary>
    Public Class PortalSettings
        ''' <summary>
        ''' Read from web.config in this stub, whereas DotNetNuke loads the portal's e-mail and time
        ''' zone from the portal's own stored settings.
        ''' </summary>
        Public ReadOnly Property Email As String = ConfigurationManager.AppSettings("PortalEmail")
        Public ReadOnly Property TimeZoneOffset As Integer = CInt(ConfigurationManager.AppSettings("TimeZoneOffset"))
    End Class

    Public Class PortalAliasInfo
        Public Property HTTPAlias As String
    End Class
End Namespace
