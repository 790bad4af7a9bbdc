Namespace DataModule

    ' actMain1Ass: the acceptance records of one actMain1 case.
    Public Class actMain1Ass
        ' The column names, as the pages read them from a DataRow and name their controls
        ' ("ctl_" & name).
        Public Class TableColName
            Public Const acmYear As String = "acmYear"
            Public Const acmNo As String = "acmNo"
            Public Const acmNo1 As String = "acmNo1"
            Public Const assNo As String = "assNo"
            Public Const acmMoney As String = "acmMoney"
            Public Const assMoney As String = "assMoney"
            Public Const assWorkUnitNo As String = "assWorkUnitNo"
            Public Const assWorkUserNo As String = "assWorkUserNo"
            Public Const assMemo As String = "assMemo"
            Public Const assModifyDTime As String = "assModifyDTime"
            Public Const assModifyUser As String = "assModifyUser"
        End Class
    End Class

End Namespace
