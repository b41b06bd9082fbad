Imports DotNetNuke.Common.Utilities
Imports Welnovel.DNN.Modules.DMX.Comments.Data

''' <summary>
''' Reads and writes comments through the configured data provider.
''' </summary>
Public Class CommentsController

    ''' <summary>
    ''' Returns Nothing when the reader has no row; otherwise a new CommentInfo whose properties are
    ''' filled from the columns of the same names.
    ''' </summary>
    Public Shared Function GetComment(ByVal CommentID As Integer) As CommentInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetComment(CommentID), GetType(CommentInfo)), CommentInfo)
    End Function

    Public Shared Function AddComment(ByVal objComment As CommentInfo) As Integer
        With objComment
            ' CommentID is neither sent nor set on objComment; the provider's integer result is
            ' the only thing returned.
            Return DataProvider.Instance().AddComment(.AddedDate, .Approved, .Author, .Comment, .Email, .EntryId, .Title, .UserId, .Version, .Website)
        End With
    End Function

    Public Shared Sub UpdateComment(ByVal objComment As CommentInfo)
        With objComment
            ' Every stored field is sent with CommentID as the key, so any property left at its
            ' default on objComment overwrites the saved value; UserName is not written.
            DataProvider.Instance().UpdateComment(.CommentID, .AddedDate, .Approved, .Author, .Comment, .Email, .EntryId, .Title, .UserId, .Version, .Website)
        End With
    End Sub

    Public Shared Sub DeleteComment(ByVal CommentID As Integer)
        DataProvider.Instance().DeleteComment(CommentID)
    End Sub

    ''' <summary>
    ''' The entry's approved comments and the user's own pending ones; every pending one when
    ''' IncludeUnapproved.
    ''' </summary>
    Public Shared Function GetCommentsByEntry(ByVal EntryId As Integer, ByVal UserId As Integer, ByVal IncludeUnapproved As Boolean) As ArrayList
        ' Filtering by approval and user is left to the provider; an entry with no matching
        ' comments gives an empty list, not Nothing.
        Return CBO.FillCollection(DataProvider.Instance().GetCommentsByEntry(EntryId, UserId, IncludeUnapproved), GetType(CommentInfo))
    End Function

    Public Shared Function GetCommentsByEntryAndVersion(ByVal EntryId As Integer, ByVal Version As Integer, ByVal IncludeUnapproved As Boolean) As ArrayList
        ' Narrows to one version of the entry and takes no user ID, unlike GetCommentsByEntry.
        Return CBO.FillCollection(DataProvider.Instance().GetCommentsByEntryAndVersion(EntryId, Version, IncludeUnapproved), GetType(CommentInfo))
    End Function

End Class
