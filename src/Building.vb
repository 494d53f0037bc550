' Maps one row of the dbo.Building table for LINQ to SQL: a database-generated integer key, a
' required name of up to 256 characters and a disabled flag. Each setter compares the new value
' with the stored one. Only when they differ does it raise PropertyChanging, write the field, then
' raise PropertyChanged. This lets a change tracker note the entity before the change and the UI
' learn which property changed after it.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Building")> _
Public Class Building
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' One shared args instance, carrying no property name, is reused for every changing
    ''' notification, so setters allocate nothing for it.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Public Sub New()
    End Sub

    Private _SEQ_ID As Integer

    Private _BUILDING_NAME As String

    Private _DISABLED As Boolean

    ''' <summary>
    ''' The database assigns this identity value. AutoSync.OnInsert makes LINQ to SQL copy it back
    ''' into the entity after an insert, so before the row is saved it still holds whatever was set
    ''' or the default 0.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_SEQ_ID", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property SEQ_ID() As Integer
        Get
            Return Me._SEQ_ID
        End Get
        Set(ByVal value As Integer)
            If ((Me._SEQ_ID = value)  _
                        = false) Then
                ' Raised before the field is written so listeners can still read the old value.
                Me.SendPropertyChanging
                Me._SEQ_ID = value
                Me.SendPropertyChanged("SEQ_ID")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_BUILDING_NAME", DbType:="VarChar(256) NOT NULL", CanBeNull:=false)> _
    Public Property BUILDING_NAME() As String
        Get
            Return Me._BUILDING_NAME
        End Get
        Set(ByVal value As String)
            ' The two-argument String.Equals also handles Nothing on either side, so replacing
            ' Nothing with Nothing raises no events.
            If (String.Equals(Me._BUILDING_NAME, value) = false) Then
                Me.SendPropertyChanging
                Me._BUILDING_NAME = value
                Me.SendPropertyChanged("BUILDING_NAME")
            End If
        End Set
    End Property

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

    Protected Overridable Sub SendPropertyChanging()
        ' PropertyChangingEvent is the hidden delegate field VB creates for the event; it is
        ' Nothing until a handler is attached, and then nothing is raised.
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
