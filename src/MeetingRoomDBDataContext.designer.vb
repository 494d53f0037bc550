Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions
Imports System.Reflection

<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="MeetingRoom")>  _
Partial Public Class MeetingRoomDBDataContext
	Inherits System.Data.Linq.DataContext
	
	Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New AttributeMappingSource()
	
  #Region "Extensibility Method Definitions"
  Partial Private Sub OnCreated()
  End Sub
  #End Region
	
	Public Sub New()
		MyBase.New(Util.GetConnectionString, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As String)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As String, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public ReadOnly Property Reservation() As System.Data.Linq.Table(Of Reservation)
		Get
			Return Me.GetTable(Of Reservation)
		End Get
	End Property
	
	Public ReadOnly Property Building() As System.Data.Linq.Table(Of Building)
		Get
			Return Me.GetTable(Of Building)
		End Get
	End Property
	
	Public ReadOnly Property Room() As System.Data.Linq.Table(Of Room)
		Get
			Return Me.GetTable(Of Room)
		End Get
	End Property
	
	Public ReadOnly Property MstUser() As System.Data.Linq.Table(Of MstUser)
		Get
			Return Me.GetTable(Of MstUser)
		End Get
	End Property
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.checkPassword")>  _
	Public Function checkPassword(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="AUTH", DbType:="Bit")> ByRef aUTH As System.Nullable(Of Boolean), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="ENCRYPTED_PASSWORD", DbType:="VarChar(256)")> ByVal eNCRYPTED_PASSWORD As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), aUTH, oPERATOR_ID, eNCRYPTED_PASSWORD)
		aUTH = CType(result.GetParameterValue(0),System.Nullable(Of Boolean))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.updateUserLock")>  _
	Public Function updateUserLock(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="LOCK", DbType:="Bit")> ByVal lOCK As System.Nullable(Of Boolean)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID, lOCK)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.checkUserDisabled")>  _
	Public Function checkUserDisabled(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="DISABLED", DbType:="Bit")> ByRef dISABLED As System.Nullable(Of Boolean), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), dISABLED, oPERATOR_ID)
		dISABLED = CType(result.GetParameterValue(0),System.Nullable(Of Boolean))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.checkUserLock")>  _
	Public Function checkUserLock(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="LOCK", DbType:="Bit")> ByRef lOCK As System.Nullable(Of Boolean), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), lOCK, oPERATOR_ID)
		lOCK = CType(result.GetParameterValue(0),System.Nullable(Of Boolean))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.deleteReservation")>  _
	Public Function DeleteReservation(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), sEQ_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.incrementFailedCount")>  _
	Public Function incrementFailedCount(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.insertBuilding")>  _
	Public Function InsertBuilding(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="BUILDING_NAME", DbType:="VarChar(256)")> ByVal bUILDING_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="DISABLED", DbType:="Bit")> ByVal dISABLED As System.Nullable(Of Boolean)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), bUILDING_NAME, dISABLED)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.insertReservation")>  _
	Public Function InsertReservation(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="BUILDING_ID", DbType:="Int")> ByVal bUILDING_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="ROOM_ID", DbType:="Int")> ByVal rOOM_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="RESERVE_PERSON", DbType:="VarChar(256)")> ByVal rESERVE_PERSON As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="RESERVE_DATE", DbType:="VarChar(8)")> ByVal rESERVE_DATE As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="RESERVE_START_TIME", DbType:="VarChar(4)")> ByVal rESERVE_START_TIME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="RESERVE_END_TIME", DbType:="VarChar(4)")> ByVal rESERVE_END_TIME As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), bUILDING_ID, rOOM_ID, rESERVE_PERSON, rESERVE_DATE, rESERVE_START_TIME, rESERVE_END_TIME)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.insertRoom")>  _
	Public Function InsertRoom(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="ROOM_NAME", DbType:="VarChar(256)")> ByVal rOOM_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="COMMENT", DbType:="VarChar(1024)")> ByVal cOMMENT As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="BUILDING_ID", DbType:="Int")> ByVal bUILDING_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="START_TIME", DbType:="VarChar(4)")> ByVal sTART_TIME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="END_TIME", DbType:="VarChar(4)")> ByVal eND_TIME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="DISABLED", DbType:="Bit")> ByVal dISABLED As System.Nullable(Of Boolean)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), rOOM_NAME, cOMMENT, bUILDING_ID, sTART_TIME, eND_TIME, dISABLED)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.resetFailedCount")>  _
	Public Function resetFailedCount(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.updateBuilding")>  _
	Public Function UpdateBuilding(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="BUILDING_NAME", DbType:="VarChar(256)")> ByVal bUILDING_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="DISABLED", DbType:="Bit")> ByVal dISABLED As System.Nullable(Of Boolean)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), sEQ_ID, bUILDING_NAME, dISABLED)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.updatePassword")>  _
	Public Function updatePassword(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="INITIAL_PASSWORD", DbType:="Bit")> ByVal iNITIAL_PASSWORD As System.Nullable(Of Boolean), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="ENCRYPTED_PASSWORD", DbType:="VarChar(256)")> ByVal eNCRYPTED_PASSWORD As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID, iNITIAL_PASSWORD, eNCRYPTED_PASSWORD)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.updateRoom")>  _
	Public Function UpdateRoom(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="SEQ_ID", DbType:="Int")> ByVal sEQ_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="ROOM_NAME", DbType:="VarChar(256)")> ByVal rOOM_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="COMMENT", DbType:="VarChar(1024)")> ByVal cOMMENT As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="BUILDING_ID", DbType:="Int")> ByVal bUILDING_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="START_TIME", DbType:="VarChar(4)")> ByVal sTART_TIME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="END_TIME", DbType:="VarChar(4)")> ByVal eND_TIME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="DISABLED", DbType:="Bit")> ByVal dISABLED As System.Nullable(Of Boolean)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), sEQ_ID, rOOM_NAME, cOMMENT, bUILDING_ID, sTART_TIME, eND_TIME, dISABLED)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.updateLastLoginDate")>  _
	Public Function updateLastLoginDate(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.updateUserMst")>  _
	Public Function updateUserMst(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_NAME", DbType:="VarChar(50)")> ByVal oPERATOR_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="LOCK", DbType:="Bit")> ByVal lOCK As System.Nullable(Of Boolean), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="DISABLED", DbType:="Bit")> ByVal dISABLED As System.Nullable(Of Boolean)) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID, oPERATOR_NAME, lOCK, dISABLED)
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.insertUserMst")>  _
	Public Function insertUserMst(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_ID", DbType:="VarChar(50)")> ByVal oPERATOR_ID As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="ENCRYPTED_PASSWORD", DbType:="VarChar(256)")> ByVal eNCRYPTED_PASSWORD As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="OPERATOR_NAME", DbType:="VarChar(50)")> ByVal oPERATOR_NAME As String) As Integer
		Dim result As IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), oPERATOR_ID, eNCRYPTED_PASSWORD, oPERATOR_NAME)
		Return CType(result.ReturnValue,Integer)
	End Function
End Class
