''' <summary>
''' Answers whether a user holds a permission key by running a SELECT 1 query on UserPermission that
''' must match both the user id and the key.
''' </summary>
Public Class SecurityProcessor
    Inherits ProcessorBase

    Public Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function IsUserAuthorized(userId As Integer, permissionKey As String) As Boolean
        Return Exists("SELECT 1 FROM UserPermission WHERE UserId = @userId AND PermissionKey = @permissionKey", New With {userId, permissionKey})
    End Function

End Class
