''' <summary>
''' The rules the jobs rest on, each through the running page and the sample rows.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' Y is the ROC year (Gregorian year minus 1911) that prefixes the page's list values, such as
    ''' "Y:A01".
    ''' </summary>
    Shared ReadOnly Y As Integer = PageClient.Y

    <Fact>
    Public Sub StatisticDateKeepsBudgetRowsUpToIt()
        ' An ROC year with no day means that month's last day; budget row 7 is dated in September.
        Dim Page = New PageClient("menuid=ACT001&myBgtDep=D01").Post(New With {.TBEDate = Y & "/6"})
        Assert.Equal("1,000,000", Page.Cells("Val_1"))
        ' The ROC year Y is shown back as a Gregorian date, so Y & "/6" becomes Date.Today.Year &
        ' "/06/30".
        Assert.Contains("title=""統計日:" & Date.Today.Year & "/06/30""", Page.Tag("Val_1"))
    End Sub

    <Fact>
    Public Sub VisaAndPayListsKeepTheirDocumentStatuses()
        ' Both posts reuse this one page; each Post rebuilds the form from the last answer, so
        ' only the named lists change between them.
        Dim Page As New PageClient("menuid=ACT001&myBgtDep=D01")
        ' "10, 6": visas 1, 4 and 5.
        Assert.Equal("100,000|400,000", Page.Post(New With {.DDLVisa = "0", .DDLPay = "1"}).Cells("Val_5", "Val_8"))
        ' "1, 60": visas 2 and 3.
        Assert.Equal("230,000|330,000", Page.Post(New With {.DDLVisa = "1", .DDLPay = "0"}).Cells("Val_5", "Val_8"))
    End Sub

    <Fact>
    Public Sub TeamDepartmentSourceAndBusinessItemFilters()
        Dim All As New PageClient("menuid=ACT001&mod=2")
        Assert.Equal("300,000|50,000", All.Post(New With {.DDLTeamName = "T2"}).Cells("Val_1", "Val_8"))
        ' Posting an empty string clears the team filter kept from the previous post; Nothing
        ' would drop the field instead.
        Assert.Equal("500,000|100,000", All.Post(New With {.DDLTeamName = "", .DDLBizName = Y & ":B2"}).Cells("Val_1", "Val_8"))
        Dim D01 As New PageClient("menuid=ACT001&myBgtDep=D01")
        Assert.Equal("100,000|40,000", D01.Post(New With {.DDLWorkDep = "D02"}).Cells("Val_1", "Val_8"))
        ' DDLWorkDep is reset to "" for the same reason, so only the source filter applies.
        Assert.Equal("0|200,000|0", D01.Post(New With {.DDLWorkDep = "", .DDLBgtSource = Y & ":5"}).Cells("Val_1", "Val_2", "Val_8"))
    End Sub

    <Fact>
    Public Sub APlanKeepsItsOwnRowsAndThoseOfItsChildPlans()
        Dim Page As New PageClient("menuid=ACT001&myBgtDep=D01")
        ' A01 adds A0101's 1,000,000 and 630,000 to the 100,000 and 40,000 of budget row 7 (plan
        ' A0102), giving 1,100,000 and 670,000.
        Assert.Equal("1,100,000|670,000", Page.Post(New With {.DDLPlanName = Y & ":A01"}).Cells("Val_1", "Val_8"))
        Assert.Equal("1,000,000|630,000", Page.Post(New With {.DDLPlanName = Y & ":A0101"}).Cells("Val_1", "Val_8"))
    End Sub
End Class
