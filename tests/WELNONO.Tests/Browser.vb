Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySqlConnector

''' <summary>
''' A browser's visit to the running program: keeps its session cookie and the last page, and posts
''' that page's form back the way a browser does.
''' </summary>
Public Class Browser
    Public Const Site As String = "http://127.0.0.1:8080"
    ' The attributes of a tag, whose quoted values may hold ">".
    Private Const Attributes As String = "(?:[^>""']|""[^""]*""|'[^']*')*"
    Private ReadOnly Client As HttpClient
    Public Property Address As Uri
    Public Property Page As String
    Public Property Status As HttpStatusCode
    Public Property Location As String

    Public Sub New()
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
        Client.DefaultRequestHeaders.Add("Accept-Language", "en-US")
    End Sub

    Public Function Open(ByVal path As String) As String
        Address = New Uri(New Uri(Site), path)
        Return Take(Client.GetAsync(Address).Result)
    End Function

    ''' <summary>
    ''' Posts the form of the page: its inputs and selected options with their values, then the
    ''' given name/value pairs over them (an image button as "Name.x", "1").
    ''' </summary>
    Public Function Submit(ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Page, "<input\b" & Attributes & ">", RegexOptions.IgnoreCase)
            Dim name As String = Attribute(input.Value, "name")
            Dim type As String = If(Attribute(input.Value, "type"), "text").ToLower()
            If name Is Nothing OrElse {"image", "button", "submit", "reset"}.Contains(type) Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(input.Value, "\bchecked\b") Then Continue For
            form(name) = WebUtility.HtmlDecode(If(Attribute(input.Value, "value"), ""))
        Next
        For Each sel As Match In Regex.Matches(Page, "<select\b" & Attributes & ">(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim chosen As Match = Regex.Match(sel.Groups(1).Value, "<option\b[^>]*\bselected\b[^>]*>", RegexOptions.IgnoreCase)
            If Not chosen.Success Then chosen = Regex.Match(sel.Groups(1).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If chosen.Success Then form(Attribute(sel.Value, "name")) = WebUtility.HtmlDecode(Attribute(chosen.Value, "value"))
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim action As String = Attribute(Regex.Match(Page, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Address = New Uri(Address, WebUtility.HtmlDecode(action))
        Return Take(Client.PostAsync(Address, New FormUrlEncodedContent(form)).Result)
    End Function

    ''' <summary>
    ''' The text inside the element with this id, or the value of the input with this id.
    ''' </summary>
    Public Function Text(ByVal id As String) As String
        Dim element As Match = Regex.Match(Page, "<(\w+)\b" & Attributes & "\bid=""" & id & """" & Attributes & ">", RegexOptions.IgnoreCase)
        If Not element.Success Then Return Nothing
        If element.Groups(1).Value.ToLower() = "input" Then Return WebUtility.HtmlDecode(If(Attribute(element.Value, "value"), ""))
        Dim rest As String = Page.Substring(element.Index + element.Length)
        Return WebUtility.HtmlDecode(rest.Substring(0, rest.IndexOf("</" & element.Groups(1).Value, StringComparison.OrdinalIgnoreCase)))
    End Function

    Private Function Take(ByVal response As HttpResponseMessage) As String
        Status = response.StatusCode
        Location = If(response.Headers.Location Is Nothing, Nothing, response.Headers.Location.ToString())
        Page = response.Content.ReadAsStringAsync().Result
        Return Page
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\b" & name & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value)
    End Function

    ''' <summary>
    ''' Logs in through the login page and returns the page it answers with.
    ''' </summary>
    Public Function LogIn(ByVal user As String, ByVal password As String) As String
        Open("/UI_login.aspx")
        Return Submit("TXTUserName", user, "TXTPassword", password, "ImageButton3.x", "1", "ImageButton3.y", "1")
    End Function

    ''' <summary>
    ''' The first column of the first row of a query on the program's database.
    ''' </summary>
    Public Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3307;Database=welnono;User ID=user;Password=welnono")
            cn.Open()
            Using cmd As New MySqlCommand(sql, cn)
                For Each value As Object In values
                    cmd.Parameters.Add(New MySqlParameter With {.Value = value})
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Posts the page's form as a browser does with a file chosen: its hidden inputs, the given
    ''' name/value pairs, and the file content under fileField.
    ''' </summary>
    Public Function Upload(ByVal fileField As String, ByVal fileName As String, ByVal content As Byte(), ByVal ParamArray fields() As String) As String
        Dim form As New MultipartFormDataContent()
        For Each input As Match In Regex.Matches(Page, "<input\b" & Attributes & ">", RegexOptions.IgnoreCase)
            If Attribute(input.Value, "type") = "hidden" AndAlso Attribute(input.Value, "name") IsNot Nothing AndAlso Not fields.Contains(Attribute(input.Value, "name")) Then
                form.Add(New StringContent(WebUtility.HtmlDecode(If(Attribute(input.Value, "value"), ""))), Attribute(input.Value, "name"))
            End If
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New StringContent(fields(i + 1)), fields(i))
        Next
        form.Add(New ByteArrayContent(content), fileField, fileName)
        Dim action As String = Attribute(Regex.Match(Page, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Address = New Uri(Address, WebUtility.HtmlDecode(action))
        Return Take(Client.PostAsync(Address, form).Result)
    End Function
End Class
