' Maps the dbo.Room table for LINQ to SQL, giving a DataContext what it needs to track edits. Each
' setter compares the new value with its field and, only if they differ, raises PropertyChanging,
' writes the field and raises PropertyChanged with the property name. SEQ_ID is filled by the
' database on insert, and COMMENT is the one column here that the mapping allows to be null.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Room")> _
Public Class Room
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' A single argument object reused by every Room notification, since the changing event sends
    ''' no property name.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Public Sub New()
    End Sub

    Private _SEQ_ID As Integer

    Private _ROOM_NAME As String

    Private _COMMENT As String

    Private _BUILDING_ID As Integer

    Private _START_TIME As String

    Private _END_TIME As String

    Private _DISABLED As Boolean

    ''' <summary>
    ''' Database identity key: it is left out of inserts and refreshed into _SEQ_ID afterwards by
    ''' AutoSync.OnInsert, so a new Room reads zero until it has been submitted.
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

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ROOM_NAME", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)> _
    Public Property ROOM_NAME() As String
        Get
            Return Me._ROOM_NAME
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ROOM_NAME, value) = false) Then
                Me.SendPropertyChanging
                Me._ROOM_NAME = value
                Me.SendPropertyChanged("ROOM_NAME")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Without CanBeNull false, the mapping accepts Nothing for COMMENT. String.Equals treats
    ''' Nothing and an empty string as different, so switching between them raises both events.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_COMMENT", DbType:="VarChar(1024)")> _
    Public Property COMMENT() As String
        Get
            Return Me._COMMENT
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._COMMENT, value) = false) Then
                Me.SendPropertyChanging
                Me._COMMENT = value
                Me.SendPropertyChanged("COMMENT")
            End If
        End Set
    End Property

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

    ''' <summary>
    ''' START_TIME and END_TIME are four-character text columns; the class keeps them as strings and
    ''' leaves checking their contents and order to callers.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_START_TIME", DbType:="VarChar(4) NOT NULL", CanBeNull:=false)> _
    Public Property START_TIME() As String
        Get
            Return Me._START_TIME
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._START_TIME, value) = false) Then
                Me.SendPropertyChanging
                Me._START_TIME = value
                Me.SendPropertyChanged("START_TIME")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_END_TIME", DbType:="VarChar(4) NOT NULL", CanBeNull:=false)> _
    Public Property END_TIME() As String
        Get
            Return Me._END_TIME
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._END_TIME, value) = false) Then
                Me.SendPropertyChanging
                Me._END_TIME = value
                Me.SendPropertyChanged("END_TIME")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting DISABLED to the value it already holds raises no events; for example, False to True
    ''' raises both, while True to True raises none.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_DISABLED", DbType:="Bit NOT NULL")> _
    Public Property DISABLED() As Boolean
        Get
            Return Me._DISABLED
        End Get
        Set(ByVal value As Boolean)
            If ((Me._DISABLED = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._DISABLED = value
                Me.SendPropertyChanged("DISABLED")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Protected Overridable so derived classes can intercept the pre-change notice; the Nothing
    ''' test skips raising when no handler is attached.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Raised only after the field has been assigned, so handlers observe the updated value under
    ''' the property name passed in.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
