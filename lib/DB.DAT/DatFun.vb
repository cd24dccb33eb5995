''' <summary>
''' Pieces of SQL that the data layer's functions share.
''' </summary>
Friend Module DatFun

    ''' <summary>
    ''' The part of Code after Flag, so "115:A01" gives "A01"; a code without Flag stays whole.
    ''' </summary>
    Function CodePart(ByVal Code As String, Optional ByVal Flag As String = ":") As String
        Code = Code & ""
        If Flag = "" OrElse Code.IndexOf(Flag) < 0 Then Return Code
        Return Code.Substring(Code.IndexOf(Flag) + Flag.Length)
    End Function

    ''' <summary>
    ''' The start of a Code column that puts the code version VerField and JoinCodeFlag (a parameter of
    ''' pm) in front of the code, as in "115:A01"; empty without JoinCodeFlag.
    ''' </summary>
    Function VerPrefix(ByVal pm As ParameterCollection, ByVal VerField As String, ByVal JoinCodeFlag As String) As String
        If JoinCodeFlag = "" Then Return ""
        pm("@Flag") = JoinCodeFlag
        Return "LTRIM(STR(" & VerField & "))+@Flag+"
    End Function

    ''' <summary>
    ''' Adds " AND " &amp; Condition to WhereStr, with {0} standing for a new parameter of pm that
    ''' holds Value (and Suffix after it). An empty Value, or an Integer 0, adds nothing.
    ''' </summary>
    Sub AddFilter(ByRef WhereStr As String, ByVal pm As ParameterCollection, ByVal Condition As String,
                  ByVal Value As Object, Optional ByVal Suffix As String = "")
        If Value & "" = "" OrElse Value.Equals(0) Then Return
        WhereStr &= " AND " & String.Format(Condition, NewParam(pm, If(Suffix = "", Value, Value & Suffix)))
    End Sub

    ''' <summary>
    ''' Adds Value to pm under a new name, and returns the name.
    ''' </summary>
    Function NewParam(ByVal pm As ParameterCollection, ByVal Value As Object) As String
        Dim Name As String = "@P" & pm.Count
        pm.Add(Name, Value)
        Return Name
    End Function

    ''' <summary>
    ''' The WHERE clause over the budget rows (alias B) of work year Year, with each filter that is
    ''' given. Team keeps the budget departments of that team; a plan or an outlay code also
    ''' matches its child codes; DateStr keeps the rows dated on or before it.
    ''' </summary>
    Function BudgetWhere(ByVal pm As ParameterCollection, ByVal DateStr As String, ByVal Year As Integer, ByVal Team As String,
                         ByVal OulYear As Integer, ByVal BgtSource As String, ByVal AccKind As String, ByVal BgtDep As String,
                         ByVal WorkDep As String, ByVal Biz As String, ByVal Plan As String, ByVal Oul As String) As String
        Dim WhereStr As String = " WHERE B.bgtYear=@Year"
        pm.Add("@Year", Year)
        AddFilter(WhereStr, pm, "B.bgtBgtUnitNo IN (SELECT untUnitNo FROM basUnit WHERE temTeamNo={0})", Team)
        AddFilter(WhereStr, pm, "B.bgtOutlayYear={0}", OulYear)
        AddFilter(WhereStr, pm, "B.bgtBgtSourceCode={0}", CodePart(BgtSource))
        AddFilter(WhereStr, pm, "B.bgtAccKind={0}", CodePart(AccKind))
        AddFilter(WhereStr, pm, "B.bgtBgtUnitNo={0}", BgtDep)
        AddFilter(WhereStr, pm, "B.bgtWorkUnitNo={0}", WorkDep)
        AddFilter(WhereStr, pm, "B.bgtBizCode={0}", CodePart(Biz))
        AddFilter(WhereStr, pm, "B.bgtPlanCode LIKE {0}", CodePart(Plan), "%")
        AddFilter(WhereStr, pm, "B.bgtOutlayCode LIKE {0}", CodePart(Oul), "%")
        AddFilter(WhereStr, pm, "B.bgtDate<={0}", StrToDate(DateStr, 31))
        Return WhereStr
    End Function

End Module
