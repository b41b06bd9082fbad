' Stand-in for DotNetNuke's common members (the host portal is not rebuilt): the portal's URLs,
' the null values, object filling from data readers and the connection string.
Imports System.Configuration
Imports System.Data
Imports System.Reflection

Namespace DotNetNuke.Common
    Public Module Globals
        ''' <summary>The portal page showing the current module.</summary>
        Public Function NavigateURL() As String
            Dim request As HttpRequest = HttpContext.Current.Request
            Return request.Path & "?mid=" & request.QueryString("mid")
        End Function

        ''' <summary>The portal page showing the control ctl of the current module, with the given parameters.</summary>
        Public Function NavigateURL(ByVal ctl As String, ByVal additionalParameters As String()) As String
            Return NavigateURL() & "&ctl=" & ctl & String.Concat(Array.ConvertAll(additionalParameters, Function(p) "&" & p))
        End Function
    End Module
End Namespace

Namespace DotNetNuke.Common.Utilities
    Public Class Null
        ''' <summary>The value DotNetNuke treats as null for a type.</summary>
        Friend Shared Function NullValue(ByVal type As Type) As Object
            If type Is GetType(Integer) Then Return -1
            If type Is GetType(String) Then Return ""
            If type Is GetType(Boolean) Then Return False
            If type Is GetType(Date) Then Return Date.MinValue
            Return Nothing
        End Function

        Public Shared Function GetNull(ByVal Field As Object, ByVal DBNull As Object) As Object
            If Field Is Nothing OrElse Field.Equals(NullValue(Field.GetType())) Then Return DBNull
            Return Field
        End Function
    End Class

    Public Class CBO
        Public Shared Function InitializeObject(ByVal objObject As Object, ByVal objType As Type) As Object
            For Each prop As PropertyInfo In objType.GetProperties()
                If prop.CanWrite Then prop.SetValue(objObject, Null.NullValue(prop.PropertyType), Nothing)
            Next
            Return objObject
        End Function

        Public Shared Function FillObject(ByVal dr As IDataReader, ByVal objType As Type) As Object
            Try
                If dr.Read() Then Return FillProperties(dr, objType)
                Return Nothing
            Finally
                dr.Close()
            End Try
        End Function

        Public Shared Function FillCollection(ByVal dr As IDataReader, ByVal objType As Type) As ArrayList
            Dim list As New ArrayList
            Try
                While dr.Read()
                    list.Add(FillProperties(dr, objType))
                End While
            Finally
                dr.Close()
            End Try
            Return list
        End Function

        ' Each column goes to the property of its name; a NULL column leaves the null value.
        Private Shared Function FillProperties(ByVal dr As IDataReader, ByVal objType As Type) As Object
            Dim objObject As Object = InitializeObject(Activator.CreateInstance(objType), objType)
            For i As Integer = 0 To dr.FieldCount - 1
                Dim prop As PropertyInfo = objType.GetProperty(dr.GetName(i), BindingFlags.IgnoreCase Or BindingFlags.Public Or BindingFlags.Instance)
                If prop IsNot Nothing AndAlso prop.CanWrite AndAlso Not IsDBNull(dr(i)) Then
                    prop.SetValue(objObject, Convert.ChangeType(dr(i), prop.PropertyType), Nothing)
                End If
            Next
            Return objObject
        End Function
    End Class

    Public Class Config
        Public Shared Function GetConnectionString() As String
            Return ConfigurationManager.ConnectionStrings("SiteSqlServer").ConnectionString
        End Function
    End Class
End Namespace
