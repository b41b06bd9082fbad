' Stand-in for DotNetNuke's input filter and module permission check (the host portal is not rebuilt).
Imports System.Collections.Specialized
Imports System.Text.RegularExpressions

Namespace DotNetNuke.Security
    Public Class PortalSecurity
        <Flags()> Public Enum FilterFlag
            NoMarkup = 2
            NoScripting = 4
        End Enum

        ''' <summary>NoScripting drops scripts, event attributes and javascript: links; NoMarkup then HTML-encodes what is left.</summary>
        Public Function InputFilter(ByVal UserInput As String, ByVal FilterType As FilterFlag) As String
            If (FilterType And FilterFlag.NoScripting) <> 0 Then
                UserInput = Regex.Replace(UserInput, "<script[^>]*>.*?</script\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                UserInput = Regex.Replace(UserInput, "\s+on\w+\s*=\s*(""[^""]*""|'[^']*'|[^\s>]*)", "", RegexOptions.IgnoreCase)
                UserInput = Regex.Replace(UserInput, "javascript\s*:", "", RegexOptions.IgnoreCase)
            End If
            If (FilterType And FilterFlag.NoMarkup) <> 0 Then UserInput = HttpUtility.HtmlEncode(UserInput)
            Return UserInput
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Security.Permissions
    Public Class ModulePermissionController
        ''' <summary>True when one of the roles holding the permission is the current user's.</summary>
        Public Shared Function HasModulePermission(ByVal objModulePermissions As NameValueCollection, ByVal permissionKey As String) As Boolean
            Dim objUser As Entities.Users.UserInfo = Entities.Users.UserController.GetCurrentUserInfo()
            For Each role As String In If(objModulePermissions.GetValues(permissionKey), New String() {})
                If role = "All Users" OrElse (role = "Registered Users" And objUser.UserID > -1) OrElse
                   (role = "Unauthenticated Users" And objUser.UserID = -1) OrElse Array.IndexOf(objUser.Roles, role) > -1 Then Return True
            Next
            Return False
        End Function
    End Class
End Namespace
