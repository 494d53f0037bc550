' Two property-only classes hold room data; EditRoom adds an integer SeqID, and otherwise both
' share the same name, comment, building, time and disabled fields.
Option Strict Off

Public Class EditRoom
    Public Property SeqID As Integer

    Public Property RoomName As String

    Public Property Comment As String

    Public Property BuildingID As Integer

    Public Property BuildingName As String

    ''' <summary>
    ''' Times are plain strings, so no format or start-before-end order is checked here.
    ''' </summary>
    Public Property StartTime As String

    Public Property EndTime As String

    Public Property Disabled As Boolean
End Class

Public Class NewRoom
    Public Property RoomName As String

    Public Property Comment As String

    Public Property BuildingID As Integer

    Public Property BuildingName As String

    Public Property StartTime As String

    Public Property EndTime As String

    Public Property Disabled As Boolean
End Class
