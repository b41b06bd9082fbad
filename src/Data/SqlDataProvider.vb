' Provides SQL Server access to the comment data through stored procedures. The constructor reads
' the default data provider's attributes once, and each data method then builds the procedure name
' from DatabaseOwner, ObjectQualifier and a fixed "DMX_Comments_" name. Each method hands its
' values to SqlHelper. Optional arguments go through GetNull first, so the database receives
' DBNull in place of the framework's null markers.
Imports System
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Framework.Providers

Namespace Data
    Public Class SqlDataProvider
        Inherits DataProvider

#Region " Private Members "

        Private Const ProviderType As String = "data"

        ''' <summary>
        ''' This initializer runs before the constructor body, so the configuration is already
        ''' loaded when New looks up the default provider.
        ''' </summary>
        Private _providerConfiguration As ProviderConfiguration = ProviderConfiguration.GetProviderConfiguration(ProviderType)
        Private _connectionString As String
        Private _providerPath As String
        Private _objectQualifier As String
        Private _databaseOwner As String

#End Region

#Region " Constructors "

        Public Sub New()

            ' Read the configuration specific information for this provider
            Dim objProvider As Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Provider)

            ' Read the attributes for this provider

            'Get Connection string from web.config
            _connectionString = Config.GetConnectionString()

            ' Get Provider path from web.config
            _providerPath = objProvider.Attributes("providerPath")

            ' Get Object qualifier from web.config
            _objectQualifier = objProvider.Attributes("objectQualifier")
            ' Adds a trailing underscore so that "dnn" becomes "dnn_", which yields
            ' "dnn_DMX_Comments_GetComment". An empty qualifier stays empty, so procedure names
            ' get no prefix.
            If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
                _objectQualifier += "_"
            End If

            ' Get database owner from web.config
            _databaseOwner = objProvider.Attributes("databaseOwner")
            ' Adds a trailing dot so that "dbo" becomes "dbo.", which yields names such as
            ' "dbo.dnn_DMX_Comments_GetComment". An empty owner adds nothing.
            If _databaseOwner <> "" And _databaseOwner.EndsWith(".") = False Then
                _databaseOwner += "."
            End If

        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
        End Property

        Public ReadOnly Property ProviderPath() As String
            Get
                Return _providerPath
            End Get
        End Property

        Public ReadOnly Property ObjectQualifier() As String
            Get
                Return _objectQualifier
            End Get
        End Property

        Public ReadOnly Property DatabaseOwner() As String
            Get
                Return _databaseOwner
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns DBNull.Value when Field holds the framework's null marker for its type, and
        ''' returns Field itself otherwise.
        ''' </summary>
        Public Overrides Function GetNull(ByVal Field As Object) As Object
            Return DotNetNuke.Common.Utilities.Null.GetNull(Field, DBNull.Value)
        End Function

        Public Overrides Function GetComment(ByVal CommentID As Integer) As IDataReader
            ' SqlHelper discovers the procedure's parameters and assigns the supplied values by
            ' position. The values must therefore follow the procedure's declared parameter order
            ' in this method and in every method below.
            Return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_GetComment", CommentID)
        End Function

        Public Overrides Function AddComment(ByVal AddedDate As Date, ByVal Approved As Boolean, ByVal Author As String, ByVal Comment As String, ByVal Email As String, ByVal EntryId As Integer, ByVal Title As String, ByVal UserId As Integer, ByVal Version As Integer, ByVal Website As String) As Integer
            ' AddedDate, Comment, EntryId and Title are sent exactly as given, while the other
            ' values can become DBNull. The first column of the first row returned is converted to
            ' Integer.
            Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_AddComment", AddedDate, GetNull(Approved), GetNull(Author), Comment, GetNull(Email), EntryId, Title, GetNull(UserId), GetNull(Version), GetNull(Website)), Integer)
        End Function

        Public Overrides Sub UpdateComment(ByVal CommentID As Integer, ByVal AddedDate As Date, ByVal Approved As Boolean, ByVal Author As String, ByVal Comment As String, ByVal Email As String, ByVal EntryId As Integer, ByVal Title As String, ByVal UserId As Integer, ByVal Version As Integer, ByVal Website As String)
            ' Takes the same argument order as AddComment, with CommentID first to identify the
            ' row to change.
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_UpdateComment", CommentID, AddedDate, GetNull(Approved), GetNull(Author), Comment, GetNull(Email), EntryId, Title, GetNull(UserId), GetNull(Version), GetNull(Website))
        End Sub

        Public Overrides Sub DeleteComment(ByVal CommentID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_DeleteComment", CommentID)
        End Sub

        Public Overrides Function GetCommentCount(ByVal EntryId As Integer, ByVal Version As Integer) As Integer
            ' Casts the scalar result to Integer. This counts comments for one entry at one
            ' Version.
            Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_GetCommentCount", EntryId, Version), Integer)
        End Function

        Public Overrides Function GetCommentsByEntry(ByVal EntryId As Integer, ByVal UserId As Integer, ByVal IncludeUnapproved As Boolean) As IDataReader
            ' Filters by entry and UserId instead of Version. IncludeUnapproved is passed through
            ' for the procedure to apply.
            Return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_GetCommentsByEntry", EntryId, UserId, IncludeUnapproved)
        End Function

        Public Overrides Function GetCommentsByEntryAndVersion(ByVal EntryId As Integer, ByVal Version As Integer, ByVal IncludeUnapproved As Boolean) As IDataReader
            ' Same as GetCommentsByEntry, but narrows by Version in place of UserId.
            Return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner & ObjectQualifier & "DMX_Comments_GetCommentsByEntryAndVersion", EntryId, Version, IncludeUnapproved)
        End Function

#End Region

    End Class
End Namespace
