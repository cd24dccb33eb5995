Namespace LSBAct.DAT

    Public Class ReportFun

        ''' <summary>
        ''' SELECT SelectField over the budget rows (alias B) of work year Year that pass every filter
        ''' given (see BudgetWhere). With EndMonth > 0 the rows are joined to their monthly
        ''' allocations (bgtmMoney) up to that month.
        ''' </summary>
        Public Shared Function GetBudgetDT(ByVal DateStr As String, ByVal Arg2 As String, ByVal EndMonth As Integer, ByVal StartMonth As Integer,
                                           ByVal Year As Integer, ByVal Team As String, ByVal OulYear As Integer, ByVal BgtSource As String,
                                           ByVal AccKind As String, ByVal BgtDep As String, ByVal WorkDep As String, ByVal Biz As String,
                                           ByVal Plan As String, ByVal Oul As String, ByVal SelectField As String, ByVal Arg16 As Boolean,
                                           ByVal Arg17 As String, ByVal Arg18 As String, ByVal Arg19 As String, ByVal Arg20 As Integer,
                                           ByVal Arg21 As Integer, ByVal Arg22 As Integer, ByVal Arg23 As Integer, ByVal Conn As SqlConnection) As DataTable
            Dim pm As New ParameterCollection, SqlStr As String = "SELECT " & SelectField & " FROM bgtBudget B"
            If EndMonth > 0 Then
                SqlStr &= " JOIN bgtBudgetMonth BM ON BM.bgtNo=B.bgtNo AND BM.bgtmMonth<=@EndMonth"
                pm.Add("@EndMonth", EndMonth)
            End If
            SqlStr &= BudgetWhere(pm, DateStr, Year, Team, OulYear, BgtSource, AccKind, BgtDep, WorkDep, Biz, Plan, Oul)
            Return GetDbTable(SqlStr, pm, Conn)
        End Function

        ''' <summary>
        ''' One row with 實支數, 暫付數, 會簽數, 決標未執行數, 標餘款 and 繳回款 summed over the visa lines
        ''' of work year Year that pass every filter given; TypeStr (such as "10, 6") keeps the
        ''' documents whose status is in it. GetFlag 1 hands the SQL back in SqlStr and its values in
        ''' pm and runs nothing; otherwise the SQL runs and its table comes back.
        ''' </summary>
        Public Shared Function GetPayGroupDT(ByVal Arg1 As String, ByVal DateStr As String, ByVal Arg3 As String, ByVal Year As Integer,
                                             ByVal Team As String, ByVal OulYear As Integer, ByVal BgtSource As String, ByVal AccKind As String,
                                             ByVal BgtDep As String, ByVal WorkDep As String, ByVal Biz As String, ByVal Plan As String,
                                             ByVal Oul As String, ByVal Arg14 As String, ByVal Arg15 As String, ByVal Arg16 As String,
                                             ByVal Arg17 As String, ByVal Arg18 As String, ByVal Arg19 As Boolean, ByVal Arg20 As Boolean,
                                             ByVal Arg21 As Boolean, ByVal Arg22 As Boolean, ByVal Arg23 As String, ByVal Arg24 As String,
                                             ByVal Arg25 As String, ByVal GetFlag As Integer, ByRef SqlStr As String,
                                             ByVal pm As ParameterCollection, ByVal Arg29 As Integer, ByVal Arg30 As Integer,
                                             ByVal Arg31 As String, ByVal Arg32 As Boolean, ByVal Arg33 As Boolean, ByVal Arg34 As Boolean,
                                             ByVal Arg35 As Boolean, ByVal Arg36 As Boolean, ByVal Arg37 As Integer, ByVal Arg38 As String,
                                             ByVal Arg39 As Integer, ByVal Arg40 As Integer, ByVal Arg41 As Boolean, ByVal Arg42 As String,
                                             ByVal Arg43 As String, ByVal Arg44 As String, ByVal Conn As SqlConnection, ByVal Arg46 As String,
                                             ByVal Arg47 As Boolean, ByVal TypeStr As String, ByVal Arg49 As String, ByVal Arg50 As String) As DataTable
            Const DepField As String = "IsNull(NullIF(M.acmBgtUnitNo,''),M.acmWorkUnitNo)"
            If pm Is Nothing Then pm = New ParameterCollection
            Dim WhereStr As String = ""
            AddFilter(WhereStr, pm, "W.acmYear={0}", Year)
            AddFilter(WhereStr, pm, DepField & " IN (SELECT untUnitNo FROM basUnit WHERE temTeamNo={0})", Team)
            AddFilter(WhereStr, pm, "W.acvOutlayYear={0}", OulYear)
            AddFilter(WhereStr, pm, "W.acvBgtSourceCode={0}", CodePart(BgtSource))
            AddFilter(WhereStr, pm, "W.acvAccKind={0}", CodePart(AccKind))
            AddFilter(WhereStr, pm, DepField & "={0}", BgtDep)
            AddFilter(WhereStr, pm, "M.acmWorkUnitNo={0}", WorkDep)
            AddFilter(WhereStr, pm, "W.acvBizCode={0}", CodePart(Biz))
            AddFilter(WhereStr, pm, "W.acvPlanCode LIKE {0}", CodePart(Plan), "%")
            AddFilter(WhereStr, pm, "W.acvOutlayCode LIKE {0}", CodePart(Oul), "%")
            AddFilter(WhereStr, pm, "M.acmDate<={0}", StrToDate(DateStr, 31))
            If TypeStr <> "" Then
                WhereStr &= " AND M.acmStatus IN (" & String.Join(",", TypeStr.Split(","c).Select(Function(Status) NewParam(pm, Status.Trim()))) & ")"
            End If
            SqlStr = "SELECT IsNull(SUM(W.acvPayMoney),0) AS 實支數, IsNull(SUM(W.acvTempMoney),0) AS 暫付數, IsNull(SUM(W.acvSignMoney),0) AS 會簽數," &
                " IsNull(SUM(W.acvAwardMoney),0) AS 決標未執行數, IsNull(SUM(W.acvSurplusMoney),0) AS 標餘款, IsNull(SUM(W.acvReturnMoney),0) AS 繳回款" &
                " FROM actVisa W JOIN actMain M ON M.acmYear=W.acmYear AND M.acmNo=W.acmNo WHERE 1=1" & WhereStr
            If GetFlag = 1 Then Return Nothing
            Return GetDbTable(SqlStr, pm, Conn)
        End Function

        ''' <summary>
        ''' 有經費科目: finds the first budget row of Year with money that matches every field given,
        ''' and sets each ByRef field to that row's value in the form the page's lists use ("ver:code"
        ''' for source, business item, plan and outlay). When none matches, the fields stay.
        ''' </summary>
        Public Shared Sub GetHaveBgtValV1(ByVal DateStr As String, ByVal Arg2 As String, ByVal EndMonth As Integer, ByVal StartMonth As Integer,
                                          ByVal Year As Integer, ByVal Team As String, ByRef OulYear As String, ByRef BgtSource As String,
                                          ByRef AccKind As String, ByRef BgtDep As String, ByRef WorkDep As String, ByRef Biz As String,
                                          ByRef Plan As String, ByRef Oul As String, ByVal Arg15 As Boolean)
            Dim pm As New ParameterCollection
            Dim DT As DataTable = GetDbTable("SELECT B.bgtOutlayYear, B.bgtBgtSourceCode, B.bgtAccKind, B.bgtBgtUnitNo, B.bgtWorkUnitNo, B.bgtBizCode," &
                " B.bgtPlanCode, B.bgtOutlayCode FROM bgtBudget B" &
                BudgetWhere(pm, DateStr, Year, Team, atoi(OulYear), BgtSource, AccKind, BgtDep, WorkDep, Biz, Plan, Oul) &
                " AND B.bgtMoney>0 ORDER BY B.bgtNo", pm)
            If DT.Rows.Count = 0 Then Return
            Dim Row As DataRow = DT.Rows(0), Ver As String = Row("bgtOutlayYear") & ":"
            OulYear = Row("bgtOutlayYear") & ""
            BgtSource = Year & ":" & Row("bgtBgtSourceCode")
            AccKind = Row("bgtAccKind") & ""
            BgtDep = Row("bgtBgtUnitNo") & ""
            WorkDep = Row("bgtWorkUnitNo") & ""
            Biz = If(Row("bgtBizCode") & "" = "", "", Ver & Row("bgtBizCode"))
            Plan = Ver & Row("bgtPlanCode")
            Oul = Ver & Row("bgtOutlayCode")
        End Sub

    End Class

End Namespace
