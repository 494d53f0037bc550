''' <summary>
''' Plain data holders for operator records with no logic: a page of user rows with paging flags,
''' and separate shapes for creating, editing and password changes.
''' </summary>
Public Class DBModelMstUser
    Public Property UserData() As IQueryable(Of UserData)
    Public Property CurrentPage() As Integer
    Public Property HasPrevPage() As Boolean
    Public Property HasNextPage() As Boolean

End Class

Public Class UserData
    Public Property OPERATOR_ID() As String
    Public Property OPERATOR_NAME() As String
    Public Property DATE_CREATED() As DateTime
    Public Property DISABLED() As Boolean
    Public Property LOCK() As Boolean
End Class

''' <summary>
''' Unlike UserData, holds a password but no creation date or disabled/lock flags.
''' </summary>
Public Class NewUserData
    Public Property OPERATOR_ID() As String
    Public Property OPERATOR_NAME() As String
    Public Property PASSWORD() As String
End Class

''' <summary>
''' Same fields as UserData except DATE_CREATED, and no password.
''' </summary>
Public Class EditUserData
    Public Property OPERATOR_ID() As String
    Public Property OPERATOR_NAME() As String
    Public Property DISABLED() As Boolean
    Public Property LOCK() As Boolean
End Class

Public Class PasswordChangeData
    Public Property OPERATOR_ID() As String
    Public Property PASSWORD() As String
End Class
