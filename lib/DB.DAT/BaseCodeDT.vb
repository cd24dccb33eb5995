Namespace LSBAct.DAT

    Public Class BaseCodeDT

        ''' <summary>
        ''' 用途別, as Code and Name.
        ''' </summary>
        Public Shared Function GetAccKindDT() As DataTable
            Return GetDbTable("SELECT ackAccKind AS Code, ackAccKindName AS Name FROM codAccKind ORDER BY ackAccKind")
        End Function

        ''' <summary>
        ''' 科目來源 of the code version Year. With JoinCodeFlag the Code is "ver" &amp; JoinCodeFlag &amp; "code".
        ''' </summary>
        Public Shared Function GetBgtSourceDT(Optional ByVal Arg1 As String = Nothing, Optional ByVal Year As Integer = 0,
                                              Optional ByVal Arg3 As String = Nothing, Optional ByVal Arg4 As String = Nothing,
                                              Optional ByVal Arg5 As Integer = 0, Optional ByVal Arg6 As String = Nothing,
                                              Optional ByVal JoinCodeFlag As String = "") As DataTable
            Dim pm As New ParameterCollection
            pm.Add("@Year", Year)
            Return GetDbTable("SELECT " & VerPrefix(pm, "codCodeVer", JoinCodeFlag) & "bgsBgtSourceCode AS Code, bgsBgtSourceName AS Name " &
                              "FROM codBgtSource WHERE codCodeVer=@Year ORDER BY bgsBgtSourceCode", pm)
        End Function

        ''' <summary>
        ''' 事務 of the department DepCode (all when it is empty), Code as "ver:bizCode". OulYear 0 or
        ''' empty gives every code version.
        ''' </summary>
        Public Shared Function GetDepBizDT(Optional ByVal Arg1 As String = Nothing, Optional ByVal OulYear As String = Nothing,
                                           Optional ByVal Arg3 As String = Nothing, Optional ByVal DepCode As String = Nothing,
                                           Optional ByVal DateStr As String = Nothing) As DataTable
            Dim pm As New ParameterCollection, WhereStr As String = " WHERE 1=1"
            AddFilter(WhereStr, pm, "codCodeVer={0}", atoi(OulYear))
            AddFilter(WhereStr, pm, "untUnitNo={0}", DepCode)
            Return GetDbTable("SELECT LTRIM(STR(codCodeVer))+':'+bizBizCode AS Code, bizBizName AS Name FROM codBiz" & WhereStr &
                              " ORDER BY codCodeVer, bizBizCode", pm)
        End Function

        ''' <summary>
        ''' The outlay codes (alias A) that the budget of DepCode holds, in the work year of DateStr,
        ''' under PlanCode (and its child plans with GetFlag 2), optionally only OutlayCode and only
        ''' code version OulYear. A SelectField that does not start with a comma replaces the select
        ''' list; one that does is added after Code and Name.
        ''' </summary>
        Public Shared Function GetDepPlanOutlayDT(ByVal SelectField As String, ByVal OulYear As String, ByVal DepCode As String,
                                                  ByVal PlanCode As String, ByVal OutlayCode As String, ByVal DateStr As String,
                                                  ByVal Arg7 As String, ByVal JoinCodeFlag As String, ByVal Arg9 As Boolean,
                                                  ByVal GetFlag As Integer, ByVal Arg11 As String, ByVal Arg12 As String,
                                                  ByVal Arg13 As Boolean) As DataTable
            Dim pm As New ParameterCollection, SqlStr As String
            If SelectField <> Nothing AndAlso Not SelectField.StartsWith(",") Then
                SqlStr = "SELECT " & SelectField
            Else
                SqlStr = "SELECT DISTINCT " & VerPrefix(pm, "A.codCodeVer", JoinCodeFlag) &
                    "A.oulOutlayCode AS Code, A.oulOutlayName AS Name" & SelectField
            End If
            SqlStr &= " FROM codOutlayCode A JOIN bgtBudget B ON B.bgtOutlayYear=A.codCodeVer AND B.bgtOutlayCode=A.oulOutlayCode" &
                BudgetWhere(pm, Nothing, GetWorkCYear(DateStr), Nothing, atoi(OulYear), Nothing, Nothing, DepCode, Nothing, Nothing, Nothing, Nothing)
            AddFilter(SqlStr, pm, If(GetFlag = 2, "B.bgtPlanCode LIKE {0}", "B.bgtPlanCode={0}"), CodePart(PlanCode, JoinCodeFlag), If(GetFlag = 2, "%", ""))
            AddFilter(SqlStr, pm, "A.oulOutlayCode={0}", CodePart(OutlayCode, JoinCodeFlag))
            Return GetDbTable(SqlStr & " ORDER BY 1", pm)
        End Function

    End Class

End Namespace
