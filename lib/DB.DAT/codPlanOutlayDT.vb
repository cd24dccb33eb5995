Namespace DbSum.DAT

    Public Class codPlanOutlayDT

        ''' <summary>
        ''' The twin of the page's GetLastPlanCodeSQL over the plans (alias A) that the budget of
        ''' DepCode in the work year is charged to, a plan also standing for its parent plans. Code
        ''' comes out as "codeVer:planCode" with JoinCodeFlag ":". A LevelStr read as a number n keeps
        ''' plnLevel >= n, Code is matched with LIKE, OulYear keeps that code version. GetFlag 1 keeps
        ''' only plans without a child plan, and 2 also accepts plans whose child plan meets the
        ''' conditions.
        ''' </summary>
        Public Shared Function GetAccPlanCodeDT(ByVal DepCode As String, ByVal Arg2 As String, ByVal Arg3 As String,
                                                ByVal LevelStr As String, ByVal DateStr As String, ByVal OulYear As Integer,
                                                ByVal Code As String, ByVal Arg8 As String, ByVal Arg9 As String,
                                                ByVal GetFlag As Integer, ByVal Arg11 As Boolean, ByVal JoinCodeFlag As String,
                                                ByVal Conn As SqlConnection) As DataTable
            Dim pm As New ParameterCollection, SqlStr As String, WhereStr As String = ""
            SqlStr = "SELECT DISTINCT " & VerPrefix(pm, "A.codCodeVer", JoinCodeFlag) &
                "A.plnPlanCode as Code,A.plnPlanCode +' '+'('+Convert(varchar(3) ,A.codCodeVer)+'年度)'+A.plnPlanName as Name" &
                " FROM bgtBudget W JOIN codPlanCode A ON W.bgtOutlayYear=A.codCodeVer AND W.bgtPlanCode Like A.plnPlanCode+'%'"
            AddFilter(WhereStr, pm, "A.plnLevel >={0}", atoi(LevelStr))
            If GetFlag > 0 Then SqlStr &= " LEFT OUTER JOIN codPlanCode B ON A.codCodeVer=B.codCodeVer AND B.plnPlanCode LIKE A.plnPlanCode + '_%'" & WhereStr
            WhereStr = " W.bgtYear=@Year" & WhereStr
            pm.Add("@Year", GetWorkCYear(DateStr, 0))
            AddFilter(WhereStr, pm, "A.plnPlanCode Like {0}", CodePart(Code, JoinCodeFlag))
            AddFilter(WhereStr, pm, "W.bgtBgtUnitNo={0}", DepCode)
            AddFilter(WhereStr, pm, "A.codCodeVer={0}", OulYear)
            SqlStr &= " WHERE (" & WhereStr & ")"
            If GetFlag = 2 Then
                ' Every A. in WhereStr has a space in front of it, so the Replace moves the whole
                ' condition onto the child plan B.
                SqlStr &= " OR (" & WhereStr.Replace(" A.", " B.") & ")"
            ElseIf GetFlag = 1 Then
                SqlStr &= " AND B.plnPlanCode IS NULL"
            End If
            Return GetDbTable(SqlStr & " ORDER BY 1", pm, Conn)
        End Function

    End Class

End Namespace
