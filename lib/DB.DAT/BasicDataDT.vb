Namespace BasicData.DAT

    ''' <summary>
    ''' Shared lookups over the basic data tables, each returning Code and Name columns that
    ''' SetItems can load into a list.
    ''' </summary>
    Public Class BasicDataDT

        ''' <summary>
        ''' The teams, as Code and Name.
        ''' </summary>
        Public Shared Function GetTeamDT(Optional ByVal Arg1 As String = Nothing, Optional ByVal Arg2 As String = Nothing,
                                         Optional ByVal Arg3 As String = Nothing, Optional ByVal DateStr As String = Nothing) As DataTable
            ' Every team comes back, ordered by team number.
            Return GetDbTable("SELECT temTeamNo AS Code, temTeamName AS Name FROM basTeam ORDER BY temTeamNo")
        End Function

        ''' <summary>
        ''' The departments, as Code and Name; only DepCode when it is given.
        ''' </summary>
        Public Shared Function GetDepDT(Optional ByVal Arg1 As String = Nothing, Optional ByVal DepCode As String = Nothing,
                                        Optional ByVal Arg3 As String = Nothing, Optional ByVal DateStr As String = Nothing) As DataTable
            ' Starting with WHERE 1=1 lets each AddFilter append its AND condition without
            ' checking whether it is the first.
            Dim pm As New ParameterCollection, WhereStr As String = " WHERE 1=1"
            ' An empty or Nothing DepCode adds no condition, so all departments come back;
            ' otherwise DepCode is bound as @P0, since pm is still empty.
            AddFilter(WhereStr, pm, "untUnitNo={0}", DepCode)
            ' The same pm must reach GetDbTable so that the @P0 in WhereStr has its value.
            Return GetDbTable("SELECT untUnitNo AS Code, untUnitName AS Name FROM basUnit" & WhereStr & " ORDER BY untUnitNo", pm)
        End Function

    End Class

End Namespace
