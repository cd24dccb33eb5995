''' <summary>
''' Drives ShowBudget1.aspx (at PAGE_URL) as a browser does: a GET, then POSTs back with the form's
''' hidden fields, text boxes, checked boxes and selected list values.
''' </summary>
Public Class PageClient
    Shared ReadOnly Http As New HttpClient
    Shared ReadOnly Url As String = If(Environment.GetEnvironmentVariable("PAGE_URL"), "http://127.0.0.1:8080/ShowBudget1.aspx")
    ''' <summary>The work year of the page and the sample rows.</summary>
    Public Shared ReadOnly Y As Integer = Date.Today.Year - 1911
    ReadOnly Query As String
    Public Html As String

    Sub New(ByVal Query As String)
        Me.Query = Query
        Html = Http.GetStringAsync(Url & "?" & Query).Result
    End Sub

    ''' <summary>
    ''' Posts the form back with Changes (Nothing unchecks a box). Target names the list whose change
    ''' posts back; without it 查詢 is pressed.
    ''' </summary>
    Function Post(ByVal Changes As Object, Optional ByVal Target As String = Nothing) As PageClient
        Dim Form As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim Name As String = Attr(M.Value, "name"), Type As String = Attr(M.Value, "type")
            If Type = "hidden" OrElse Type = "text" OrElse (Type = "checkbox" AndAlso M.Value.Contains("checked")) Then
                Form(Name) = If(Type = "checkbox", "on", Attr(M.Value, "value"))
            End If
        Next
        For Each M As Match In Regex.Matches(Html, "<select name=""(\w+)""")
            Form(M.Groups(1).Value) = Selected(M.Groups(1).Value)
        Next
        For Each P In Changes.GetType().GetProperties()
            Form(P.Name) = P.GetValue(Changes)
            If Form(P.Name) Is Nothing Then Form.Remove(P.Name)
        Next
        If Target Is Nothing Then Form("Submit1") = "查詢" Else Form("__EVENTTARGET") = Target
        Dim Answer = Http.PostAsync(Url & "?" & Query, New FormUrlEncodedContent(Form)).Result
        Html = Answer.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
        Return Me
    End Function

    Shared Function Attr(ByVal Tag As String, ByVal Name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Tag, " " & Name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The texts of the named cells, joined with "|".</summary>
    Function Cells(ParamArray Ids() As String) As String
        Return String.Join("|", Ids.Select(Function(Id) Regex.Match(Html, "<span id=""" & Id & """[^>]*>([^<]*)<").Groups(1).Value))
    End Function

    ''' <summary>The opening tag of the element with this id.</summary>
    Function Tag(ByVal Id As String) As String
        Return Regex.Match(Html, "<\w+ [^>]*id=""" & Id & """[^>]*>").Value
    End Function

    Function Options(ByVal List As String) As String
        Dim Body As String = Regex.Match(Html, "<select name=""" & List & """.*?</select>", RegexOptions.Singleline).Value
        Return String.Join("|", Regex.Matches(Body, "<option [^>]*>").Select(Function(M) Attr(M.Value, "value")))
    End Function

    ''' <summary>The selected value of a list; the first one when none is marked, as a browser does.</summary>
    Function Selected(ByVal List As String) As String
        Dim Body As String = Regex.Match(Html, "<select name=""" & List & """.*?</select>", RegexOptions.Singleline).Value
        Dim M As Match = Regex.Match(Body, "<option selected=""selected"" [^>]*>")
        Return If(M.Success, Attr(M.Value, "value"), Options(List).Split("|"c)(0))
    End Function
End Class
