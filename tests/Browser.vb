Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom
Imports AngleSharp.Html.Parser

' The pages share the edit buffers, so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the site as a browser does: keeps the session cookie, reads the form of the page it is on
''' and posts it back with the fields the user changed (by element id) and the button clicked.
''' </summary>
Public Class Browser
    Public Shared ReadOnly SiteUrl As New Uri(If(Environment.GetEnvironmentVariable("ACTPAYEE_URL"), "http://127.0.0.1:18080/"))
    Private ReadOnly objClient As HttpClient
    Public Property Url As Uri
    Public Property Document As IHtmlDocument

    ''' <summary>Opens FrmActPayee, which sends it to the sign-in stand-in; signs in for year 115 and the month given.</summary>
    Public Sub New(Optional ByVal intMonth As Integer = 3)
        objClient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = SiteUrl}
        Open("FrmActPayee.aspx")
        Submit(New Dictionary(Of String, String) From {{"user", "tester"}, {"year", "115"}, {"month", intMonth.ToString}})
    End Sub

    Private Sub New(ByVal parClient As HttpClient)
        objClient = parClient
    End Sub

    ''' <summary>A window of the same session (as window.open gives), on parPage.</summary>
    Public Function Popup(ByVal parPage As String) As Browser
        Return New Browser(objClient).Open(parPage)
    End Function

    Public Function Open(ByVal strPage As String) As Browser
        Return Load(objClient.GetAsync(strPage).Result)
    End Function

    ''' <summary>
    ''' Posts the form back: its fields as shown, then parFields by id or name (Nothing leaves a field
    ''' out, as an unticked box), the button with id parButton, and a file for the upload parFileId.
    ''' </summary>
    Public Function Submit(Optional ByVal parFields As Dictionary(Of String, String) = Nothing, Optional ByVal parButton As String = Nothing,
                           Optional ByVal parFileId As String = Nothing, Optional ByVal parFileName As String = Nothing, Optional ByVal parFile As Byte() = Nothing) As Browser
        Dim objForm As IHtmlFormElement = Document.Forms(0)
        Dim colFields As New Dictionary(Of String, String)
        For Each objElement As IElement In objForm.Elements
            Dim strName As String = objElement.GetAttribute("name")
            If strName Is Nothing OrElse objElement.HasAttribute("disabled") Then Continue For
            If TypeOf objElement Is IHtmlSelectElement Then
                Dim objOption = If(CType(objElement, IHtmlSelectElement).SelectedOptions.FirstOrDefault(), CType(objElement, IHtmlSelectElement).Options.FirstOrDefault())
                If objOption IsNot Nothing Then colFields(strName) = objOption.Value
            ElseIf TypeOf objElement Is IHtmlInputElement Then
                Dim objInput As IHtmlInputElement = objElement
                Select Case objInput.Type
                    Case "checkbox", "radio"
                        If objInput.IsChecked Then colFields(strName) = If(objInput.GetAttribute("value"), "on")
                    Case "submit", "button", "image", "file", "reset"
                    Case Else
                        colFields(strName) = objInput.Value
                End Select
            End If
        Next
        For Each objField In If(parFields, New Dictionary(Of String, String))
            Dim strName As String = If(Document.GetElementById(objField.Key)?.GetAttribute("name"), objField.Key)
            If objField.Value Is Nothing Then colFields.Remove(strName) Else colFields(strName) = objField.Value
        Next
        If parButton IsNot Nothing Then colFields(FieldName(parButton)) = Document.GetElementById(parButton).GetAttribute("value")

        Dim objTarget As New Uri(Url, If(objForm.GetAttribute("action"), ""))
        If parFileId Is Nothing Then Return Load(objClient.PostAsync(objTarget, New FormUrlEncodedContent(colFields)).Result)
        Dim objContent As New MultipartFormDataContent
        For Each objField In colFields
            objContent.Add(New StringContent(objField.Value), objField.Key)
        Next
        ' As a browser sends it, with filename="" when no file is chosen.
        Dim objFile As New ByteArrayContent(parFile)
        objFile.Headers.ContentDisposition = New Headers.ContentDispositionHeaderValue("form-data") With {.Name = """" & FieldName(parFileId) & """", .FileName = """" & parFileName & """"}
        objContent.Add(objFile)
        Return Load(objClient.PostAsync(objTarget, objContent).Result)
    End Function

    ''' <summary>Posts back as a link, an AutoPostBack list or a __doPostBack call does.</summary>
    Public Function PostBack(ByVal parTargetId As String, Optional ByVal parArgument As String = "", Optional ByVal parFields As Dictionary(Of String, String) = Nothing) As Browser
        Dim colFields As New Dictionary(Of String, String)(If(parFields, New Dictionary(Of String, String)))
        colFields("__EVENTTARGET") = If(Document.GetElementById(parTargetId)?.GetAttribute("name"), parTargetId)
        colFields("__EVENTARGUMENT") = parArgument
        Return Submit(colFields)
    End Function

    Private Function Load(ByVal objResponse As HttpResponseMessage) As Browser
        Dim strHtml As String = objResponse.Content.ReadAsStringAsync().Result
        If Not objResponse.IsSuccessStatusCode Then Throw New HttpRequestException(objResponse.StatusCode & ": " & Regex.Replace(strHtml, "<[^>]*>", " "))
        Url = objResponse.RequestMessage.RequestUri
        Document = New HtmlParser().ParseDocument(strHtml)
        Return Me
    End Function

    Public Function FieldName(ByVal strId As String) As String
        Return Document.GetElementById(strId).GetAttribute("name")
    End Function

    ''' <summary>The value of an input, else the text, of the element with id strId.</summary>
    Public Function Text(ByVal strId As String) As String
        Dim objElement As IElement = Document.GetElementById(strId)
        Return If(TypeOf objElement Is IHtmlInputElement, CType(objElement, IHtmlInputElement).Value, objElement.TextContent).Trim
    End Function

    ''' <summary>The messages that the page shows in browser alerts.</summary>
    Public Function Alerts() As List(Of String)
        Return Regex.Matches(Document.DocumentElement.OuterHtml, "alert\(("".*?(?<!\\)"")\);").Select(Function(m) System.Text.Json.JsonSerializer.Deserialize(Of String)(m.Groups(1).Value)).ToList()
    End Function

    ''' <summary>The grid row (tr) within element parGridId that has a cell or field reading parText.</summary>
    Public Function Row(ByVal parGridId As String, ByVal parText As String) As IElement
        Return Document.GetElementById(parGridId).QuerySelectorAll("tr").FirstOrDefault(
            Function(r) r.Children.Any(Function(c) c.TextContent.Trim = parText OrElse c.QuerySelectorAll("input").Any(Function(i) i.GetAttribute("value") = parText)))
    End Function

    ''' <summary>The id of the element in parRow whose id holds parIdEnd.</summary>
    Public Shared Function IdIn(ByVal parRow As IElement, ByVal parIdEnd As String) As String
        Return parRow.QuerySelector("[id*='" & parIdEnd & "']").Id
    End Function
End Class
