Option Strict On
Option Explicit On
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient

Public Class StoredProcedures

	Private Shared dm As New DataManager(ZenviMex.IxneVo.Data.Config.Dsn)

    Public Shared Function  sp_PlaySong(ByVal IncNo As Integer)  As System.Data.DataSet

		Dim al As ArrayList = new ArrayList
		Dim dsRetVal As DataSet
		Dim parm_IncNo As SqlParameter

		parm_IncNo = New SqlParameter("@IncNo", IncNo)
		' Parsing "int" case-insensitively yields SqlDbType.Int, a 4-byte integer, which matches
		' Size 4.
		parm_IncNo.SqlDbType = CType([Enum].Parse(GetType(SqlDbType), "int",true),SqlDbType)
		parm_IncNo.Direction = ParameterDirection.Input
		parm_IncNo.Size = 4
		al.Add(parm_IncNo)

		dsRetVal = dm.ExecuteProcedure("sp_PlaySong", CType(al.ToArray(GetType(SqlParameter)), SqlParameter()))

		Return dsRetVal
	End Function

End Class
