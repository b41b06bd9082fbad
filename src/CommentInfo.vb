''' <summary>
''' One comment on a DMX entry. UserName is the portal user's name, read with the comment.
''' </summary>
Public Class CommentInfo
    Public Property CommentID As Integer
    Public Property EntryId As Integer
    Public Property Version As Integer
    Public Property UserId As Integer
    Public Property AddedDate As Date
    Public Property Title As String
    Public Property Comment As String
    Public Property Author As String
    Public Property Email As String
    Public Property Website As String
    Public Property Approved As Boolean
    Public Property UserName As String
End Class
