Namespace sysMenu.DAT

    Public Class sysMenuBZ

        ''' <summary>
        ''' True when the menu table holds MenuID.
        ''' </summary>
        Public Shared Function CheckMenuID(ByVal MenuID As String) As Boolean
            Dim pm As New ParameterCollection
            pm.Add("@MenuID", MenuID)
            Return GetDbTable("SELECT mnuMenuID FROM sysMenu WHERE mnuMenuID=@MenuID", pm).Rows.Count > 0
        End Function

    End Class

End Namespace
