Imports System.Net
Imports System.Text.RegularExpressions
Imports MySqlConnector

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The portal the start serves: each test gets a module and an entry of its own (same id), with
''' rows of earlier runs cleared first.
''' </summary>
Friend NotInheritable Class Portal
    Public Const Page As String = "http://127.0.0.1:8080/Default.aspx"
    ''' <summary>
    ''' Ids above 100 belong to tests, and each NewModule takes the next one, so the first is 101.
    ''' </summary>
    Private Shared _lastId As Integer = 100

    ''' <summary>
    ''' Runs once before the class is first used and clears test rows (ids above 100) left by
    ''' earlier runs. Rows at 100 or below stay.
    ''' </summary>
    Shared Sub New()
        Sql("DELETE FROM {t}DMX_Comments WHERE EntryId > 100")
        Sql("DELETE FROM {t}DMX_Entries WHERE EntryId > 100")
        Sql("DELETE FROM {t}ModulePermissions WHERE ModuleID > 100")
        Sql("DELETE FROM {t}ModuleSettings WHERE ModuleID > 100")
    End Sub

    Public Shared Function Sql(ByVal text As String, ParamArray values As Object()) As Object
        Using cn As New MySqlConnection(DotNetNuke.Common.Utilities.Config.GetConnectionString())
            Dim cmd As New MySqlCommand(text.Replace("{t}", "dbo.dnn_"), cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A module whose ADD permission has the given role, and its entry "Entry N" of the type, owned by alice (2).</summary>
    Public Shared Function NewModule(ByVal addRole As String, ByVal configure As Action(Of ModuleSettings), Optional ByVal entryType As String = "Document") As Integer
        _lastId += 1
        ' Gives ADD to the given role and MODERATE to Administrators, which is why the admin
        ' browser moderates every test module.
        Sql("INSERT INTO {t}ModulePermissions VALUES (@p0, 'ADD', @p1), (@p0, 'MODERATE', 'Administrators')", _lastId, addRole)
        ' The last value, 2, makes user 2 the entry's owner, whose address receives the
        ' new-comment mail.
        Sql("INSERT INTO {t}DMX_Entries VALUES (@p0, 1, @p1, @p2, 2)", _lastId, entryType, "Entry " & _lastId)
        Dim settings As New ModuleSettings(_lastId)
        ' The test's changes are applied to the settings before they are saved.
        configure(settings)
        settings.UpdateSettings()
        Return _lastId
    End Function

    Public Shared Function Comments(ByVal entryId As Integer) As ArrayList
        ' Uses user -1 with the moderator flag, so pending comments are included.
        Return CommentsController.GetCommentsByEntry(entryId, -1, True)
    End Function
End Class

''' <summary>
''' A browser on one module's page: keeps its cookies and the last page, and posts the page's form
''' back with its fields as they stand, changed by the given name and value pairs.
''' </summary>
Friend Class Browser
    Private ReadOnly _cookies As New CookieContainer
    Public Property Html As String
    Public Property Url As Uri
    Public Property Prefix As String

    ''' <summary>
    ''' The page names the module's form fields with this prefix: ctr, the module id, then $.
    ''' </summary>
    Public Sub New(ByVal moduleId As Integer)
        Prefix = "ctr" & moduleId & "$"
    End Sub

    Public Function Open(ByVal address As String) As String
        Return Send(New Uri(address), Nothing)
    End Function

    ''' <summary>
    ''' Rebuilds the form as a browser would submit it. Named inputs are kept except buttons and
    ''' unchecked boxes, and a missing value is read as "on".
    ''' </summary>
    Public Function PostBack(ByVal target As String, ParamArray changes As String()) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim name As String = Attribute(input.Value, "name"), type As String = Attribute(input.Value, "type")
            If name Is Nothing OrElse type = "submit" OrElse type = "image" OrElse ((type = "checkbox" Or type = "radio") And Not input.Value.Contains("checked")) Then Continue For
            form(name) = If(Attribute(input.Value, "value"), "on")
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' HTML drops the line break right after <textarea> from its value, so it is trimmed
            ' before decoding.
            form(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value.TrimStart(ControlChars.Cr, ControlChars.Lf))
        Next
        ' An empty target stays empty, for forms whose button is posted as a field instead (see
        ' SignIn).
        form("__EVENTTARGET") = If(target = "", "", Prefix & target)
        For i As Integer = 0 To changes.Length - 1 Step 2
            form(Prefix & changes(i)) = changes(i + 1)
            ' A Nothing value removes the field, which is how a checkbox is unchecked.
            If changes(i + 1) Is Nothing Then form.Remove(Prefix & changes(i))
        Next
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(New Uri(Url, action), String.Join("&", form.Select(Function(f) f.Key & "=" & WebUtility.UrlEncode(f.Value))))
    End Function

    ''' <summary>Signs in on the sign-in page, opening it first unless it is the page shown.</summary>
    Public Sub SignIn(ByVal username As String)
        ' The login page is opened only when it is not already shown, so a redirect there from
        ' cmdLogin keeps its return query.
        If Url Is Nothing OrElse Not Url.Query.Contains("ctl=login") Then Open(Portal.Page & "?mid=1&ctl=login")
        Dim modulePrefix As String = Prefix
        ' The login page's fields carry no module prefix, so the prefix is cleared and then
        ' restored.
        Prefix = ""
        PostBack("", "txtUsername", username, "cmdLogin", "Login")
        Prefix = modulePrefix
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Matches only double-quoted attributes preceded by whitespace. The value is HTML-decoded,
        ' and Nothing is returned when the attribute is absent.
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Private Function Send(ByVal address As Uri, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        ' The shared container keeps the session and sign-in cookies across requests.
        request.CookieContainer = _cookies
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New IO.StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Using response As WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
            ' ResponseUri gives the address after any redirect, which the tests check through
            ' Url.Query. Html keeps the page for the next PostBack.
            Url = response.ResponseUri
            Html = reader.ReadToEnd()
        End Using
        Return Html
    End Function
End Class
