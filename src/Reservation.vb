' Maps the dbo.Reservation table for LINQ to SQL with the same setter order: notify, assign,
' notify again, and nothing is raised when the incoming value equals the stored field. SEQ_ID is
' generated by the database, while BUILDING_ID, ROOM_ID and the four string columns are set by
' callers. Because each column is mapped through its Storage field, all of them are filled
' directly when rows are read.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Reservation")> _
Public Class Reservation
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' Shared across all Reservation instances and properties; its empty property name tells
    ''' handlers only that some change is coming.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Zero on a new instance, and it stays zero until the row is inserted and the
    ''' database-generated value is copied back.
    ''' </summary>
    Private _SEQ_ID As Integer

    Private _BUILDING_ID As Integer

    Private _ROOM_ID As Integer

    Private _RESERVE_PERSON As String

    Private _RESERVE_DATE As String

    Private _RESERVE_START_TIME As String

    Private _RESERVE_END_TIME As String

    ''' <summary>
    ''' IsDbGenerated keeps SEQ_ID out of inserts, and AutoSync.OnInsert reads the identity value
    ''' back into _SEQ_ID afterwards. A value a caller assigns before insertion is therefore not
    ''' stored.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_SEQ_ID", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property SEQ_ID() As Integer
        Get
            Return Me._SEQ_ID
        End Get
        Set(ByVal value As Integer)
            If ((Me._SEQ_ID = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._SEQ_ID = value
                Me.SendPropertyChanged("SEQ_ID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' BUILDING_ID and ROOM_ID are plain integers with no association attribute, so nothing in this
    ''' class checks that they refer to existing rows.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_BUILDING_ID", DbType:="Int NOT NULL")> _
    Public Property BUILDING_ID() As Integer
        Get
            Return Me._BUILDING_ID
        End Get
        Set(ByVal value As Integer)
            If ((Me._BUILDING_ID = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._BUILDING_ID = value
                Me.SendPropertyChanged("BUILDING_ID")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ROOM_ID", DbType:="Int NOT NULL")> _
    Public Property ROOM_ID() As Integer
        Get
            Return Me._ROOM_ID
        End Get
        Set(ByVal value As Integer)
            If ((Me._ROOM_ID = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._ROOM_ID = value
                Me.SendPropertyChanged("ROOM_ID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The column is NOT NULL and CanBeNull is false, yet the setter accepts Nothing; such a value
    ''' is only refused by the database when changes are submitted.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_RESERVE_PERSON", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)> _
    Public Property RESERVE_PERSON() As String
        Get
            Return Me._RESERVE_PERSON
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._RESERVE_PERSON, value) = false) Then
                Me.SendPropertyChanging
                Me._RESERVE_PERSON = value
                Me.SendPropertyChanged("RESERVE_PERSON")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_RESERVE_DATE", DbType:="VarChar(8) NOT NULL", CanBeNull:=false)> _
    Public Property RESERVE_DATE() As String
        Get
            Return Me._RESERVE_DATE
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._RESERVE_DATE, value) = false) Then
                Me.SendPropertyChanging
                Me._RESERVE_DATE = value
                Me.SendPropertyChanged("RESERVE_DATE")
            End If
        End Set
    End Property

    ''' <summary>
    ''' RESERVE_START_TIME and RESERVE_END_TIME are four-character text columns. This class neither
    ''' parses them nor checks that one precedes the other, and the guard compares them ordinally,
    ''' so "ab" replacing "AB" still counts as a change.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_RESERVE_START_TIME", DbType:="VarChar(4) NOT NULL", CanBeNull:=false)> _
    Public Property RESERVE_START_TIME() As String
        Get
            Return Me._RESERVE_START_TIME
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._RESERVE_START_TIME, value) = false) Then
                Me.SendPropertyChanging
                Me._RESERVE_START_TIME = value
                Me.SendPropertyChanged("RESERVE_START_TIME")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_RESERVE_END_TIME", DbType:="VarChar(4) NOT NULL", CanBeNull:=false)> _
    Public Property RESERVE_END_TIME() As String
        Get
            Return Me._RESERVE_END_TIME
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._RESERVE_END_TIME, value) = false) Then
                Me.SendPropertyChanging
                Me._RESERVE_END_TIME = value
                Me.SendPropertyChanged("RESERVE_END_TIME")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Raised after the field is written, so a handler reading the property sees the new value.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
