Imports System.Data.SqlClient
Imports MyDBTools
Imports MyDBTools.DBSQLTool

Namespace DAL

    Friend Module DALTool
        ' " And {parPrefix}acmYear=@acmYear And ..." for the keys given, with their parameters; with
        ' parZeroIsAll a key of 0 sets no filter.
        Friend Function KeyWhere(parParams As DBBaseTool.ParameterCollection, parPrefix As String, parZeroIsAll As Boolean,
                                 parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, Optional parAssNo As Integer = -1) As String
            Dim strWhere As String = ""
            ' Each tuple is (column and parameter name, value, SQL type), and only acmYear goes as
            ' SmallInt. parAssNo defaults to -1, so a caller that leaves it out gets a filter on
            ' three keys.
            For Each k In {("acmYear", parAcmYear, SqlDbType.SmallInt), ("acmNo", parAcmNo, SqlDbType.Int), ("acmNo1", parAcmNo1, SqlDbType.Int), ("assNo", parAssNo, SqlDbType.Int)}
                ' A -1 always drops its key, and a 0 drops it only with parZeroIsAll. Example:
                ' year 7, acmNo 0, acmNo1 3, no assNo and parZeroIsAll True give " And
                ' acmYear=@acmYear And acmNo1=@acmNo1" and add two parameters. With parZeroIsAll
                ' False, "acmNo=@acmNo" is kept too and matches only acmNo 0.
                If k.Item2 = -1 OrElse (parZeroIsAll AndAlso k.Item2 = 0) Then Continue For
                ' parPrefix goes only before the column, so "M1." gives "M1.acmNo=@acmNo" while
                ' the parameter keeps its bare name. Each kept key starts with " And ", which is
                ' why every caller puts the result after "Where 1=1".
                strWhere &= " And " & parPrefix & k.Item1 & "=@" & k.Item1
                ' The parameter goes into the caller's collection, which is then sent with the
                ' SQL. The names are fixed, so that collection must not already hold @acmYear,
                ' @acmNo, @acmNo1 or @assNo.
                parParams.Add(GetSqlParameter("@" & k.Item1, k.Item2, k.Item3))
            Next
            ' When every key is dropped this is an empty string, so the query keeps only "Where
            ' 1=1" and these keys filter nothing.
            Return strWhere
        End Function
    End Module

    ' actMain1Ass: acceptance records, keyed by acmYear, acmNo, acmNo1 and assNo.
    Public Class ActMain1Ass

        ' The rows of one case (a key of 0 is no filter). parWhereTxt is added to the Where clause
        ' as it is (" And ..."), parOrderTxt is the Order By list.
        Public Shared Function GetSelectData(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, Optional parAssNo As Integer = 0,
                                             Optional parSelectTxt As String = Nothing, Optional parWhereTxt As String = Nothing, Optional parOrderTxt As String = Nothing,
                                             Optional parParams As DBBaseTool.ParameterCollection = Nothing,
                                             Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As DataTable
            ' A fresh collection, so the key parameters that KeyWhere adds never land in the
            ' caller's parParams.
            Dim pc As New DBBaseTool.ParameterCollection
            ' The caller's parameters carry the values named in parWhereTxt, and they go in ahead
            ' of the key parameters.
            If parParams IsNot Nothing Then pc.AddRange(parParams)
            ' parAssNo defaults to 0 and parZeroIsAll is True, so leaving it out lists every
            ' acceptance record of the case. A parSelectTxt of Nothing selects *, and a
            ' parWhereTxt of Nothing adds no text.
            Dim strSQL As String = "Select " & If(parSelectTxt, "*") & " From actMain1Ass Where 1=1" & KeyWhere(pc, "", True, parAcmYear, parAcmNo, parAcmNo1, parAssNo) & parWhereTxt
            ' In VB a Nothing string compares equal to "", so a parOrderTxt left out adds no Order
            ' By, and the rows come back in the database's own order.
            If parOrderTxt <> "" Then strSQL &= " Order By " & parOrderTxt
            Return GetDBTable(strSQL, pc, parSqlCm)
        End Function

        ' The next assNo of a case: the highest + 1.
        Public Shared Function GetMaxPKCode(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, Optional parWhereTxt As String = Nothing,
                                            Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As Integer
            Dim pc As New DBBaseTool.ParameterCollection
            ' parZeroIsAll is False, so a 0 key is matched as 0, and assNo is left out, so Max
            ' runs over the whole case. Example: assNo 1, 2 and 5 give 6, and a case with no rows
            ' gives IsNull(Null, 0) + 1 = 1. The scalar comes back as Object and is turned into
            ' Integer on return.
            Return GetDBVal("Select IsNull(Max(assNo), 0) + 1 From actMain1Ass Where 1=1" & KeyWhere(pc, "", False, parAcmYear, parAcmNo, parAcmNo1) & parWhereTxt, pc, parSqlCm)
        End Function

        Public Shared Sub InsertData(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAssNo As Integer, parAcmMoney As Decimal, parAssMoney As Decimal,
                                     parAssWorkUnitNo As String, parAssWorkUserNo As String, parAssMemo As String, parAssModifyDTime As String, parAssModifyUser As String,
                                     Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
            ' assNo is written as the caller gives it; GetMaxPKCode gives the next free one for a
            ' case.
            Dim pc = Values(parAcmYear, parAcmNo, parAcmNo1, parAssNo, parAcmMoney, parAssMoney, parAssWorkUnitNo, parAssWorkUserNo, parAssMemo, parAssModifyDTime, parAssModifyUser)
            ExecSql("Insert Into actMain1Ass (acmYear, acmNo, acmNo1, assNo, acmMoney, assMoney, assWorkUnitNo, assWorkUserNo, assMemo, assModifyDTime, assModifyUser) " &
                    "Values (@acmYear, @acmNo, @acmNo1, @assNo, @acmMoney, @assMoney, @assWorkUnitNo, @assWorkUserNo, @assMemo, @assModifyDTime, @assModifyUser)", pc, parSqlCm)
        End Sub

        ' Sets every column of the row whose key is parOld*.
        Public Shared Sub UpdateData(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAssNo As Integer, parAcmMoney As Decimal, parAssMoney As Decimal,
                                     parAssWorkUnitNo As String, parAssWorkUserNo As String, parAssMemo As String, parAssModifyDTime As String, parAssModifyUser As String,
                                     parOldAcmYear As Integer, parOldAcmNo As Integer, parOldAcmNo1 As Integer, parOldAssNo As Integer,
                                     Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
            Dim pc = Values(parAcmYear, parAcmNo, parAcmNo1, parAssNo, parAcmMoney, parAssMoney, parAssWorkUnitNo, parAssWorkUserNo, parAssMemo, parAssModifyDTime, parAssModifyUser)
            ' The old key gets its own @old names so that it can sit beside the new values in one
            ' statement. This is what lets an update move a row to another key, key columns
            ' included.
            pc.Add(GetSqlParameter("@oldAcmYear", parOldAcmYear, SqlDbType.SmallInt))
            pc.Add(GetSqlParameter("@oldAcmNo", parOldAcmNo, SqlDbType.Int))
            pc.Add(GetSqlParameter("@oldAcmNo1", parOldAcmNo1, SqlDbType.Int))
            pc.Add(GetSqlParameter("@oldAssNo", parOldAssNo, SqlDbType.Int))
            ' The Where always names all four old keys with no zero-is-all rule, so a 0 matches
            ' only a stored 0, and only rows with exactly that key are changed.
            ExecSql("Update actMain1Ass Set acmYear=@acmYear, acmNo=@acmNo, acmNo1=@acmNo1, assNo=@assNo, acmMoney=@acmMoney, assMoney=@assMoney, assWorkUnitNo=@assWorkUnitNo, " &
                    "assWorkUserNo=@assWorkUserNo, assMemo=@assMemo, assModifyDTime=@assModifyDTime, assModifyUser=@assModifyUser " &
                    "Where acmYear=@oldAcmYear And acmNo=@oldAcmNo And acmNo1=@oldAcmNo1 And assNo=@oldAssNo", pc, parSqlCm)
        End Sub

        ' Deletes one row; the time and user of the delete are not kept.
        Public Shared Sub DeleteData(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAssNo As Integer, parModifyDTime As String, parModifyUser As String,
                                     Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
            Dim pc As New DBBaseTool.ParameterCollection
            ' parZeroIsAll is False, so 0 is a real key, but a -1 still drops its key. A parAssNo
            ' of -1 deletes every acceptance record of the case, and -1 in all four keys deletes
            ' every row of the table.
            ExecSql("Delete From actMain1Ass Where 1=1" & KeyWhere(pc, "", False, parAcmYear, parAcmNo, parAcmNo1, parAssNo), pc, parSqlCm)
        End Sub

        Private Shared Function Values(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAssNo As Integer, parAcmMoney As Decimal, parAssMoney As Decimal,
                                       parAssWorkUnitNo As String, parAssWorkUserNo As String, parAssMemo As String, parAssModifyDTime As String, parAssModifyUser As String) As DBBaseTool.ParameterCollection
            ' Shared by InsertData and UpdateData, so both send the same names and types. acmYear
            ' goes as SmallInt and the two amounts as Decimal. The unit and user numbers and the
            ' modify time go as VarChar text, and the memo and modifying user as NVarChar.
            Return New DBBaseTool.ParameterCollection From {
                GetSqlParameter("@acmYear", parAcmYear, SqlDbType.SmallInt), GetSqlParameter("@acmNo", parAcmNo, SqlDbType.Int),
                GetSqlParameter("@acmNo1", parAcmNo1, SqlDbType.Int), GetSqlParameter("@assNo", parAssNo, SqlDbType.Int),
                GetSqlParameter("@acmMoney", parAcmMoney, SqlDbType.Decimal), GetSqlParameter("@assMoney", parAssMoney, SqlDbType.Decimal),
                GetSqlParameter("@assWorkUnitNo", parAssWorkUnitNo, SqlDbType.VarChar), GetSqlParameter("@assWorkUserNo", parAssWorkUserNo, SqlDbType.VarChar),
                GetSqlParameter("@assMemo", parAssMemo, SqlDbType.NVarChar), GetSqlParameter("@assModifyDTime", parAssModifyDTime, SqlDbType.VarChar),
                GetSqlParameter("@assModifyUser", parAssModifyUser, SqlDbType.NVarChar)}
        End Function

    End Class

    ' actMain1Group: the source (and top) case number that an actMain1 case is grouped under.
    Public Class ActMain1Group

        ' The actMain1 cases (M1) with their actMain (M) and grouping (G). A key of 0 is no filter;
        ' parWhereTxt (" And ...", on those aliases) and its parParams are added as they are.
        Public Shared Function GetSelectDT(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer,
                                           Optional parSelectTxt As String = Nothing, Optional parWhereTxt As String = Nothing, Optional parOrderTxt As String = Nothing,
                                           Optional parParams As DBBaseTool.ParameterCollection = Nothing,
                                           Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As DataTable
            Dim pc As New DBBaseTool.ParameterCollection
            ' The values for parWhereTxt come in first, as in ActMain1Ass.GetSelectData.
            If parParams IsNot Nothing Then pc.AddRange(parParams)
            ' The "M1." prefix makes the keys filter actMain1, and the left joins keep every
            ' actMain1 case. A case with no group row has null acmTopNo1 and acmSourNo1, and one
            ' whose work unit has no department has a null acmWorkDepName. With no parOrderTxt the
            ' rows are ordered by acmNo, then acmNo1.
            Dim strSQL As String = "Select " & If(parSelectTxt, "M1.acmYear, M1.acmNo, M1.acmNo1, M.acmWordNum, M1.acmMemo, WD.dptName As acmWorkDepName, G.acmTopNo1, G.acmSourNo1") &
                " From actMain1 M1 Left Join actMain M On M.acmYear=M1.acmYear And M.acmNo=M1.acmNo" &
                " Left Join actMain1Group G On G.acmYear=M1.acmYear And G.acmNo=M1.acmNo And G.acmNo1=M1.acmNo1" &
                " Left Join codDepartName WD On WD.dptCode=M1.acmWorkUnitNo Where 1=1" & KeyWhere(pc, "M1.", True, parAcmYear, parAcmNo, parAcmNo1) & parWhereTxt &
                " Order By " & If(parOrderTxt, "M1.acmNo, M1.acmNo1")
            Return GetDBTable(strSQL, pc, parSqlCm)
        End Function

        ' Groups a case under parAcmSourNo1; a top case number of 0 is kept as none (NULL).
        Public Shared Sub InsertData(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAcmTopNo1 As Integer, parAcmSourNo1 As Integer,
                                     parModifyUser As String, parModifyDTime As String,
                                     Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
            ' CObj is needed for the NULL: If(parAcmTopNo1 > 0, parAcmTopNo1, Nothing) would be
            ' typed Integer and turn Nothing into 0. So a top number of 0 or below is stored as
            ' NULL, while parAcmSourNo1 is stored as given, 0 included.
            ExecSql("Insert Into actMain1Group (acmYear, acmNo, acmNo1, acmTopNo1, acmSourNo1, grpModifyUser, grpModifyDTime) " &
                    "Values (@acmYear, @acmNo, @acmNo1, @acmTopNo1, @acmSourNo1, @grpModifyUser, @grpModifyDTime)",
                    New DBBaseTool.ParameterCollection From {
                        GetSqlParameter("@acmYear", parAcmYear, SqlDbType.SmallInt), GetSqlParameter("@acmNo", parAcmNo, SqlDbType.Int),
                        GetSqlParameter("@acmNo1", parAcmNo1, SqlDbType.Int), GetSqlParameter("@acmTopNo1", If(parAcmTopNo1 > 0, CObj(parAcmTopNo1), Nothing), SqlDbType.Int),
                        GetSqlParameter("@acmSourNo1", parAcmSourNo1, SqlDbType.Int), GetSqlParameter("@grpModifyUser", parModifyUser, SqlDbType.NVarChar),
                        GetSqlParameter("@grpModifyDTime", parModifyDTime, SqlDbType.VarChar)}, parSqlCm)
        End Sub

        ' Ungroups a case; the time and user of the delete are not kept.
        Public Shared Sub DeleteData(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parModifyUser As String, parModifyDTime As String,
                                     Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
            Dim pc As New DBBaseTool.ParameterCollection
            ' With parZeroIsAll False and no assNo, this removes the group rows whose three keys
            ' equal the ones given, a 0 key matching only 0. The case's actMain1 row is not
            ' touched.
            ExecSql("Delete From actMain1Group Where 1=1" & KeyWhere(pc, "", False, parAcmYear, parAcmNo, parAcmNo1), pc, parSqlCm)
        End Sub

    End Class

End Namespace
