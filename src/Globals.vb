Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Date and HTML formatting for comments.
''' </summary>
Public Module Globals

    Private ReadOnly FormattingTags As String() = {"b", "strong", "i", "em", "u", "strike", "blockquote", "code", "pre"}

    ''' <summary>
    ''' Formats the date in the culture; the time zone offset in minutes is added, or taken off
    ''' when ToUniversal.
    ''' </summary>
    Public Function FormatDate(ByVal DateValue As Date, ByVal CultureName As String, ByVal Format As String, ByVal TimeZoneOffset As Integer, ByVal ToUniversal As Boolean) As String
        If ToUniversal Then TimeZoneOffset = -TimeZoneOffset
        Return DateValue.AddMinutes(TimeZoneOffset).ToString(Format, New CultureInfo(CultureName))
    End Function

    ''' <summary>
    ''' Drops every tag but anchors, images and formatting tags where each is allowed.
    ''' </summary>
    Public Function CleanCommentHtml(ByVal Text As String, ByVal AllowAnchors As Boolean, ByVal AllowImages As Boolean, ByVal AllowFormatting As Boolean) As String
        Return Regex.Replace(Text, "</?([a-zA-Z][a-zA-Z0-9]*)[^>]*>", Function(m As Match)
                                                                         Dim tag As String = m.Groups(1).Value.ToLower()
                                                                         If (AllowAnchors And tag = "a") Or (AllowImages And tag = "img") Or (AllowFormatting And Array.IndexOf(FormattingTags, tag) > -1) Then
                                                                             Return m.Value
                                                                         End If
                                                                         Return ""
                                                                     End Function)
    End Function

    ''' <summary>
    ''' Turns line breaks into &lt;br /&gt;.
    ''' </summary>
    Public Function FormatHTML(ByVal Text As String) As String
        Return Regex.Replace(Text, "\r\n|\r|\n", "<br />")
    End Function

    Public Function removeAllHtmltags(ByVal Text As String) As String
        Return Regex.Replace(Text, "<[^>]*>", "")
    End Function

    ''' <summary>
    ''' Puts http:// before a website that starts with no scheme; an empty one stays empty.
    ''' </summary>
    Public Function EnsureBeginningHttp(ByVal Url As String) As String
        If Url <> "" AndAlso Not Regex.IsMatch(Url, "^https?://", RegexOptions.IgnoreCase) Then
            Return "http://" & Url
        End If
        Return Url
    End Function

End Module
