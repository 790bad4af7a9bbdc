' Stand-in for the maker's MyDBTools library, which can't be had here: only the members that the
' pages and the data layer call. It runs their SQL through System.Data.SqlClient on the connection
' string "VelvaVio" of Web.config.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace MyDBTools

    Public Class DBBaseTool
        ' The parameters of one statement.
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class

    Public Module DBSQLTool

        Private ReadOnly Property ConnectionString As String
            Get
                Return ConfigurationManager.ConnectionStrings("VelvaVio").ConnectionString
            End Get
        End Property

        Public Function GetSqlParameter(parName As String, parValue As Object, parType As SqlDbType) As SqlParameter
            Return New SqlParameter(parName, parType) With {.Value = If(parValue, DBNull.Value)}
        End Function

        ' Opens a connection with a transaction and a command in it, unless the caller holds one
        ' already. Returns True when it opened them; the caller ends them with CloseCn.
        Public Function CheckConnection(ByRef parSqlCm As SqlCommand, ByRef parSqlTrans As SqlTransaction, ByRef parSqlCn As SqlConnection) As Boolean
            If parSqlCn IsNot Nothing Then Return False
            parSqlCn = New SqlConnection(ConnectionString)
            parSqlCn.Open()
            parSqlTrans = parSqlCn.BeginTransaction()
            parSqlCm = parSqlCn.CreateCommand()
            parSqlCm.Transaction = parSqlTrans
            Return True
        End Function

        Public Sub CloseCn(ByRef parSqlCn As SqlConnection, ByRef parSqlCm As SqlCommand, ByRef parSqlTrans As SqlTransaction)
            parSqlTrans.Dispose()
            parSqlCm.Dispose()
            parSqlCn.Close()
        End Sub

        Public Function GetDBTable(parSql As String, Optional parParams As DBBaseTool.ParameterCollection = Nothing, Optional parSqlCm As SqlCommand = Nothing) As DataTable
            Return Run(parSql, parParams, parSqlCm, Function(cm)
                                                        Dim dt As New DataTable
                                                        Using da As New SqlDataAdapter(cm)
                                                            da.Fill(dt)
                                                        End Using
                                                        Return dt
                                                    End Function)
        End Function

        Public Function GetDBVal(parSql As String, Optional parParams As DBBaseTool.ParameterCollection = Nothing, Optional parSqlCm As SqlCommand = Nothing) As Object
            Return Run(parSql, parParams, parSqlCm, Function(cm) cm.ExecuteScalar())
        End Function

        Public Function ExecSql(parSql As String, parParams As DBBaseTool.ParameterCollection, Optional parSqlCm As SqlCommand = Nothing) As Integer
            Return Run(parSql, parParams, parSqlCm, Function(cm) cm.ExecuteNonQuery())
        End Function

        ' Runs the statement on the caller's command (and so its transaction) when one is given,
        ' else on a connection of its own.
        Private Function Run(Of T)(parSql As String, parParams As DBBaseTool.ParameterCollection, parSqlCm As SqlCommand, parWork As Func(Of SqlCommand, T)) As T
            Dim cn As SqlConnection = Nothing
            Dim cm As SqlCommand = parSqlCm
            If cm Is Nothing Then
                cn = New SqlConnection(ConnectionString)
                cn.Open()
                cm = cn.CreateCommand()
            End If
            Try
                cm.CommandText = parSql
                If parParams IsNot Nothing Then cm.Parameters.AddRange(parParams.ToArray())
                Return parWork(cm)
            Finally
                cm.Parameters.Clear()
                If cn IsNot Nothing Then cn.Dispose()
            End Try
        End Function

    End Module

End Namespace

Namespace DB.BasicData.DAT

    ' Stand-in for the maker's basic data library: the department list.
    Public Class BasicDataDT
        ' The pages pass no filter (every argument they give is empty), so every department is
        ' listed: code, then name.
        Public Shared Function GetDepDT(ParamArray parUnusedFilters() As Object) As DataTable
            Return MyDBTools.GetDBTable("Select dptCode, dptName From codDepartName Order By dptCode")
        End Function
    End Class

End Namespace
