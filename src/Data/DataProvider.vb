Imports System.Data

Namespace Data
    ''' <summary>
    ''' The comments module's data access; Instance() gives the SQL Server provider.
    ''' </summary>
    Public MustInherit Class DataProvider

        ''' <summary>
        ''' Shared by all callers; built on the first Instance call and reused after that.
        ''' </summary>
        Private Shared _provider As DataProvider

        Public Shared Function Instance() As DataProvider
            If _provider Is Nothing Then
                ' The concrete provider is fixed in code here rather than chosen from
                ' configuration.
                _provider = New SqlDataProvider()
            End If
            Return _provider
        End Function

        Public MustOverride Function GetNull(ByVal Field As Object) As Object
        Public MustOverride Function GetComment(ByVal CommentID As Integer) As IDataReader
        ''' <summary>
        ''' Parameters run in alphabetical order, not CommentInfo's order; CommentsController passes
        ''' them by position, so a new field must go in the same place here, in UpdateComment and in
        ''' both calls there.
        ''' </summary>
        Public MustOverride Function AddComment(ByVal AddedDate As Date, ByVal Approved As Boolean, ByVal Author As String, ByVal Comment As String, ByVal Email As String, ByVal EntryId As Integer, ByVal Title As String, ByVal UserId As Integer, ByVal Version As Integer, ByVal Website As String) As Integer
        Public MustOverride Sub UpdateComment(ByVal CommentID As Integer, ByVal AddedDate As Date, ByVal Approved As Boolean, ByVal Author As String, ByVal Comment As String, ByVal Email As String, ByVal EntryId As Integer, ByVal Title As String, ByVal UserId As Integer, ByVal Version As Integer, ByVal Website As String)
        Public MustOverride Sub DeleteComment(ByVal CommentID As Integer)
        Public MustOverride Function GetCommentCount(ByVal EntryId As Integer, ByVal Version As Integer) As Integer
        ''' <summary>
        ''' Reader-returning methods leave closing to the caller; CommentsController hands each
        ''' reader to CBO, which reads it to the end and closes it.
        ''' </summary>
        Public MustOverride Function GetCommentsByEntry(ByVal EntryId As Integer, ByVal UserId As Integer, ByVal IncludeUnapproved As Boolean) As IDataReader
        Public MustOverride Function GetCommentsByEntryAndVersion(ByVal EntryId As Integer, ByVal Version As Integer, ByVal IncludeUnapproved As Boolean) As IDataReader

    End Class
End Namespace
