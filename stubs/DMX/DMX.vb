' Stand-in for the DMX document module (a host module, not rebuilt): its module base class with
' the entry requested in the query string, read from its entries table, and its page URL.
Imports System.Data
Imports DotNetNuke.Data

Namespace Welnovel.DNN.Modules.DMX.UI
    Public Class EntryInfo
        Public Property EntryId As Integer
        Public Property Version As Integer
        Public Property EntryType As String
        Public Property Title As String
        Public Property Owner As Integer
    End Class

    Public Class QueryInfo
        Private _requestedEntry As EntryInfo

        ''' <summary>The EntryId of the query string, -1 when absent.</summary>
        Public ReadOnly Property EntryId As Integer
            Get
                Dim value As Integer
                If Integer.TryParse(HttpContext.Current.Request.QueryString("EntryId"), value) Then Return value
                Return -1
            End Get
        End Property

        ''' <summary>The requested entry, Nothing when none is requested or it is unknown.</summary>
        Public ReadOnly Property RequestedEntry As EntryInfo
            Get
                If _requestedEntry Is Nothing Then
                    Dim table As DataTable = Rows("SELECT * FROM {t}DMX_Entries WHERE EntryId = @p0", EntryId)
                    If table.Rows.Count = 0 Then Return Nothing
                    Dim row As DataRow = table.Rows(0)
                    _requestedEntry = New EntryInfo With {.EntryId = CInt(row("EntryId")), .Version = CInt(row("Version")), .EntryType = CStr(row("EntryType")), .Title = CStr(row("Title")), .Owner = CInt(row("Owner"))}
                End If
                Return _requestedEntry
            End Get
        End Property
    End Class

    Public Class ModuleBase
        Inherits DotNetNuke.Entities.Modules.PortalModuleBase
        Public ReadOnly Property Query As New QueryInfo
    End Class
End Namespace

Namespace Welnovel.DNN.Modules.DMX.Common
    Public Class Urls
        ''' <summary>The full URL of the portal page, ready for more parameters.</summary>
        Public Shared Function DMXUrlWithSuffix() As String
            Return HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & DotNetNuke.Common.NavigateURL() & "&"
        End Function
    End Class
End Namespace
