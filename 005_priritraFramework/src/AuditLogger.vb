' Records one audit entry by running the prc_APP_audit_create stored procedure over OLE DB, but
' only when the connection settings name a SQL Server provider. For any other provider the call
' returns without writing anything and without an error. Each call opens, uses and disposes its
' own connection and command.
Imports System.Data.OleDb

Partial Friend NotInheritable Class AuditLogger
    Public Shared Sub WriteAuditRecord(ByVal bo As DbConnectionSettings, _
                                       ByVal audit_source As String, _
                                       ByVal audit_type As AuditAction, _
                                       ByVal audit_ref As Integer, _
                                       ByVal user_id As Integer)

        ' Any provider other than SqlServer skips the whole block, so the audit write is silently
        ' dropped.
        If bo.Provider = DbConnectionSettings.ProviderKind.SqlServer Then
            Using conn As New OleDbConnection(bo.GetConnectionString())
                conn.Open()
                Using comm As New OleDbCommand
                    comm.CommandType = CommandType.StoredProcedure
                    comm.CommandText = "prc_APP_audit_create"
                    comm.Connection = conn

                    Dim parm As OleDbParameter
                    ' OLE DB binds stored procedure parameters by position, not by name, so these
                    ' Add calls must stay in the procedure's parameter order.
                    parm = comm.Parameters.Add("@audit_source", OleDbType.VarChar)
                    parm.Direction = ParameterDirection.Input
                    parm.DbType = DbType.String
                    parm.Size = 50
                    parm.Value = audit_source

                    parm = comm.Parameters.Add("@audit_type_id", OleDbType.Integer)
                    parm.Direction = ParameterDirection.Input
                    parm.DbType = DbType.Int32
                    ' The enum is sent as its underlying integer value.
                    parm.Value = Convert.ToInt32(audit_type)

                    parm = comm.Parameters.Add("@audit_ref", OleDbType.Integer)
                    parm.Direction = ParameterDirection.Input
                    parm.DbType = DbType.Int32
                    parm.Value = audit_ref

                    parm = comm.Parameters.Add("@audit_time", OleDbType.DBTimeStamp)
                    parm.Direction = ParameterDirection.Input
                    parm.DbType = DbType.DateTime
                    ' The timestamp is taken here at write time rather than supplied by the
                    ' caller.
                    parm.Value = DateTimeValue.GetCurrentTime()

                    parm = comm.Parameters.Add("@user_id", OleDbType.Integer)
                    parm.Direction = ParameterDirection.Input
                    parm.DbType = DbType.Int32
                    parm.Value = user_id

                    comm.ExecuteNonQuery()
                End Using

                conn.Close()
            End Using
        End If
    End Sub
End Class
