Public Class StrFun

    ''' <summary>
    ''' The leading whole number of Value: "112:A01" gives 112, "= 2" gives 0.
    ''' </summary>
    Public Shared Function atoi(ByVal Value As Object) As Integer
        Dim M As Match = Regex.Match(Value & "", "^\s*[-+]?\d+")
        Return If(M.Success, CInt(M.Value), 0)
    End Function

    ''' <summary>
    ''' Value with thousands separators. Digits >= 0 gives exactly that many decimals, Digits &lt; 0
    ''' up to -Digits decimals with trailing zeros dropped.
    ''' </summary>
    Public Shared Function Format_Number(ByVal Value As Double, ByVal Digits As Integer) As String
        If Digits >= 0 Then Return Value.ToString("N" & Digits, CultureInfo.InvariantCulture)
        Return Value.ToString("#,##0." & New String("#"c, -Digits), CultureInfo.InvariantCulture)
    End Function

End Class
