''' <summary>
''' One test a job of ShowBudget1.aspx, through the running page and the sample rows of db/sample.sql
''' (work year Y; department D01 unless a test says otherwise).
''' </summary>
Public Class JobTests
    Shared ReadOnly Y As Integer = PageClient.Y
    ' The December allocation of budget row 1 counts only once the page's month reaches 12.
    Shared ReadOnly Late As Boolean = Date.Today.Month = 12

    <Fact>
    Public Sub OpeningWithFiltersShowsTheirFigures()
        Dim Page As New PageClient("menuid=ACT001&myBgtDep=D01&myOul=" & Y & ":0201")
        Assert.Equal(Y & ":0201", Page.Selected("DDLOulName"))
        ' Budget rows 1-6: 原預算 1,000,000 (kinds 1, 2, 4 and source 5 left out), source 5 adds 200,000,
        ' kind 4 moves -20,000 of which 30,000 勻支; 17,000 frozen, saved and cut. Visas 1-3.
        Assert.Equal("1,000,000|183,000|18.3|-50,000|-2|30,000|3", Page.Cells("Val_1", "Val_2", "Per_2", "Val_3", "Per_3", "Val_15", "Per_15"))
        Assert.Equal(If(Late, "500,000|50", "300,000|30"), Page.Cells("Val_4", "Per_4"))
        Assert.Equal("230,000|19.49|50,000|350,000|630,000|53.39|0.32|513,000|43.47|100,000|20,000|0",
                     Page.Cells("Val_5", "Per_5", "Val_6", "Val_7", "Val_8", "Per_8", "Val_9", "Val_10", "Per_10", "Val_11", "Val_12", "Val_13"))
    End Sub

    <Fact>
    Public Sub EmptyOrUnknownMenuIdShowsNothing()
        Assert.Equal("", New PageClient("menuid=NOPE&myBgtDep=D01").Html)
        Assert.Equal("", New PageClient("myBgtDep=D01").Html)
    End Sub

    <Fact>
    Public Sub QueryShowsTheChangedFiltersAndMarksANegativeBalance()
        ' 資本門 has no budget in D01 but visa 3 commits 80,000: no percentage fails on the 0 total.
        Dim Page = New PageClient("menuid=ACT001&myBgtDep=D01").Post(New With {.DDLAccKind = "2"})
        Assert.Equal("0|80,000|0|80,000|-80,000|0", Page.Cells("Val_1", "Val_5", "Per_5", "Val_8", "Val_10", "Per_10"))
        Assert.Contains("BACKGROUND-COLOR:red", Page.Tag("Val_10"))
        Assert.Contains("title="" 可動支餘額為負數!!""", Page.Tag("Table1"))
    End Sub

    <Fact>
    Public Sub HaveBudgetFillsTheOtherFiltersFromABudgetRow()
        Dim Page = New PageClient("menuid=ACT001&myBgtDep=D01").Post(New With {.DDLBgtSource = Y & ":80", .CBBgt = "on"})
        ' Budget row 7 is the one of source 80; visa 4 is charged to it.
        Assert.Equal("D02|1|" & Y & ":B1|" & Y & ":A0102|" & Y & ":0301",
                     String.Join("|", {"DDLWorkDep", "DDLAccKind", "DDLBizName", "DDLPlanName", "DDLOulName"}.Select(AddressOf Page.Selected)))
        Assert.Equal("100,000|40,000|5,000|60,000", Page.Cells("Val_1", "Val_8", "Val_13", "Val_10"))
    End Sub

    <Fact>
    Public Sub OtherPlansAddThePlansOfEarlierYearsAndAPlanRefillsTheOutlays()
        ' A plan code without its year lists that plan and its parent, and the outlays of its budget.
        Dim Page As New PageClient("menuid=ACT001&myBgtDep=D01&myPlan=A0102")
        Assert.Equal("|" & Y & ":A01|" & Y & ":A0102|A0102%", Page.Options("DDLPlanName"))
        Page.Post(New With {.DDLPlanName = "A0102%"}, "DDLPlanName")
        Assert.Equal("|" & Y & ":A01|" & Y & ":A0101|" & Y & ":A0102|" & (Y - 1) & ":P01", Page.Options("DDLPlanName"))
        Assert.Equal(Y & ":A0102", Page.Selected("DDLPlanName"))
        Assert.Equal("|" & Y & ":0301", Page.Options("DDLOulName"))
    End Sub

    <Fact>
    Public Sub ModTwoListsEveryDepartmentAndRebuildsTheListsForOne()
        Dim Page As New PageClient("menuid=ACT001&mod=2")
        Assert.Equal("|D01|D02|D03", Page.Options("DDLBgtDep"))
        Assert.Equal("1,900,000", Page.Cells("Val_1"))
        Page.Post(New With {.DDLBgtDep = "D02"}, "DDLBgtDep")
        Assert.Equal("|" & Y & ":C01|%", Page.Options("DDLPlanName"))
        Assert.Equal("|" & Y & ":B2", Page.Options("DDLBizName"))
        Assert.Equal("|" & Y & ":0301", Page.Options("DDLOulName"))
    End Sub
End Class
