Public Class WebDDListFun

    ''' <summary>
    ''' Fills List from the Code and Name columns (the first two) of DT, after one first item
    ''' FirstText (value FirstValue) when FirstText is not Nothing. KeepSelected selects the value
    ''' selected before again when it is still there; ShowCode shows "Code Name" as the text.
    ''' </summary>
    Public Shared Sub SetItems(ByVal List As ListControl, ByVal DT As DataTable, ByVal FirstText As String,
                               ByVal FirstValue As String, ByVal KeepSelected As Boolean, ByVal ShowCode As Boolean)
        Dim OldValue As String = List.SelectedValue, Idx As Integer
        List.Items.Clear()
        If FirstText IsNot Nothing Then AddItem(List.Items, FirstValue & "", FirstText)
        For Each Row As DataRow In DT.Rows
            AddItem(List.Items, Row(0) & "", If(ShowCode, Row(0) & " " & Row(1), Row(1) & ""))
        Next
        Idx = FindIdx(List.Items, OldValue)
        If KeepSelected AndAlso Idx >= 0 Then List.SelectedIndex = Idx
    End Sub

    ''' <summary>
    ''' The index of the item with value Value, or -1.
    ''' </summary>
    Public Shared Function FindIdx(ByVal Items As ListItemCollection, ByVal Value As String) As Integer
        Return Items.IndexOf(Items.FindByValue(Value))
    End Function

    Public Shared Sub AddItem(ByVal Items As ListItemCollection, ByVal Value As String, ByVal Text As String)
        Items.Add(New ListItem(Text, Value))
    End Sub

End Class
