' Stand-in for DotNetNuke's captcha and label controls (the host portal is not rebuilt).
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules

Namespace DotNetNuke.UI.WebControls
    ''' <summary>Shows a random code beside a box; IsValid tells whether the code shown was typed.</summary>
    Public Class CaptchaControl
        Inherits WebControl
        Implements IPostBackDataHandler

        Private _typed As String
        Private _message As String = ""
        Public Property ErrorMessage As String
        Public Property Text As String

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _typed IsNot Nothing AndAlso _typed.Trim() = CStr(ViewState("Code"))
            End Get
        End Property

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            _typed = postCollection(postDataKey)
            Return False
        End Function

        ' The typed code raises no event of its own: IsValid is read by the page's handler.
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        ' The code typed is checked against the one shown before a new one is drawn for this response.
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If _typed IsNot Nothing AndAlso Not IsValid Then _message = ErrorMessage
            ViewState("Code") = New Random().Next(10000, 100000).ToString()
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<span>" & Text & " <b class=""captcha"">" & CStr(ViewState("Code")) & "</b> <input type=""text"" name=""" & UniqueID & """ /> " & _message & "</span>")
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.UI.UserControls
    ''' <summary>Shows the text of its ID & ".Text" in the resources of the module control holding it.</summary>
    Public Class LabelControl
        Inherits UserControl

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim parentControl As Control = Parent
            While Not TypeOf parentControl Is PortalModuleBase
                parentControl = parentControl.Parent
            End While
            writer.Write("<label>" & Services.Localization.Localization.GetString(ID & ".Text", CType(parentControl, PortalModuleBase).LocalResourceFile) & "</label>")
        End Sub
    End Class
End Namespace
