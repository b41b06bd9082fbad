' Stand-in for DotNetNuke's portal page (the host portal is not rebuilt). Default.aspx?mid=M shows
' module M's view control (web.config's ViewControl), &ctl=Settings its settings control with an
' Update button, &ctl=login a sign-in by user name that returns to the page with its parameters.
Imports System.Configuration
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules

Namespace DotNetNuke.Framework
    Public Class DefaultPage
        Inherits System.Web.UI.Page

        Protected ContentPane As PlaceHolder
        Private _settingsControl As ModuleSettingsBase

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            If LCase(Request.QueryString("ctl")) = "login" Then
                AddLogin()
                Return
            End If
            Dim controlKey As String = If(LCase(Request.QueryString("ctl")) = "settings", "SettingsControl", "ViewControl")
            Dim objControl As PortalModuleBase = CType(LoadControl(ConfigurationManager.AppSettings(controlKey)), PortalModuleBase)
            objControl.ID = "ctr" & Request.QueryString("mid")
            objControl.ModuleConfiguration = New ModuleController().GetModule(Integer.Parse(Request.QueryString("mid")))
            ContentPane.Controls.Add(objControl)
            _settingsControl = TryCast(objControl, ModuleSettingsBase)
            If _settingsControl IsNot Nothing Then
                Dim cmdUpdate As New LinkButton With {.ID = "cmdUpdate", .Text = "Update"}
                AddHandler cmdUpdate.Click, Sub(sender, args) _settingsControl.UpdateSettings()
                objControl.Controls.Add(cmdUpdate)
            End If
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If _settingsControl IsNot Nothing Then _settingsControl.LoadSettings()
        End Sub

        Private Sub AddLogin()
            Dim txtUsername As New TextBox With {.ID = "txtUsername"}
            Dim cmdLogin As New Button With {.ID = "cmdLogin", .Text = "Login"}
            Dim lblMessage As New Label
            AddHandler cmdLogin.Click, Sub(sender, args)
                                           If Entities.Users.UserController.GetUserByName(txtUsername.Text) Is Nothing Then
                                               lblMessage.Text = " Unknown user."
                                               Return
                                           End If
                                           ' Signs in on the user name alone with no password,
                                           ' unlike DotNetNuke's login, which checks the user's
                                           ' credentials before setting the cookie.
                                           FormsAuthentication.SetAuthCookie(txtUsername.Text, False)
                                           Dim url As String = Common.NavigateURL()
                                           For Each key As String In Request.QueryString.AllKeys
                                               If key <> "mid" And key <> "ctl" Then url &= "&" & key & "=" & HttpUtility.UrlEncode(Request.QueryString(key))
                                           Next
                                           Response.Redirect(url, True)
                                       End Sub
            ContentPane.Controls.Add(New Label With {.Text = "User name: "})
            ContentPane.Controls.Add(txtUsername)
            ContentPane.Controls.Add(cmdLogin)
            ContentPane.Controls.Add(lblMessage)
        End Sub
    End Class
End Namespace
