''' <summary>
''' Holds an operator's login flag, identity, name, last password change date and two optional
''' last-login timestamps.
''' </summary>
Public Class AccountInfo

    Public Property IsLogin As Boolean
    Public Property OPERATOR_ID As String
    Public Property OPERATOR_NAME As String
    Public Property LAST_PASSWORD_CHANGE As Date

    Public Property LAST_LOGIN_DATE As Nullable(Of DateTime)
    Public Property LAST_LOGIN_DATE2 As Nullable(Of DateTime)

End Class
