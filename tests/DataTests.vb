Imports Welnovel.DNN.Modules.DMX.Comments.Data

Public Class DataTests

    ''' <summary>
    ''' Every comment built here shares one title, text and timestamp, with empty author, email and
    ''' website, so the tests differ only in entry, version, user and approval.
    ''' </summary>
    Private Shared Function NewComment(ByVal entryId As Integer, ByVal version As Integer, ByVal userId As Integer, ByVal approved As Boolean) As CommentInfo
        Return New CommentInfo With {.EntryId = entryId, .Version = version, .UserId = userId, .Approved = approved, .AddedDate = New Date(2026, 3, 4, 10, 20, 0),
                                     .Title = "Title", .Comment = "Text", .Author = "", .Email = "", .Website = ""}
    End Function

    <Fact>
    Public Sub CommentsAreAddedReadCountedListedUpdatedAndDeleted()
        ' The returned id serves as both module and entry id, and the empty setup keeps the
        ' module's default settings.
        Dim entryId As Integer = Portal.NewModule("All Users", Sub(s)
                                                               End Sub)
        Dim first As CommentInfo = NewComment(entryId, 1, 2, True)
        first.Author = "Ann"
        first.Email = "ann@example.com"
        first.Website = "http://ann.example.com"
        ' The id returned by AddComment is stored back, because every later lookup and the delete
        ' go through it.
        first.CommentID = CommentsController.AddComment(first)
        Dim second As CommentInfo = NewComment(entryId, 1, -1, False)
        second.CommentID = CommentsController.AddComment(second)

        Dim read As CommentInfo = CommentsController.GetComment(first.CommentID)
        Assert.Equal({entryId, 1, 2, True}, New Object() {read.EntryId, read.Version, read.UserId, read.Approved})
        ' The user name is never set on the comment, yet it comes back filled for user 2. The
        ' anonymous comment below (user -1) comes back with an empty one.
        Assert.Equal({"Title", "Text", "Ann", "ann@example.com", "http://ann.example.com", "alice"}, {read.Title, read.Comment, read.Author, read.Email, read.Website, read.UserName})
        Assert.Equal(first.AddedDate, read.AddedDate)
        read = CommentsController.GetComment(second.CommentID)
        Assert.Equal(New Object() {-1, "", "", False, ""}, New Object() {read.UserId, read.Author, read.Email, read.Approved, read.UserName})

        ' The count includes the pending comment. A plain visitor's list (user -1, not moderator)
        ' holds only the approved one, while a moderator's list holds both.
        Assert.Equal(2, DataProvider.Instance().GetCommentCount(entryId, 1))
        Assert.Single(CommentsController.GetCommentsByEntry(entryId, -1, False))
        Assert.Equal(2, CommentsController.GetCommentsByEntryAndVersion(entryId, 1, True).Count)

        second.Comment = "Changed"
        second.Approved = True
        CommentsController.UpdateComment(second)
        Assert.Equal("Changed", CommentsController.GetComment(second.CommentID).Comment)
        ' Once approved, the second comment joins the plain visitor's list.
        Assert.Equal(2, CommentsController.GetCommentsByEntry(entryId, -1, False).Count)

        CommentsController.DeleteComment(first.CommentID)
        Assert.Null(CommentsController.GetComment(first.CommentID))
        Assert.Equal(1, DataProvider.Instance().GetCommentCount(entryId, 1))
    End Sub

    <Fact>
    Public Sub ListsShowPendingCommentsToTheirAuthorAndModeratorsOnly()
        Dim entryId As Integer = Portal.NewModule("All Users", Sub(s)
                                                               End Sub)
        ' User 1 has approved comments on versions 1 and 2, and user 2 has a pending one on
        ' version 2. Ids come back in the order they were added.
        Dim approvedOld As Integer = CommentsController.AddComment(NewComment(entryId, 1, 1, True))
        Dim approvedNew As Integer = CommentsController.AddComment(NewComment(entryId, 2, 1, True))
        Dim pendingOwn As Integer = CommentsController.AddComment(NewComment(entryId, 2, 2, False))
        Dim ids As Func(Of ArrayList, Integer()) = Function(list) list.Cast(Of CommentInfo)().Select(Function(c) c.CommentID).ToArray()

        ' A user sees every approved comment of the entry plus only their own pending ones. The
        ' moderator flag shows all of them, whatever the user id.
        Assert.Equal({approvedOld, approvedNew}, ids(CommentsController.GetCommentsByEntry(entryId, 1, False)))
        Assert.Equal({approvedOld, approvedNew, pendingOwn}, ids(CommentsController.GetCommentsByEntry(entryId, 2, False)))
        Assert.Equal({approvedOld, approvedNew, pendingOwn}, ids(CommentsController.GetCommentsByEntry(entryId, -1, True)))
        ' The version filter keeps only version 2 and applies the same pending rule.
        Assert.Equal({approvedNew}, ids(CommentsController.GetCommentsByEntryAndVersion(entryId, 2, False)))
        Assert.Equal({approvedNew, pendingOwn}, ids(CommentsController.GetCommentsByEntryAndVersion(entryId, 2, True)))
    End Sub

End Class
