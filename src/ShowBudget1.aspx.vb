' Builds a budget execution summary for a budget department and its optional filters: work
' department, account kind, budget source, team, and business, plan and outlay codes. On the first
' request it reads the filters from the query string, fills the drop-down lists, then runs the
' same path as the submit button. On a postback it reads the filters back from the lists. Codes
' travel as "year:code" strings, and each parse step keeps the year in strOulYear and the bare
' code in its own field. Submit1_ServerClick may reselect the lists, then calls ShowData, which
' queries budget, allocation and payment totals and writes amounts and percentages into the Val_
' and Per_ cells. The plan and budget-department lists post back to rebuild the plan, business and
' outlay lists; GetLastPlanCodeSQL builds the SQL for plans named by actVisa rows whose acmYear is
' later than their outlay year.
Imports ToolsFun.MsDbFun
Imports ToolsFun.WebDateFun
Imports ToolsFun.WebDDListFun
Imports ToolsFun.StrFun
Imports System.Data.SqlClient
Imports DB.DbSum.DAT
Imports DB.LSBAct.DAT
Imports DB.LSBAct.DAT.ReportFun
Imports DB.LSBAct.DAT.BaseCodeDT
Imports DB.BasicData.DAT.BasicDataDT
Imports System.Web.UI.WebControls
Partial Class ShowBudget1
    Inherits System.Web.UI.Page
    Dim Conn As SqlConnection
    ''' <summary>
    ''' Work year from GetWorkCYear, set on every request. Wherever a calendar year is needed for
    ''' DaysInMonth, 1911 is added to it.
    ''' </summary>
    Dim intDefYear As Integer
    ''' <summary>
    ''' Filter values for the current request only. A new page instance serves each request, so
    ''' Page_Load refills these from the query string or from the lists before any event handler
    ''' reads them.
    ''' </summary>
    Dim strWorkDep As String, strBgtDep As String, strAccKind As String, strBgtSource As String,
        strBizCode As String, strOulYear As String, strPlanCode As String, strOulCode As String
    ''' <summary>
    ''' strModFlag is the "mod" query value: "2" or "3" gives an unrestricted budget-department list
    ''' that posts back. strDefDepNo is the session unit, used when no budget department is passed.
    ''' </summary>
    Dim strModFlag As String, strDefDepNo As String, strDefUserNo As String, strMenuID As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim DefDateStr As String

        strMenuID = IIf(Request.QueryString("menuid") = "", "", Request.QueryString("menuid"))
        ' An unlisted menu id ends the response here, before any filter is read or any list is
        ' filled.
        If Not DB.sysMenu.DAT.sysMenuBZ.CheckMenuID(strMenuID) Then Response.End()

        intDefYear = GetWorkCYear()
        strDefDepNo = Session("Default_UnitNo")
        strModFlag = IIf(Request.QueryString("mod") = "", "", Request.QueryString("mod"))
        ' The date uses the work year plus 1911 with today's month and day, with the day cut to
        ' that month's length. Work year 112 on 29 February gives DaysInMonth(2023, 2) = 28, so
        ' DefDateStr is "2023/2/28". The same formula is repeated in each handler that refills a
        ' list.
        DefDateStr = (intDefYear + 1911) & "/" & Date.Today.Month & "/" &
        IIf(Date.Today.Day > DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), Date.Today.Day)
        If Not IsPostBack Then
            strWorkDep = IIf(Request.QueryString("myWorkDep") = "", "", Request.QueryString("myWorkDep"))
            strBgtDep = IIf(Request.QueryString("myBgtDep") = "", "", Request.QueryString("myBgtDep"))
            strAccKind = IIf(Request.QueryString("myAccKind") = "", "", Request.QueryString("myAccKind"))
            strBgtSource = IIf(Request.QueryString("mybgtSource") = "", "", Request.QueryString("mybgtSource"))

            strBizCode = IIf(Request.QueryString("myBiz") = "", "", Request.QueryString("myBiz"))
            ' A colon after the first character splits the value, so "112:A01" gives strOulYear
            ' "112" and strBizCode "A01". A value with no colon, or with the colon first, stays
            ' whole and leaves strOulYear unchanged.
            If strBizCode <> "" And strBizCode.IndexOf(":") > 0 Then
                strOulYear = strBizCode.Split(":")(0)
                strBizCode = strBizCode.Split(":")(1)
            End If
            strPlanCode = IIf(Request.QueryString("myPlan") = "", "", Request.QueryString("myPlan"))
            ' Business, plan and outlay are parsed in that order, so when more than one carries a
            ' year, the outlay code's year is the one left in strOulYear.
            If Not strPlanCode = "" AndAlso strPlanCode.IndexOf(":") > 0 Then
                strOulYear = strPlanCode.Split(":")(0)
                strPlanCode = strPlanCode.Split(":")(1)
            End If
            strOulCode = IIf(Request.QueryString("myOul") = "", "", Request.QueryString("myOul"))
            If Not strOulCode = "" AndAlso strOulCode.IndexOf(":") > 0 Then
                strOulYear = strOulCode.Split(":")(0)
                strOulCode = strOulCode.Split(":")(1)
            End If

            '設定 DropDownList
            SetItems(DDLTeamName, GetTeamDT(, , , DefDateStr), "......", Nothing, False, True)
            ' Only modes "2" and "3" list every department and post back on change, so
            ' DDLBgtDep_SelectedIndexChanged runs only in these modes.
            If strModFlag = "2" OrElse strModFlag = "3" Then
                SetItems(DDLBgtDep, GetDepDT(, , , DefDateStr), "......", Nothing, False, True)
                DDLBgtDep.AutoPostBack = True
            Else
                ' In other modes the list holds only the passed budget department, or the session
                ' unit when none was passed.
                SetItems(DDLBgtDep, GetDepDT(, IIf((strBgtDep & "") = "", strDefDepNo, strBgtDep), , DefDateStr), Nothing, Nothing, False, True)
                DDLBgtDep.AutoPostBack = False
            End If
            '付出單位
            SetItems(DDLWorkDep, GetDepDT(, , , DefDateStr), "......", Nothing, False, True)
            '設定用途別
            SetItems(DDLAccKind, GetAccKindDT(), "......", Nothing, False, True)

            '計畫名稱
            SetItems(DDLPlanName, DB.DbSum.DAT.codPlanOutlayDT.GetAccPlanCodeDT(DDLBgtDep.SelectedValue, Nothing, Nothing, Nothing, Nothing, strOulYear, strPlanCode, Nothing, Nothing, 2, False, ":", Nothing), "......", Nothing, False, False)
            ' This extra item carries the current plan code plus "%".
            ' DDLPlanName_SelectedIndexChanged recognises it by its text and turns its value back
            ' into a plan code.
            DDLPlanName.Items.Add(New ListItem("<選擇其他計畫或用途科目>", strPlanCode + "%"))
            '科目來源
            SetItems(DDLBgtSource, GetBgtSourceDT(, intDefYear, , , 1, , ":"), "......", Nothing, False, True)
            ' The business, plan and outlay lists are filtered on DDLBgtDep.SelectedValue, so they
            ' must be filled after DDLBgtDep.
            SetItems(DDLBizName, GetDepBizDT(, strOulYear, , DDLBgtDep.SelectedValue, DefDateStr), "......", Nothing, False, True) '事務名稱
            SetItems(DDLOulName, GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " +
                  "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", strOulYear, DDLBgtDep.SelectedValue, strPlanCode, strOulCode, DefDateStr,
                  Nothing, ":", True, 2, Nothing, Nothing, True), "......", Nothing, False, False) '用途科目
            ' Outlay list values have the form "year:code". A code that still holds a colon is
            ' matched as given; a bare code gets strOulYear in front, so "112" and "A01" look for
            ' "112:A01".
            If strOulCode.IndexOf(":") > 0 Then '原始(含年度)
                DDLOulName.SelectedIndex = FindIdx(DDLOulName.Items, strOulCode & "")
            Else
                DDLOulName.SelectedIndex = FindIdx(DDLOulName.Items, strOulYear & ":" & strOulCode & "") '原始(含年度)
            End If

            ' The first load runs the submit path with a Nothing sender. Submit1_ServerClick
            ' checks for this to keep the outlay list filtered to the passed outlay code.
            Submit1_ServerClick(Nothing, Nothing)
        Else

            ' On postback the filters come from the lists as posted. This runs before the change
            ' and click handlers, which read these fields.
            strWorkDep = DDLWorkDep.SelectedValue
            strBgtDep = DDLBgtDep.SelectedValue
            strAccKind = DDLAccKind.SelectedValue
            strBgtSource = DDLBgtSource.SelectedValue

            strBizCode = DDLBizName.SelectedValue
            If strBizCode <> "" And strBizCode.IndexOf(":") > 0 Then
                strOulYear = strBizCode.Split(":")(0)
                strBizCode = strBizCode.Split(":")(1)

            End If
            ' The same year:code split as on first load, applied to the posted selections. A later
            ' selection's year replaces an earlier one in strOulYear.
            strPlanCode = DDLPlanName.SelectedValue
            If Not strPlanCode = "" AndAlso strPlanCode.IndexOf(":") > 0 Then
                strOulYear = strPlanCode.Split(":")(0)
                strPlanCode = strPlanCode.Split(":")(1)
            End If
            strOulCode = DDLOulName.SelectedValue
            If Not strOulCode = "" AndAlso strOulCode.IndexOf(":") > 0 Then
                strOulYear = strOulCode.Split(":")(0)
                strOulCode = strOulCode.Split(":")(1)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs three queries on one connection and fills every Val_ and Per_ cell. BgtDT holds budget
    ''' sums, AllocDT holds allocated sums up to LastMonth, and pTable holds payment-group totals.
    ''' Each filter comes straight from the drop-down lists, not from the str fields.
    ''' </summary>
    Function ShowData()
        Dim totalMoney As Double, BgtDT As DataTable,
            AAmount As Double, EAmount As Double,
            LastMonth As Integer, OulYear As Integer = 0, PlanCode As String = "", OulCode As String = "", BizCode As String = ""
        Dim ConnX As SqlConnection, pTable As DataTable, SqlStr As String, TypeStr As String, OulStr() As String, FieldStr As String
        Dim dateStr As String, AllocDT As DataTable
        Dim TempTableStr As String

        ' Only a value with exactly one colon is split. Plan, outlay and business are read in that
        ' order, each replacing OulYear, so a selected business decides the year passed to the
        ' queries.
        If DDLPlanName.SelectedValue <> "" Then
            OulStr = DDLPlanName.SelectedValue.Split(":")
            If UBound(OulStr) = 1 Then
                OulYear = Val(OulStr(0))
                PlanCode = OulStr(1)
            End If
        End If

        If DDLOulName.SelectedValue <> "" Then
            OulStr = DDLOulName.SelectedValue.Split(":")
            If UBound(OulStr) = 1 Then
                OulYear = Val(OulStr(0))
                OulCode = OulStr(1)
            End If
        End If

        If DDLBizName.SelectedValue <> "" Then
            OulStr = DDLBizName.SelectedValue.Split(":")
            If UBound(OulStr) = 1 Then
                OulYear = Val(OulStr(0))
                BizCode = OulStr(1)
            End If
        End If

        ConnX = ToolsFun.MsDbFun.NewConn()

        ' Each sum picks budget rows by source code and kind. 原預算 and the 凍結數, 節約數 and 刪減數 columns
        ' use rows whose source is in the fixed list and whose kind is not 1, 2 or 4. The second
        ' column uses the other sources, and the kind-4 rows feed 流入流出金額, with 勻支金額 as their
        ' sub-kind 1 part. IsNull turns an empty sum into 0.
        FieldStr = "     IsNull(SUM(CASE WHEN bgtBgtSourceCode IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END), 0) AS 原預算  
   , IsNull(SUM(CASE WHEN bgtBgtSourceCode  Not IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN bgtMoney ELSE 0 END), 0) as 預備金或追加減預算金額  
   , IsNull(SUM(CASE WHEN bgtKind='4' THEN bgtMoney ELSE 0 END),0)  as 流入流出金額    
   , IsNull(SUM(CASE WHEN bgtKind='4' And IsNull(bgtSubKind,'0')='1' THEN bgtMoney ELSE 0 END),0)  as 勻支金額    
