' Declares view models passed between controllers and views. They cover wrappers around building,
' room and reservation queries, reservation form input, a room's reservation state for one date,
' and building edit and create forms.
Imports System.Linq

Public Class BuildingInfo
    ''' <summary>
    ''' An IQueryable runs its query only when enumerated, not when assigned here.
    ''' </summary>
    Public Property Building() As IQueryable(Of Building)
End Class

Public Class RoomInfo
    Public Property Room() As IQueryable(Of Room)
End Class

Public Class ReservationInfo
    Public Property Reservation() As IQueryable(Of Reservation)
End Class

Public Class ReservationData
    Public Property Building As Integer
    Public Property Room As Integer
    Public Property Person As String
    ''' <summary>
    ''' The date and both times are held as text rather than DateTime values.
    ''' </summary>
    Public Property ReserveDate As String
    Public Property ReserveStartTime As String
    Public Property ReserveEndTime As String
End Class

Public Class ReservedInfo
    Public Property RoomID As Integer
    Public Property RoomName As String
    Public Property ReserveDate As String
    ''' <summary>
    ''' The initializer gives each instance its own Hashtable, so rooms never share reservation
    ''' state.
    ''' </summary>
    Public Property ReservedState As New Hashtable
    Public Property IsReserved As Boolean
End Class

Public Class EditBuilding
    Public Property SeqID As Integer
    Public Property BuildingName As String
    Public Property Disabled As Boolean
End Class

''' <summary>
''' Has no SeqID, since the database generates the Building key on insert.
''' </summary>
Public Class NewBuilding
    Public Property BuildingName As String
    Public Property Disabled As Boolean
End Class
