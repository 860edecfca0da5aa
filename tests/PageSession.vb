Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

' A signed-in browser of the Bulk Sale page over HTTP: it posts the page's form back as a browser does
' (enabled inputs, checked boxes, the clicked button) and calls the page's web methods.
Public Class PageSession
    Public Shared ReadOnly SiteUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Public Const PageUrl As String = "/src/BloodBankBulkSale.aspx"
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Property Html As String

    Public Sub New()
        Html = Send("/stubs/SignIn.aspx", New Dictionary(Of String, String) From {{"UserCode", "tester"}, {"HoCode", "H01"}})
    End Sub

    Public Function [Get](url As String) As String
        Return _client.GetStringAsync(SiteUrl & url).Result
    End Function

    ' Posts the form back with the named button clicked (an image button by its name, with its .x and .y) and the given values set.
    Public Sub Click(button As String, ParamArray nameValues() As String)
        Dim _fields As Dictionary(Of String, String) = FormFields()
        If Regex.IsMatch(Html, "type=""image"" name=""" & Regex.Escape(button) & """") Then
            _fields(button & ".x") = "1" : _fields(button & ".y") = "1"
        ElseIf Attribute(InputTag(button), "type") = "button" Then
            _fields("__EVENTTARGET") = button
        Else
            _fields(button) = Attribute(InputTag(button), "value")
        End If
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            _fields(FieldName(nameValues(i))) = nameValues(i + 1)
        Next
        Html = Send(PageUrl, _fields)
    End Sub

    ' The full name of the first form field whose name is the given one or ends in "$" and it (RptItemDetails$ctl02$hidBagNo).
    Public Function FieldName(name As String) As String
        Dim _match As Match = Regex.Match(Html, "name=""((?:[^""]*\$)?" & Regex.Escape(name) & ")""")
        Return If(_match.Success, _match.Groups(1).Value, name)
    End Function

    Public Function Value(name As String) As String
        Return TagValue(InputTag(FieldName(name)))
    End Function

    Public Function Values(name As String) As List(Of String)
        Return Regex.Matches(Html, "<input[^>]*name=""[^""]*\$" & Regex.Escape(name) & """[^>]*>").Cast(Of Match)().
            Select(Function(m) TagValue(m.Value)).ToList()
    End Function

    Public Function CallMethod(name As String, ParamArray keyValues() As String) As Dictionary(Of String, Object)
        Dim _param As New Dictionary(Of String, String)
        For i As Integer = 0 To keyValues.Length - 2 Step 2
            _param(keyValues(i)) = keyValues(i + 1)
        Next
        Dim _json As New JavaScriptSerializer
        Dim _content As New StringContent(_json.Serialize(New With {.paramData = _param}), Text.Encoding.UTF8, "application/json")
        Dim _answer As String = _client.PostAsync(SiteUrl & PageUrl & "/" & name, _content).Result.Content.ReadAsStringAsync().Result
        Return CType(_json.Deserialize(Of Dictionary(Of String, Object))(_answer)("d"), Dictionary(Of String, Object))
    End Function

    Private Function Send(url As String, fields As Dictionary(Of String, String)) As String
        Dim _response As HttpResponseMessage = _client.PostAsync(SiteUrl & url, New FormUrlEncodedContent(fields)).Result
        Return _response.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
    End Function

    ' What a browser posts: enabled inputs (buttons only when clicked, boxes only when checked) and text areas.
    Private Function FormFields() As Dictionary(Of String, String)
        Dim _fields As New Dictionary(Of String, String)
        For Each _tag As Match In Regex.Matches(Html, "<input[^>]*>|<textarea[^>]*>[^<]*</textarea>")
            Dim _type As String = Attribute(_tag.Value, "type")
            If _tag.Value.Contains(" disabled=") OrElse {"submit", "image", "button"}.Contains(_type) OrElse
               (_type = "checkbox" AndAlso Not _tag.Value.Contains(" checked=")) Then Continue For
            Dim _name As String = Attribute(_tag.Value, "name")
            If _name <> "" Then _fields(_name) = If(_type = "checkbox", "on", TagValue(_tag.Value))
        Next
        Return _fields
    End Function

    Private Function InputTag(name As String) As String
        Return Regex.Match(Html, "<(input|textarea)[^>]*name=""" & Regex.Escape(name) & """[^>]*>([^<]*</textarea>)?").Value
    End Function

    ' An input's value, or a text area's text.
    Private Shared Function TagValue(tag As String) As String
        If tag.StartsWith("<textarea") Then Return WebUtility.HtmlDecode(Regex.Match(tag, ">([^<]*)<").Groups(1).Value)
        Return WebUtility.HtmlDecode(Attribute(tag, "value"))
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        Return Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value
    End Function
End Class