, IsNull(SUM(CASE WHEN bgtBgtSourceCode IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN B.bgtFreezeMoney ELSE 0 END), 0) AS 凍結數  
, IsNull(SUM(CASE WHEN bgtBgtSourceCode IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN B.bgtSavingMoney ELSE 0 END), 0) AS 節約數 
, IsNull(SUM(CASE WHEN bgtBgtSourceCode IN ('0','3','4','7','10','80','90') AND ISNULL(bgtKind,'0') NOT IN ('1','2','4') THEN B.bgtCutMoney ELSE 0 END), 0) AS 刪減數  
"
        ' LastMonth is the month limit for the allocation query: 12 when the current year minus
        ' 1911 is past the work year, otherwise the current month.
        If Date.Today.Year - 1911 > intDefYear Then
            LastMonth = 12
        ElseIf Date.Today.Year - 1911 < intDefYear Then
            LastMonth = Date.Today.Month
        Else
            LastMonth = Date.Today.Month
        End If

        ' Budget sums use -1 for both month arguments, while the allocation query below passes
        ' LastMonth. An empty team or work department is passed as Nothing.
        BgtDT = GetBudgetDT(TBEDate.Text, Nothing, -1, -1, intDefYear,
                             IIf(DDLTeamName.SelectedValue = "", Nothing, DDLTeamName.SelectedValue),
                             OulYear,
                             DDLBgtSource.SelectedValue, DDLAccKind.SelectedValue,
                             DDLBgtDep.SelectedValue,
                             IIf(DDLWorkDep.SelectedValue = "", Nothing, DDLWorkDep.SelectedValue),
                             BizCode, PlanCode, OulCode,
                             FieldStr, False, Nothing, Nothing, Nothing, 0, 0, 0, 0, ConnX)
        ' The allocation query reuses FieldStr with one sum over bgtmMoney, again leaving out
        ' kinds 1 and 2.
        FieldStr = "    IsNull(SUM(CASE WHEN ISNULL(bgtKind,'0') NOT IN ('1','2') THEN bgtmMoney ELSE 0 END) ,0) AS 分配數  
