' Maps the dbo.MstUser table for LINQ to SQL and exposes each column as a property whose setter
' raises change notifications that a DataContext's change tracker listens to. Every setter follows
' the same steps. It compares the incoming value with the private field, and only when they differ
' it raises PropertyChanging, assigns the field, then raises PropertyChanged with the property's
' name. The pre-change notice reuses one shared empty PropertyChangingEventArgs, while the
' post-change notice carries the property name. Each Column attribute names its Storage field, so
' rows loaded by LINQ to SQL are written straight into the fields without going through the
' setters or raising events.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.MstUser")> _
Public Class MstUser
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' One instance is shared by every MstUser and every property, so no allocation happens per
    ''' change. Its empty name tells PropertyChanging handlers only that some property is about to
    ''' change, not which one.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    ''' <summary>
    ''' Leaves every field at its default: strings Nothing, Booleans False, FAILED_COUNT 0, nullable
    ''' dates without a value, and DATE_CREATED at Date's default until a caller or a query fills
    ''' it.
    ''' </summary>
    Public Sub New()
    End Sub

    Private _OPERATOR_ID As String

    Private _ENCRYPTED_PASSWORD As String

    Private _OPERATOR_NAME As String

    Private _LAST_PASSWORD_CHANGE As System.Nullable(Of Date)

    Private _INITIAL_PASSWORD As Boolean

    Private _LOCK As Boolean

    Private _FAILED_COUNT As Integer

    Private _LAST_LOGIN_DATE As System.Nullable(Of Date)

    Private _LAST_LOGIN_DATE2 As System.Nullable(Of Date)

    Private _DATE_CREATED As Date

    Private _DISABLED As Boolean

    ''' <summary>
    ''' Primary key of the mapped table, so the DataContext uses this value to tell tracked
    ''' instances apart. The setter does no null check even though the mapping declares CanBeNull
    ''' false, so a Nothing value is left for the NOT NULL column to reject.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_OPERATOR_ID", DbType:="VarChar(50) NOT NULL", CanBeNull:=false, IsPrimaryKey:=true)> _
    Public Property OPERATOR_ID() As String
        Get
            Return Me._OPERATOR_ID
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals compares ordinally and handles Nothing on either side.
            ' Setting "abc" over "ABC" raises both events, while setting Nothing over Nothing
            ' raises none.
            If (String.Equals(Me._OPERATOR_ID, value) = false) Then
                ' Runs before the assignment because the change tracker uses this notice to
                ' snapshot the original values; raising it after the write would lose the old
                ' value.
                Me.SendPropertyChanging
                Me._OPERATOR_ID = value
                Me.SendPropertyChanged("OPERATOR_ID")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ENCRYPTED_PASSWORD", DbType:="VarChar(255) NOT NULL", CanBeNull:=false)> _
    Public Property ENCRYPTED_PASSWORD() As String
        Get
            Return Me._ENCRYPTED_PASSWORD
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ENCRYPTED_PASSWORD, value) = false) Then
                Me.SendPropertyChanging
                Me._ENCRYPTED_PASSWORD = value
                Me.SendPropertyChanged("ENCRYPTED_PASSWORD")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_OPERATOR_NAME", DbType:="VarChar(50) NOT NULL", CanBeNull:=false)> _
    Public Property OPERATOR_NAME() As String
        Get
            Return Me._OPERATOR_NAME
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._OPERATOR_NAME, value) = false) Then
                Me.SendPropertyChanging
                Me._OPERATOR_NAME = value
                Me.SendPropertyChanged("OPERATOR_NAME")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_LAST_PASSWORD_CHANGE", DbType:="DateTime")> _
    Public Property LAST_PASSWORD_CHANGE() As System.Nullable(Of Date)
        Get
            Return Me._LAST_PASSWORD_CHANGE
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            ' Nullable Equals treats two empty values as equal and an empty value as different
            ' from any date. Clearing an already empty LAST_PASSWORD_CHANGE raises no events,
            ' while assigning any date to it raises both.
            If (Me._LAST_PASSWORD_CHANGE.Equals(value) = false) Then
                Me.SendPropertyChanging
                Me._LAST_PASSWORD_CHANGE = value
                Me.SendPropertyChanged("LAST_PASSWORD_CHANGE")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_INITIAL_PASSWORD", DbType:="Bit NOT NULL")> _
    Public Property INITIAL_PASSWORD() As Boolean
        Get
            Return Me._INITIAL_PASSWORD
        End Get
        Set(ByVal value As Boolean)
            ' Setting INITIAL_PASSWORD to True when it is already True skips both events, so
            ' repeated identical assignments raise no notifications.
            If ((Me._INITIAL_PASSWORD = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._INITIAL_PASSWORD = value
                Me.SendPropertyChanged("INITIAL_PASSWORD")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_LOCK", DbType:="Bit NOT NULL")> _
    Public Property LOCK() As Boolean
        Get
            Return Me._LOCK
        End Get
        Set(ByVal value As Boolean)
            If ((Me._LOCK = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._LOCK = value
                Me.SendPropertyChanged("LOCK")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_FAILED_COUNT", DbType:="Int NOT NULL")> _
    Public Property FAILED_COUNT() As Integer
        Get
            Return Me._FAILED_COUNT
        End Get
        Set(ByVal value As Integer)
            ' For example, moving FAILED_COUNT from 2 to 3 raises PropertyChanging, stores 3, and
            ' raises PropertyChanged("FAILED_COUNT"), while assigning 3 again does nothing.
            If ((Me._FAILED_COUNT = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._FAILED_COUNT = value
                Me.SendPropertyChanged("FAILED_COUNT")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_LAST_LOGIN_DATE", DbType:="DateTime")> _
    Public Property LAST_LOGIN_DATE() As System.Nullable(Of Date)
        Get
            Return Me._LAST_LOGIN_DATE
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If (Me._LAST_LOGIN_DATE.Equals(value) = false) Then
                Me.SendPropertyChanging
                Me._LAST_LOGIN_DATE = value
                Me.SendPropertyChanged("LAST_LOGIN_DATE")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_LAST_LOGIN_DATE2", DbType:="DateTime")> _
    Public Property LAST_LOGIN_DATE2() As System.Nullable(Of Date)
        Get
            Return Me._LAST_LOGIN_DATE2
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If (Me._LAST_LOGIN_DATE2.Equals(value) = false) Then
                Me.SendPropertyChanging
                Me._LAST_LOGIN_DATE2 = value
                Me.SendPropertyChanged("LAST_LOGIN_DATE2")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_DATE_CREATED", DbType:="DateTime NOT NULL")> _
    Public Property DATE_CREATED() As Date
        Get
            Return Me._DATE_CREATED
        End Get
        Set(ByVal value As Date)
            ' The = operator on Date compares tick counts only, so two values with equal ticks but
            ' different Kind count as equal and raise no events.
            If ((Me._DATE_CREATED = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._DATE_CREATED = value
                Me.SendPropertyChanged("DATE_CREATED")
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

    ''' <summary>
    ''' Overridable so a subclass can act before each field write; the Nothing test skips raising
    ''' when no handler is attached.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new argument on each call because, unlike the changing notice, it carries the name
    ''' of the property that changed.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
