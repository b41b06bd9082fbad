' Stand-in for DotNetNuke's services (the host portal is not rebuilt): resource strings from the
' control's .resx, module errors shown in the control, and mail through System.Net.Mail (web.config
' sends it to a pickup folder, the SMTP server's stand-in).
Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Threading
Imports System.Web.UI
Imports System.Xml

Namespace DotNetNuke.Services.Localization
    Public Class Localization
        ''' <summary>The value of key in ResourceFile & ".resx"; a key with no dot is read as key & ".Text".</summary>
        Public Shared Function GetString(ByVal key As String, ByVal ResourceFile As String) As String
            If key.IndexOf("."c) < 0 Then key &= ".Text"
            ' Each file is parsed once and kept until it changes.
            Dim path As String = HttpContext.Current.Server.MapPath(ResourceFile & ".resx")
            Dim doc As XmlDocument = CType(HttpRuntime.Cache(path), XmlDocument)
            If doc Is Nothing Then
                doc = New XmlDocument
                doc.Load(path)
                HttpRuntime.Cache.Insert(path, doc, New Caching.CacheDependency(path))
            End If
            For Each node As XmlNode In doc.SelectNodes("/root/data")
                If node.Attributes("name").Value = key Then Return node.SelectSingleNode("value").InnerText
            Next
            Return Nothing
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Services.Exceptions
    Public Module Exceptions
        ''' <summary>Shows the error in the control; the abort of Response.Redirect is passed over.</summary>
        Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception)
            If TypeOf exc Is ThreadAbortException Then Return
            ctrl.Controls.Add(New LiteralControl("<div class=""NormalRed"">" & HttpUtility.HtmlEncode(exc.Message) & "</div>"))
        End Sub
    End Module
End Namespace

Namespace DotNetNuke.Services.Mail
    Public Class Mail
        Public Shared Function SendMail(ByVal MailFrom As String, ByVal MailTo As String, ByVal Bcc As String, ByVal Subject As String, ByVal Body As String, ByVal Attachment As String, ByVal BodyType As String, ByVal SMTPServer As String, ByVal SMTPAuthentication As String, ByVal SMTPUsername As String, ByVal SMTPPassword As String) As String
            Using message As New MailMessage(MailFrom, MailTo, Subject, Body) With {.IsBodyHtml = (BodyType = "html")}
                ' Mono's SmtpClient reads no delivery method from web.config, so it is set from there here.
                Dim smtp As SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
                Using client As New SmtpClient With {.DeliveryMethod = smtp.DeliveryMethod, .PickupDirectoryLocation = smtp.SpecifiedPickupDirectory.PickupDirectoryLocation}
                    client.Send(message)
                End Using
            End Using
            Return ""
        End Function
    End Class
End Namespace