"

        AllocDT = GetBudgetDT(TBEDate.Text, Nothing, LastMonth, -1, intDefYear,
                              IIf(DDLTeamName.SelectedValue = "", Nothing, DDLTeamName.SelectedValue),
                              OulYear,
                              DDLBgtSource.SelectedValue, DDLAccKind.SelectedValue,
                              DDLBgtDep.SelectedValue,
                              IIf(DDLWorkDep.SelectedValue = "", Nothing, DDLWorkDep.SelectedValue),
                              BizCode, PlanCode, OulCode,
                              FieldStr, False, Nothing, Nothing, Nothing, 0, 0, 0, 0, ConnX)

        ' TypeStr joins one code from DDLVisa and one from DDLPay with ", ". Visa "1" and pay "0"
        ' give "1, 60"; any other selection adds nothing, so both unset give "".
        TypeStr = ""
        Select Case DDLVisa.SelectedValue
            Case "0"
                If Not TypeStr = "" Then TypeStr &= ", "
                TypeStr &= "10"
            Case "1"
                If Not TypeStr = "" Then TypeStr &= ", "
                TypeStr &= "1"
            Case Else
        End Select
        Select Case DDLPay.SelectedValue
            Case "0"
                If Not TypeStr = "" Then TypeStr &= ", "
                TypeStr &= "60"
            Case "1"
                If Not TypeStr = "" Then TypeStr &= ", "
                TypeStr &= "6"
            Case Else
        End Select

        SqlStr = ""
        Dim pm As New ToolsFun.DbClass.ParameterCollection

        ' GetPayGroupDT is handed the empty SqlStr and the new pm collection. The wrap below uses
        ' SqlStr and pm as this call leaves them, with the same connection.
        DB.LSBAct.DAT.ReportFun.GetPayGroupDT(Nothing, Nothing, Nothing, intDefYear,
                         IIf(DDLTeamName.SelectedValue = "", Nothing, DDLTeamName.SelectedValue),
                         OulYear,
                         DDLBgtSource.SelectedValue, DDLAccKind.SelectedValue,
                         DDLBgtDep.SelectedValue,
                         IIf(DDLWorkDep.SelectedValue = "", Nothing, DDLWorkDep.SelectedValue),
                         BizCode, PlanCode, OulCode,
                         Nothing, Nothing, Nothing, Nothing, Nothing,
                         False, False, False, False,
                         Nothing, Nothing, Nothing, 1, SqlStr, pm, -1, -1, Nothing,
                         True, True, True, True, True,
                         1, Nothing, 3, 0, False, "0", "-1", Nothing,
                         ConnX, Nothing, False, TypeStr, Nothing, "1")

        ' The "##" prefix makes a SQL Server global temporary table. The name leads with fractions
        ' of a second, so requests close in time get different names. Left keeps it within the
        ' 116-character limit.
        TempTableStr = "##TO_" & Format(Date.Now, "_fffffffssmmHHddMMyyyy")
        TempTableStr = Left(TempTableStr, 116)
        ' The statement copies the payment query into the temporary table, reads it back and drops
        ' it in one batch. GetDbTable returns the read-back rows as pTable.
        SqlStr = "SELECT * INTO " & TempTableStr & " FROM (" & SqlStr & ") EV ;" &
            vbCrLf & " Select * From " & TempTableStr & " ;" &
            vbCrLf & " Drop Table " & TempTableStr & " ;" & vbCrLf
        pTable = ToolsFun.MsDbFun.GetDbTable(SqlStr, pm, ConnX)
        ' The connection is closed once all three queries have run. The code below reads only the
        ' returned tables.
        ToolsFun.MsDbFun.CloseConn(ConnX)


        '總預算
        If BgtDT.Rows.Count > 0 Then
            ' Appending "" turns a DBNull cell into "", and Val("") is 0. With 原預算 1000,
            ' 預備金或追加減預算金額 200 and 流入流出金額 -50, totalMoney is 1150. The Per_ cells from Per_5 on
            ' divide by this value.
            totalMoney = Val(BgtDT.Rows(0).Item("原預算") & "") + Val(BgtDT.Rows(0).Item("預備金或追加減預算金額") & "") + Val(BgtDT.Rows(0).Item("流入流出金額") & "")
        Else
            totalMoney = 0
        End If
        ' Tooltip on this cell: the statistics date from TBEDate, or a latest-data text when no
        ' date can be made from it.
        Val_1.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("原預算") & ""), 0)
        dateStr = StrToDate(TBEDate.Text, 31)
        If Not dateStr = Nothing Then
            Val_1.Attributes.Add("title", "統計日" & ":" & dateStr)
        Else
            Val_1.Attributes.Add("title", "統計最新資料")
        End If

        '補經費增加
        AAmount = Val(BgtDT.Rows(0).Item("預備金或追加減預算金額") & "") - Val(BgtDT.Rows(0).Item("凍結數") & "") -
                Val(BgtDT.Rows(0).Item("節約數") & "") - Val(BgtDT.Rows(0).Item("刪減數") & "")
        ' Val_2 is 預備金或追加減預算金額 less 凍結數, 節約數 and 刪減數. With 200, 10, 5 and 0 it shows 185, and
        ' Per_2 is 185 / 1000 × 100 = 18.5.
        Val_2.InnerText = Format_Number(AAmount, 0)
        ' Per_2, Per_3, Per_15 and Per_4 are shares of 原預算, and 0 when 原預算 is 0. The cells from
        ' Per_5 on are shares of totalMoney.
        If Val(BgtDT.Rows(0).Item("原預算") & "") <> 0 Then
            Per_2.InnerText = Format_Number(AAmount / Val(BgtDT.Rows(0).Item("原預算") & "") * 100,
                                          -2)
        Else
            Per_2.InnerText = 0
        End If

        '預算流入/流出
        Val_3.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("流入流出金額") & "") - Val(BgtDT.Rows(0).Item("勻支金額") & ""), 0)
        If Val(BgtDT.Rows(0).Item("原預算") & "") <> 0 Then
            Per_3.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("流入流出金額") & "") / Val(BgtDT.Rows(0).Item("原預算") & "") * 100,
                                          -2)
        Else
            Per_3.InnerText = 0
        End If

        '勻支金額
        Val_15.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("勻支金額") & ""), 0)
        If Val(BgtDT.Rows(0).Item("原預算") & "") <> 0 Then
            Per_15.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("勻支金額") & "") / Val(BgtDT.Rows(0).Item("原預算") & "") * 100,
                                           -2)
        Else
            Per_15.InnerText = 0
        End If

        '分配數 - 已分配預算
        If Val(AllocDT.Rows(0).Item("分配數") & "") = 0 Then
            Val_4.InnerText = ""
        Else
            Val_4.InnerText = Format_Number(Val(AllocDT.Rows(0).Item("分配數") & ""), 0)
        End If

        If totalMoney > 0 AndAlso Val(BgtDT.Rows(0).Item("原預算") & "") <> 0 Then
            Per_4.InnerText = Format_Number(Val(AllocDT.Rows(0).Item("分配數") & "") / Val(BgtDT.Rows(0).Item("原預算") & "") * 100, -2)
        Else
            Per_4.InnerText = 0
        End If
        Val_5.InnerText = Format_Number(Val(pTable.Rows(0).Item("實支數") & ""), 0)
        If totalMoney > 0 Then
            Per_5.InnerText = Format_Number(Val(pTable.Rows(0).Item("實支數") & "") / totalMoney * 100, -2)
        Else
            Per_5.InnerText = 0
        End If
        '暫付數
        Val_6.InnerText = Format_Number(Val(pTable.Rows(0).Item("暫付數") & ""), 0)
        If totalMoney > 0 Then
            Per_6.InnerText = Format_Number(Val(pTable.Rows(0).Item("暫付數") & "") / totalMoney * 100, -2)
        Else
            Per_6.InnerText = 0
        End If

        ' EAmount is 會簽數 less 實支數 and 暫付數. With 500, 300 and 50 it is 150.
        EAmount = Val(pTable.Rows(0).Item("會簽數") & "") - Val(pTable.Rows(0).Item("實支數") & "") - Val(pTable.Rows(0).Item("暫付數") & "")

        Val_7.InnerText = Format_Number(EAmount, 0)
        If totalMoney > 0 Then
            Per_7.InnerText = Format_Number(EAmount / totalMoney * 100, -2)
        Else
            Per_7.InnerText = 0
        End If

        '動支数

        Val_8.InnerText = Format_Number(Val(pTable.Rows(0).Item("會簽數") & ""), 0)
        If totalMoney > 0 Then
            Per_8.InnerText = Format_Number(Val(pTable.Rows(0).Item("會簽數") & "") / totalMoney * 100, -2)
        Else
            Per_8.InnerText = 0
        End If

        '實支進度

        If totalMoney > 0 Then
            ' Val_9 is a ratio, not a percentage: (實支數 + 暫付數 + 決標未執行數) / totalMoney. With 300, 50,
            ' 100 and 1150 it shows "0.39".
            AAmount = (Val(pTable.Rows(0).Item("實支數") & "") + Val(pTable.Rows(0).Item("暫付數") & "") + Val(pTable.Rows(0).Item("決標未執行數") & "")) / totalMoney
        Else
            AAmount = 0
        End If

        Val_9.InnerText = Format(AAmount, "0.00")

        '可動支数
        AAmount = totalMoney - Val(pTable.Rows(0).Item("會簽數") & "") - Val(pTable.Rows(0).Item("標餘款") & "") -
            Val(BgtDT.Rows(0).Item("凍結數") & "") - Val(BgtDT.Rows(0).Item("節約數") & "") - Val(BgtDT.Rows(0).Item("刪減數") & "")

        ' The available amount is totalMoney less 會簽數, 標餘款, 凍結數, 節約數 and 刪減數. With 1150, 500, 20,
        ' 10, 5 and 0 it is 615.
        Val_10.InnerText = Format_Number(AAmount, 0)

        If totalMoney > 0 Then
            Per_10.InnerText = Format_Number(AAmount / totalMoney * 100,
                                          -2)
        Else
            Per_10.InnerText = 0
        End If

        ' A negative available amount paints Val_10 red and sets the table border and tooltip.
        ' Otherwise all three are reset, so a previous warning does not carry over.
        If AAmount < 0 Then
            Val_10.Style("BACKGROUND-COLOR") = "red"
            If Not AAmount = 0 Then
                Table1.BorderColor = "#00ffff"
                Table1.Attributes("title") = " 可動支餘額為負數!!"
            End If
        Else
            Val_10.Style("BACKGROUND-COLOR") = "transparent"
            Table1.BorderColor = ""
            Table1.Attributes("title") = ""
        End If



        '決標未執行數
        Val_11.InnerText = Format_Number(Val(pTable.Rows(0).Item("決標未執行數") & ""), 0)
        ' Per_11, Per_12 and Per_13 follow the same rule as Per_5: the amount over totalMoney, or
        ' 0 when totalMoney is not positive.
        If totalMoney > 0 Then
            Per_11.InnerText = Format_Number(Val(pTable.Rows(0).Item("決標未執行數") & "") / totalMoney * 100,
                                           -2)
        Else
            Per_11.InnerText = 0
        End If

        Val_12.InnerText = Format_Number(Val(pTable.Rows(0).Item("標餘款") & ""), 0)
        If totalMoney > 0 Then
            Per_12.InnerText = Format_Number(Val(pTable.Rows(0).Item("標餘款") & "") / totalMoney * 100,
                                         -2)
        Else
            Per_12.InnerText = 0
        End If

        '繳回款
        Val_13.InnerText = Format_Number(Val(pTable.Rows(0).Item("繳回款") & ""), 0)
        If totalMoney > 0 Then
            Per_13.InnerText = Format_Number(Val(pTable.Rows(0).Item("繳回款") & "") / totalMoney * 100,
                                         -2)
        Else
            Per_13.InnerText = 0
        End If

    End Function

    '2014-03-20 測試2014下半年調整
    'TAB 的欄位顯示調整
    Function ShowDataV1()
        ' Fills the same cells from one GetPayGroupDT row instead of the budget, allocation and
        ' temporary-table queries. 預算金額 arrives as one ";"-separated text, and its first three
        ' parts stand for 原預算, the added budget and the inflow/outflow amount.
        Dim totalMoney As Double, BgtDT As DataTable,
            AAmount As Double, EAmount As Double,
            OulYear As Integer = 0, PlanCode As String = "", OulCode As String = "", BizCode As String = ""
        Dim dateStr As String

        ' Same year:code parsing and order as in ShowData, with the business year taking
        ' precedence.
        If DDLPlanName.SelectedValue <> "" Then
            Dim OulStr() As String = DDLPlanName.SelectedValue.Split(":")
            If UBound(OulStr) = 1 Then
                OulYear = Val(OulStr(0))
                PlanCode = OulStr(1)
            End If
        End If

        If DDLOulName.SelectedValue <> "" Then
            Dim OulStr() As String = DDLOulName.SelectedValue.Split(":")
            If UBound(OulStr) = 1 Then
                OulYear = Val(OulStr(0))
                OulCode = OulStr(1)
            End If
        End If

        If DDLBizName.SelectedValue <> "" Then
            Dim OulStr() As String = DDLBizName.SelectedValue.Split(":")
            If UBound(OulStr) = 1 Then
                OulYear = Val(OulStr(0))
                BizCode = OulStr(1)
            End If
        End If

        ' TBEDate goes in as the date argument and no connection is passed, so the call itself has
        ' to supply the connection.
        BgtDT = DB.LSBAct.DAT.ReportFun.GetPayGroupDT(Nothing, TBEDate.Text, Nothing, intDefYear,
                         IIf(DDLTeamName.SelectedValue = "", Nothing, DDLTeamName.SelectedValue),
                         OulYear,
                         DDLBgtSource.SelectedValue, DDLAccKind.SelectedValue,
                         DDLBgtDep.SelectedValue,
                         IIf(DDLWorkDep.SelectedValue = "", Nothing, DDLWorkDep.SelectedValue),
                         BizCode, PlanCode, OulCode,
                         Nothing, Nothing, Nothing, Nothing, Nothing,
                         False, False, False, False,
                         Nothing, Nothing, Nothing, 0, Nothing, Nothing, -1, -1, Nothing,
                         True, True, True, True, True,
                         1, Nothing, 3, 0, False, "0", "-1", Nothing,
                         Nothing, Nothing, False, Nothing, Nothing, "1")

        ' totalMoney is the sum of the first three ";" parts. "1000;200;-50" gives 1150.
        totalMoney = Val(BgtDT.Rows(0).Item("預算金額").Split(";")(0)) + Val(BgtDT.Rows(0).Item("預算金額").Split(";")(1)) + Val(BgtDT.Rows(0).Item("預算金額").Split(";")(2))

        Val_1.InnerText = Format_Number(BgtDT.Rows(0).Item("預算金額").Split(";")(0), 0)
        dateStr = StrToDate(TBEDate.Text, 31)
        If Not dateStr = Nothing Then
            Val_1.Attributes.Add("title", "統計日" & ":" & dateStr)
        Else
            Val_1.Attributes.Add("title", "統計最新資料")
        End If

        Val_2.InnerText = Format_Number(BgtDT.Rows(0).Item("預算金額").Split(";")(1), 0)
        ' Per_2 and Per_3 divide the string parts with no zero check on part 0, unlike ShowData.
        Per_2.InnerText = Format_Number(BgtDT.Rows(0).Item("預算金額").Split(";")(1) / BgtDT.Rows(0).Item("預算金額").Split(";")(0) * 100, -2)

        '預算流入/流出
        Val_3.InnerText = Format_Number(BgtDT.Rows(0).Item("預算金額").Split(";")(2), 0)
        Per_3.InnerText = Format_Number(BgtDT.Rows(0).Item("預算金額").Split(";")(2) / BgtDT.Rows(0).Item("預算金額").Split(";")(0) * 100, -2)

        '分配数 - 已分配預算
        If (BgtDT.Rows(0).Item("累計分配數") = 0) Then
            ' The allocation is read from the 累計分配數 column of the same row, and a zero value
            ' leaves Val_4 blank.
            Val_4.InnerText = ""
        Else
            Val_4.InnerText = Format_Number(BgtDT.Rows(0).Item("累計分配數"), 0)
        End If
        If totalMoney > 0 Then
            Per_4.InnerText = Format_Number(BgtDT.Rows(0).Item("累計分配數") / BgtDT.Rows(0).Item("預算金額").Split(";")(0) * 100, -2)
        Else
            Per_4.InnerText = 0
        End If

        Val_5.InnerText = Format_Number(BgtDT.Rows(0).Item("實支數"), 0)
        If totalMoney > 0 Then
            Per_5.InnerText = Format_Number(BgtDT.Rows(0).Item("實支數") / totalMoney * 100, -2)
        Else
            Per_5.InnerText = 0
        End If
        '暫付數
        Val_6.InnerText = Format_Number(BgtDT.Rows(0).Item("暫付數"), 0)
        If totalMoney > 0 Then
            Per_6.InnerText = Format_Number(BgtDT.Rows(0).Item("暫付數") / totalMoney * 100, -2)
        Else
            Per_6.InnerText = 0
        End If

        '動支数
        EAmount = Val(BgtDT.Rows(0).Item("會簽數") & "") - Val(BgtDT.Rows(0).Item("實支數") & "") - Val(BgtDT.Rows(0).Item("暫付數") & "")

        ' Per_7, like the cells around it, is the amount over totalMoney times 100, or 0 when
        ' totalMoney is not positive.
        Val_7.InnerText = Format_Number(EAmount, 0)
        If totalMoney > 0 Then
            Per_7.InnerText = Format_Number(EAmount / totalMoney * 100, -2)
        Else
            Per_7.InnerText = 0
        End If

        Val_8.InnerText = Format_Number(BgtDT.Rows(0).Item("會簽數"), 0)
        If totalMoney > 0 Then
            Per_8.InnerText = Format_Number(BgtDT.Rows(0).Item("會簽數") / totalMoney * 100, -2)
        Else
            Per_8.InnerText = 0
        End If

        '實支進度
        If totalMoney > 0 Then
            AAmount = (Val(BgtDT.Rows(0).Item("實支數") & "") + Val(BgtDT.Rows(0).Item("暫付數") & "") + Val(BgtDT.Rows(0).Item("決標未執行數") & "")) / totalMoney
        Else
            AAmount = 0
        End If
        Val_9.InnerText = Format(AAmount, "0.00")

        ' This available amount subtracts only 會簽數 and 標餘款 from totalMoney.
        AAmount = totalMoney - Val(BgtDT.Rows(0).Item("會簽數") & "") - Val(BgtDT.Rows(0).Item("標餘款") & "")
        Val_10.InnerText = Format_Number(AAmount, 0)

        If totalMoney > 0 Then
            Per_10.InnerText = Format_Number(AAmount / totalMoney * 100, -2)
        Else
            Per_10.InnerText = 0
        End If

        If AAmount < 0 Then
            Val_10.Style("BACKGROUND-COLOR") = "red"
            If Not AAmount = 0 Then
                Table1.BorderColor = "#00ffff"
                ' Unlike ShowData, the warning is added to the existing table tooltip instead of
                ' replacing it.
                Table1.Attributes("title") = Table1.Attributes("title") & " 可動支餘額為負數!!"
            End If
        Else
            Val_10.Style("BACKGROUND-COLOR") = "transparent"
            Table1.BorderColor = ""
            Table1.Attributes("title") = ""
        End If

        '決標未執行數
        Val_11.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("決標未執行數") & ""), 0)
        If totalMoney > 0 Then
            Per_11.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("決標未執行數") & "") / totalMoney * 100, -2)
        Else
            Per_11.InnerText = 0
        End If

        Val_12.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("標餘款") & ""), 0)
        If totalMoney > 0 Then
            Per_12.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("標餘款") & "") / totalMoney * 100, -2)
        Else
            Per_12.InnerText = 0
        End If

        Val_13.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("繳回款") & ""), 0)
        If totalMoney > 0 Then
            Per_13.InnerText = Format_Number(Val(BgtDT.Rows(0).Item("繳回款") & "") / totalMoney * 100, -2)
        Else
            Per_13.InnerText = 0
        End If

    End Function

    Private Sub DDLAccKind_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DDLAccKind.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Adds plans from GetLastPlanCodeSQL with every default and GetFlag 2 to DDLPlanName, one item
    ''' per row, built from the row's first two columns. The default ":" join makes each code
    ''' "year:plan", matching the other plan items.
    ''' </summary>
    Private Sub GetPreviousPlan()
        Dim DT As DataTable, Idx As Integer
        DT = ToolsFun.MsDbFun.GetDbTable(GetLastPlanCodeSQL(
                                          GetFlag:=2))

        For Idx = 0 To DT.Rows.Count - 1
            ToolsFun.WebDDListFun.AddItem(DDLPlanName.Items, DT.Rows(Idx).Item(0), DT.Rows(Idx).Item(1))
        Next

    End Sub

    ''' <summary>
    ''' Builds SQL that lists plans named by actVisa rows whose actMain acmYear is later than the
    ''' row's outlay year. An outlay year of 0 matches any plan year, and an empty plan code matches
    ''' any plan. The optional arguments add filters; GetFlag decides whether child plans (B) and
    ''' leaf plans count.
    ''' </summary>
    Public Shared Function GetLastPlanCodeSQL(Optional ByVal WorkYear As Integer = 0, Optional ByVal DepCode As String = Nothing,
                                              Optional ByVal TeamKind As String = Nothing, Optional ByVal OutlayCode As String = Nothing,
                                              Optional ByVal LevelStr As String = Nothing, Optional ByVal DateStr As String = Nothing,
                                              Optional ByVal oulYear As Integer = 0, Optional ByVal Code As String = Nothing,
                                              Optional ByVal SelectField As String = Nothing, Optional ByVal Filter As String = Nothing,
                                              Optional ByVal GetFlag As Integer = 1, Optional ByVal FullNameFlag As Boolean = False,
                                              Optional ByVal JoinCodeFlag As String = ":") As String
        Dim SqlStr As String
        ' A SelectField that does not start with "," replaces the whole select list. One that does
        ' is appended after the built Code and Name columns.
        If SelectField <> Nothing AndAlso Not SelectField.StartsWith(",") Then
            SqlStr = "SELECT " & SelectField
        Else
            ' With a join flag the Code column becomes the plan year, the flag and the plan code,
            ' such as "112:A01", with any quote in the flag doubled.
            If JoinCodeFlag <> "" Then
                SqlStr = "SELECT DISTINCT LTRIM(STR(A.codCodeVer))+'" & JoinCodeFlag.Replace("'", "''") & "'+"
            Else
                SqlStr = "SELECT DISTINCT "
            End If
            If FullNameFlag Then
                SqlStr &= "A.plnPlanCode as Code,A.plnPlanCode +' '+'('+ Convert(varchar(3) ,A.codCodeVer)+'年度)'+CASE WHEN C.plnPlanCode IS NULL THEN A.plnPlanName WHEN C.plnPlanCode IS NOT NULL THEN C.plnPlanName + '－' + A.plnPlanName END As Name "
            Else
                SqlStr &= "A.plnPlanCode as Code,A.plnPlanCode +' '+'('+Convert(varchar(3) ,A.codCodeVer)+'年度)'+A.plnPlanName as Name"
            End If
            If SelectField <> Nothing Then SqlStr &= SelectField
        End If
        ' The year join and the plan-prefix LIKE let one visa row match a plan and all its
        ' ancestors. A visa plan "A0102" matches plans "A01" and "A0102".
        SqlStr &= " FROM actVisa W JOIN actMain M ON M.acmYear=W.acmYear and M.acmNo=W.acmNo And W.acmYear>W.acvOutlayYear JOIN codPlanCode A ON (W.acvOutlayYear=0 or W.acvOutlayYear=A.codCodeVer) AND (W.acvPlanCode='' or  W.acvPlanCode Like A.plnPlanCode+'%')"
        ' B holds the children of plan A: rows of the same year whose code begins with A's code
        ' plus at least one more character.
        If GetFlag > 0 Then
            SqlStr &= " LEFT OUTER JOIN codPlanCode B ON A.codCodeVer=B.codCodeVer AND B.plnPlanCode LIKE A.plnPlanCode + '_%'"
            If LevelStr <> Nothing Then
                If atoi(LevelStr) <> 0 Then
                    ' This text is added to the ON clause of the B join just opened, so here the
                    ' level limit decides which child rows join. The WhereStr copy filters the
                    ' result.
                    SqlStr = SqlStr & " AND A.plnLevel >=" & atoi(LevelStr) & " "
                Else
                    ' A LevelStr that atoi turns into 0 is pasted in as it stands after
                    ' "A.plnLevel", so it must be a full comparison, for example "= 2".
                    SqlStr = SqlStr & " AND A.plnLevel " & LevelStr & " "
                End If
            End If
        End If
        ' C is the parent one level above A, used to put the parent's name before the plan name in
        ' the full-name form.
        If FullNameFlag Then SqlStr &= " LEFT OUTER JOIN codPlanCode C ON A.codCodeVer=C.codCodeVer AND A.plnPlanCode LIKE C.plnPlanCode + '_%' AND A.plnLevel = C.plnLevel + 1"
        Dim WhereStr As String = ""
        ' When Code, or else OutlayCode, holds the join flag, atoi of it replaces oulYear unless
        ' the result is 0.
        If JoinCodeFlag <> "" Then
            Dim CodeYear As Integer = 0
            If Code <> Nothing AndAlso Not Code.IndexOf(JoinCodeFlag) < 0 Then
                CodeYear = atoi(Code)
            ElseIf OutlayCode <> Nothing AndAlso Not OutlayCode.IndexOf(JoinCodeFlag) < 0 Then
                CodeYear = atoi(OutlayCode)
            End If
            If CodeYear <> 0 Then oulYear = CodeYear
        End If
        ' Without a work year, GetWorkCYear works it out from DateStr.
        If WorkYear = 0 Then WorkYear = GetWorkCYear(DateStr, 0)
        WhereStr = " W.acmYear=" & WorkYear
        ' DateStr "a,b" gives SDate from a and EDate from b; a single date gives both through
        ' StrToDate with 1 and 31. A plan is kept if created by EDate and either not stopped or
        ' stopped after SDate.
        If DateStr <> Nothing Then
            Dim SDate As String, EDate As String
            If Not DateStr.IndexOf(",") < 0 Then
                Dim DateArr() As String = DateStr.Split(",")
                SDate = StrToDate(DateArr(0), 1)
                EDate = StrToDate(DateArr(1), 31)
            Else
                SDate = StrToDate(DateStr, 1)
                EDate = StrToDate(DateStr, 31)
            End If
            WhereStr = WhereStr & "  AND (ISNULL( A.plnCreateDate,'')<='" & EDate & "' AND ( ISNULL(A.plnStopFlag,'')<>'Y' OR A.plnStopDate>'" & SDate & "')) "
        End If
        If Code <> Nothing Then
            ' When Code holds the flag, only the text after it goes into the LIKE, so "112:A01%"
            ' filters on 'A01%'. Split takes the flag's first character, and quotes are doubled.
            If JoinCodeFlag <> Nothing AndAlso Code <> Nothing AndAlso Not Code.IndexOf(JoinCodeFlag) < 0 Then
                WhereStr = WhereStr & " AND A.plnPlanCode Like '" & Code.Split(CChar(JoinCodeFlag))(1).Replace("'", "''") & "' "
            Else
                WhereStr = WhereStr & " AND A.plnPlanCode Like '" & Code.Replace("'", "''") & "' "
            End If
        End If
        If LevelStr <> Nothing Then
            If atoi(LevelStr) <> 0 Then
                WhereStr = WhereStr & " AND A.plnLevel >=" & atoi(LevelStr) & " "
            Else
                WhereStr = WhereStr & " AND A.plnLevel " & LevelStr & " "
            End If
        End If
        ' The department matches acmBgtUnitNo, or acmWorkUnitNo when the budget unit is empty.
        If DepCode <> Nothing Then WhereStr = WhereStr & " AND (IsNull(NullIF(M.acmBgtUnitNo,''),acmWorkUnitNo)='" & DepCode.Replace("'", "''") & "')"
        If OutlayCode <> Nothing Then
            If JoinCodeFlag <> Nothing AndAlso OutlayCode <> Nothing AndAlso Not OutlayCode.IndexOf(JoinCodeFlag) < 0 Then
                ' Visa rows with an empty outlay code pass the outlay filter whatever code is
                ' asked for.
                WhereStr = WhereStr & " AND (W.acvOutlayCode='' OR W.acvOutlayCode Like '" & OutlayCode.Split(CChar(JoinCodeFlag))(1).Replace("'", "''") & "')"
            Else
                WhereStr = WhereStr & " AND (W.acvOutlayCode='' OR W.acvOutlayCode Like '" & OutlayCode.Replace("'", "''") & "')"
            End If
        End If
        ' Filter is appended as raw SQL after AND.
        If Filter <> Nothing Then WhereStr = WhereStr & " AND " & Filter
        If WhereStr <> Nothing Then
            SqlStr = SqlStr & " WHERE (" & WhereStr & ")"
        Else
            SqlStr &= " WHERE 1=1 "
        End If
        If GetFlag = 2 Then
            ' GetFlag 2 adds an OR branch with the same conditions on child plan B. A plan is then
            ' kept when it or one of its children meets them; each " A." becomes " B.", so the
            ' filter must write columns with a space before "A.".
            SqlStr = SqlStr & " OR (" & WhereStr.Replace(" A.", " B.") & ")"
        ElseIf GetFlag = 1 Then
            ' GetFlag 1 keeps only plans with no child (B is NULL). With full names it also keeps
            ' plans that have a parent C.
            If FullNameFlag Then
                SqlStr &= " AND (C.plnPlanCode IS NOT NULL OR B.plnPlanCode IS NULL)"
            Else
                SqlStr &= " AND B.plnPlanCode IS NULL"
            End If
        End If
        Return SqlStr
    End Function

    ''' <summary>
    ''' Runs on a plan change. Choosing the "&lt;選擇其他計畫或用途科目&gt;" item widens the list to all the
    ''' department's plans plus earlier-year plans, then the outlay list is rebuilt for the selected
    ''' plan.
    ''' </summary>
    Private Sub DDLPlanName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DDLPlanName.SelectedIndexChanged
        Dim DefDateStr As String
        If DDLPlanName.SelectedItem.Text = "<選擇其他計畫或用途科目>" Then
            Try
                ' The special value is the plan code plus "%". With a year it loses the "%"
                ' ("112:A01%" → "112:A01"); without one it also gets the work year ("A01%" →
                ' "113:A01"). Setting a value the list lacks raises an exception, which the empty
                ' Catch ignores.
                If DDLPlanName.SelectedValue.IndexOf(":") > 0 Then
                    DDLPlanName.SelectedValue = Left(DDLPlanName.SelectedValue, DDLPlanName.SelectedValue.Length - 1)
                Else
                    DDLPlanName.SelectedValue = intDefYear & ":" & Left(DDLPlanName.SelectedValue, DDLPlanName.SelectedValue.Length - 1)
                End If


            Catch ex As Exception

            End Try
            ' The plan list is reloaded for the department, then GetPreviousPlan appends the plans
            ' charged from earlier outlay years.
            SetItems(DDLPlanName, DB.DbSum.DAT.codPlanOutlayDT.GetAccPlanCodeDT(DDLBgtDep.SelectedValue, Nothing, Nothing, 1, Nothing, 0, Nothing, Nothing, Nothing, 2, False, ":", Nothing), "......", Nothing, True, False)

            GetPreviousPlan()


        End If
        ' Same clamped date as in Page_Load, used as the validity date for the outlay list.
        DefDateStr = (intDefYear + 1911) & "/" & Date.Today.Month & "/" &
        IIf(Date.Today.Day > DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), Date.Today.Day)

        Dim PYear As String, PCode As String
        ' A "year:code" selection gives PYear and PCode. A value without a colon sets only PCode,
        ' and no selection gives year "0" and an empty code.
        If DDLPlanName.SelectedValue <> "" Then
            If DDLPlanName.SelectedValue.IndexOf(":") > 0 Then
                PYear = DDLPlanName.SelectedValue.Split(":")(0)
                PCode = DDLPlanName.SelectedValue.Split(":")(1)
            Else
                PCode = DDLPlanName.SelectedValue
            End If
        Else
            PYear = "0"
            PCode = ""
        End If

        ' strPlanCode is the plan parsed in Page_Load from the posted list. When it is set, the
        ' outlay list is limited to the selected plan; otherwise it shows every outlay code of the
        ' department for year 0.
        If Not strPlanCode = "" Then
            SetItems(DDLOulName, GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " +
                  "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", PYear, DDLBgtDep.SelectedValue, PCode, Nothing, DefDateStr,
                  Nothing, ":", True, Nothing, Nothing, Nothing, True), "......", Nothing, False, False) '用途科目
        Else
            SetItems(DDLOulName, GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " +
                 "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", 0, DDLBgtDep.SelectedValue, Nothing, Nothing, DefDateStr,
                 Nothing, ":", True, Nothing, Nothing, Nothing, True), "......", Nothing, False, False) '用途科目
        End If

    End Sub
    ''' <summary>
    ''' Also called from Page_Load's first load with a Nothing sender. When CBBgt is checked, it
    ''' narrows the filters with GetHaveBgtValV1, reselects the lists and rebuilds the outlay list;
    ''' it always ends by calling ShowData.
    ''' </summary>
    Protected Sub Submit1_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Submit1.ServerClick
        Dim DefDateStr As String

        DefDateStr = (intDefYear + 1911) & "/" & Date.Today.Month & "/" &
        IIf(Date.Today.Day > DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), Date.Today.Day)

        If Me.CBBgt.Checked Then    'checkBox1 - 有經費科目
            ' The str fields are passed to GetHaveBgtValV1, and the lists below are reselected
            ' from their values after the call.
            GetHaveBgtValV1(Nothing, Nothing, -1, -1, intDefYear, Nothing, strOulYear, strBgtSource, strAccKind, strBgtDep, strWorkDep, strBizCode, strPlanCode, strOulCode, False)

            ' FindIdx looks up each list by the matching field. The plan and business lists hold
            ' "year:code" values, so a bare code is matched as it stands.
            DDLWorkDep.SelectedIndex = FindIdx(DDLWorkDep.Items, strWorkDep & "")
            DDLBgtDep.SelectedIndex = FindIdx(DDLBgtDep.Items, strBgtDep & "")
            DDLAccKind.SelectedIndex = FindIdx(DDLAccKind.Items, strAccKind & "")
            DDLBgtSource.SelectedIndex = FindIdx(DDLBgtSource.Items, strBgtSource & "")
            DDLBizName.SelectedIndex = FindIdx(DDLBizName.Items, strBizCode & "")
            DDLPlanName.SelectedIndex = FindIdx(DDLPlanName.Items, strPlanCode & "")

            Dim intPlanYear As Integer = 0
            Dim strPlan As String = ""
            ' Only a selected value with exactly one colon gives a plan year and code; otherwise
            ' year 0 and an empty plan are used.
            If DDLPlanName.SelectedValue <> "" Then  '項下有不同的計畫時
                Dim OulStr() As String = DDLPlanName.SelectedValue.Split(":")
                If UBound(OulStr) = 1 Then
                    intPlanYear = Val(OulStr(0))
                    strPlan = OulStr(1)
                End If
            End If

            ' On the first load (Nothing sender) the outlay list is also limited to the passed
            ' outlay code. A real button click lists every outlay code under the plan.
            If sender Is Nothing Then
                SetItems(DDLOulName, GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " +
                      "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", intPlanYear, DDLBgtDep.SelectedValue, strPlan, strOulCode, DefDateStr,
                      Nothing, ":", True, 2, Nothing, Nothing, True), "......", Nothing, True, False) '用途科目
            Else
                SetItems(DDLOulName, GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " +
                     "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", intPlanYear, DDLBgtDep.SelectedValue, strPlan, Nothing, DefDateStr,
                     Nothing, ":", True, 2, Nothing, Nothing, True), "......", Nothing, False, False) '用途科目
            End If

            ' The outlay list is reselected with strOulCode as it stands, without adding the year.
            DDLOulName.SelectedIndex = FindIdx(DDLOulName.Items, strOulCode & "")

        End If

        ' The totals are recomputed whether or not CBBgt is checked.
        ShowData()
    End Sub

    ''' <summary>
    ''' Fires only in modes "2" and "3", where the list posts back. It refills the plan, business
    ''' and outlay lists for the new department, keeping the current year and codes where they still
    ''' exist.
    ''' </summary>
    Protected Sub DDLBgtDep_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DDLBgtDep.SelectedIndexChanged
        Dim DefDateStr As String

        DefDateStr = (intDefYear + 1911) & "/" & Date.Today.Month & "/" &
            IIf(Date.Today.Day > DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), DateTime.DaysInMonth(intDefYear + 1911, Date.Today.Month), Date.Today.Day)
        ' The plan list is reloaded for the department with year 0, and the "<選擇其他計畫或用途科目>" item
        ' is added again since SetItems replaces the items.
        SetItems(DDLPlanName, DB.DbSum.DAT.codPlanOutlayDT.GetAccPlanCodeDT(DDLBgtDep.SelectedValue, Nothing, Nothing, 1, Nothing, 0, Nothing, Nothing, Nothing, 2, False, ":", Nothing), "......", Nothing, False, False)
        DDLPlanName.Items.Add(New ListItem("<選擇其他計畫或用途科目>", strPlanCode + "%"))
        SetItems(DDLBizName, GetDepBizDT(, strOulYear, , DDLBgtDep.SelectedValue, DefDateStr), "......", Nothing, False, True) '事務名稱
        SetItems(DDLOulName, GetDepPlanOutlayDT(" DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " +
                          "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name ", strOulYear, DDLBgtDep.SelectedValue, strPlanCode, strOulCode, DefDateStr,
                          Nothing, ":", True, Nothing, Nothing, Nothing, True), "......", Nothing, False, False) '用途科目

        ' Outlay values are "year:code", so a bare strOulCode gets strOulYear in front before the
        ' lookup, as in Page_Load.
        If strOulCode.IndexOf(":") > 0 Then '原始(含年度)
            DDLOulName.SelectedIndex = FindIdx(DDLOulName.Items, strOulCode & "")
        Else
            DDLOulName.SelectedIndex = FindIdx(DDLOulName.Items, strOulYear & ":" & strOulCode & "") '原始(含年度)
        End If

    End Sub

End Class
