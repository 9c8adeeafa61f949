Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' Drives the page that ./run.sh serves at BASE_URL as a browser does, on the rows of tests/data.sql.
Public Class StoreRateEditingTests
    ''' <summary>
    ''' Without BASE_URL the tests use the local address.
    ''' </summary>
    Private ReadOnly baseUrl As String = If(Environment.GetEnvironmentVariable("BASE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' The cookie container carries the session cookie from sign-in to later requests; xUnit builds
    ''' a new instance for each test, so each test starts without a session.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    ''' <summary>
    ''' Holds the last page body: Post reads the form from it, FieldValue searches it, and each Open
    ''' or Post replaces it.
    ''' </summary>
    Private html As String

    ''' <summary>
    ''' The handler follows redirects, so the returned path is where the request ended, such as
    ''' /Login.aspx for a page that sent it there.
    ''' </summary>
    Private Function Open(path As String) As String
        Dim response = client.GetAsync(baseUrl & path).Result
        html = response.Content.ReadAsStringAsync().Result
        Return response.RequestMessage.RequestUri.AbsolutePath
    End Function

    ' Posts the form of the last page back, with the fields named (a name also matches a repeater row's field: the first row's).
    Private Function Post(path As String, ParamArray changes() As String) As String
        Dim fields As New Dictionary(Of String, String)
        ' Singleline lets the select pattern span the option lines.
        For Each tag As Match In Regex.Matches(html, "<input [^>]*>|<select [^>]*>.*?</select>", RegexOptions.Singleline)
            Dim name = Regex.Match(tag.Value, "name=""([^""]*)""").Groups(1).Value
            Dim type = Regex.Match(tag.Value, "type=""([^""]*)""").Groups(1).Value
            ' Submit and button inputs are left out so that only the button named in changes is
            ' posted, which is how WebForms tells which button was clicked.
            If name <> "" AndAlso type <> "submit" AndAlso type <> "button" Then
                ' A select yields its option marked selected, or empty when none is; an input
                ' yields its first value attribute, or empty if it has none.
                Dim value = Regex.Match(tag.Value, If(tag.Value.StartsWith("<select"), "selected=""selected"" value=""([^""]*)""", "value=""([^""]*)""")).Groups(1).Value
                fields(name) = WebUtility.HtmlDecode(value)
            End If
        Next
        ' changes holds name and value pairs, applied in order, so a later pair overwrites an
        ' earlier one for the same field.
        For i = 0 To changes.Length - 1 Step 2
            Dim name = changes(i)
            ' A short name such as txtRate picks the first key ending in $txtRate, a control's
            ' full WebForms name; a name with no such key, such as __EVENTTARGET, is used as
            ' given.
            fields(If(fields.Keys.FirstOrDefault(Function(k) k.EndsWith("$" & name)), name)) = changes(i + 1)
        Next
        html = client.PostAsync(baseUrl & path, New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
        Return html
    End Function

    Private Function LoadAjax(json As String) As String
        Dim content As New StringContent(json, Encoding.UTF8, "application/json")
        Return client.PostAsync(baseUrl & "/StoreRateEditing.aspx/LoadAjax", content).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Sub SignIn()
        Open("/Login.aspx")
        ' The GET loads the form whose hidden fields Post must send back along with the
        ' credentials.
        Post("/Login.aspx", "txtUserCode", "U1", "txtStoreCounter", "SC1", "btnSignIn", "Sign in")
    End Sub

    Private Function LoadItem(code As String, desc As String) As String
        SignIn()
        ' Posts back as if btnItemDetails raised the event, with the item code in the hidden
        ' field.
        Return Post("/StoreRateEditing.aspx", "__EVENTTARGET", "btnItemDetails", "hidItemCode", code, "txtItemDesc", desc, "hidMRPLessStk", "N")
    End Function

    Private Function FieldValue(name As String) As String
        ' Takes the first tag whose name ends with the given name and that has a value after it,
        ' so among batch rows it reads the first; no match gives an empty string.
        Return Regex.Match(html, "name=""[^""]*" & Regex.Escape(name) & """[^>]*value=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub OpenPage_WithoutSessionGoesToSignIn_WithSessionShowsSettings()
        Assert.Equal("/Login.aspx", Open("/StoreRateEditing.aspx"))
        SignIn()
        Assert.Equal("2", FieldValue("hdnDecimalRound"))
        Assert.Equal("Y", FieldValue("hidLogReason"))
    End Sub

    <Theory>
    <InlineData(True, "{""paramData"":{""Type"":""Items"",""sFilter"":""para""}}", "SelectMedicine(\u0027PARACETAMOL 500MG\u0027,\u0027IT1\u0027,\u0027PCM500\u0027,\u0027N\u0027);\""\u003e\u003cspan style=\u0027color:red\u0027\u003ePARA\u003c/span\u003eCETAMOL")>
    <InlineData(True, "{""paramData"":{""Type"":""Items"",""sFilter"":""zzz""}}", "No Data Found")>
    <InlineData(True, "{""paramData"":{""Type"":""Tax"",""sFilter"":""12"",""CtrlId"":""row_txtTax""}}", "SelectTax(\u0027GST 12\\u0025\u0027,\u0027T12\u0027,\u0027row_txtTax\u0027)")>
    <InlineData(False, "{""paramData"":{""Type"":""Items"",""sFilter"":""para""}}", "Session Expired")>
    Public Sub LoadAjax_ListsItemsAndTaxes(signedIn As Boolean, json As String, expected As String)
        If signedIn Then SignIn()
        Assert.Contains(expected, LoadAjax(json))
    End Sub

    <Fact>
    Public Sub LoadItem_ShowsDetailsAndTheStoreCountersBatches()
        LoadItem("IT1", "PARACETAMOL 500MG")
        Assert.Matches("TABLETS[\s\S]*ANALGESICS", html)
        Assert.Contains("PCM500", html)
        Assert.Contains("B100", html)
        Assert.Contains("B200", html)
        ' Only the signed-in store counter's batches are expected to be listed.
        Assert.DoesNotContain("B300", html)
        Assert.Equal("30/06/2027", FieldValue("txtExpDate"))
        Assert.Matches("<option selected=""selected"" value=""P"">P</option>", html)
        ' B200's MRP is 0: worked out as its purchase rate 20 with the item's margin of 20%.
        Assert.Matches("value=""24(\.0*)?""", html)
    End Sub

    <Theory>
    <InlineData("IT2", "IBUPROFEN 400MG", "No stock found for this item")>
    <InlineData("", "", "Select a valid brand")>
    Public Sub LoadItem_Warns(code As String, desc As String, expected As String)
        Assert.Contains("ShowError('Warning','" & expected & "')", LoadItem(code, desc))
    End Sub

    <Fact>
    Public Sub Save_WritesTheRatesAndReloadsThem()
        LoadItem("IT3", "CETIRIZINE 10MG")
        Post("/StoreRateEditing.aspx", "txtRate", "4", "txtMrp", "6.5", "txtExpDate", "15/04/2028", "hdnremark", "new price list", "btSave", "Save")
        Assert.Contains("ShowError('Info','Data Saved Successfully')", html)
        ' The reloaded values come back with two decimals.
        Assert.Equal("4.00", FieldValue("txtRate"))
        Assert.Equal("6.50", FieldValue("txtMrp"))
        Assert.Equal("15/04/2028", FieldValue("txtExpDate"))
    End Sub

    ''' <summary>
    ''' Each row breaks one rule on batch B100; a non-numeric serial number expects the generic
    ''' error instead of a warning.
    ''' </summary>
    <Theory>
    <InlineData("txtRate", "60", "Warning','Pur Rate(Batch No. -B100) must be between 5.00 and 50.00")>
    <InlineData("txtMrp", "150", "Warning','Selling rate(Batch No-B100) must be less than 100.00")>
    <InlineData("txtExpDate", "", "Warning','Should Enter Expiry Date Of Batch No-B100")>
    <InlineData("txtExpDate", "31/02/2027", "Warning','Not a valid date")>
    <InlineData("txtMrp", "8", "Warning','Selling rate(Batch No-B100) should be greater than purchase rate")>
    <InlineData("txtTax", "", "Warning','Should Enter a Tax for Batch No-B100")>
    <InlineData("hdnremark", "", "Warning','Reason cannot be empty")>
    <InlineData("hdnItemSlno", "x", "Error','There is an Error")>
    Public Sub Save_RefusesWhatTheRulesForbid(field As String, value As String, expected As String)
        LoadItem("IT1", "PARACETAMOL 500MG")
        ' The remark is set first so that only the tested field breaks a rule; for the hdnremark
        ' row the later pair empties it again.
        Post("/StoreRateEditing.aspx", "hdnremark", "checked", field, value, "btSave", "Save")
        Assert.Contains("ShowError('" & expected, html)
        Assert.DoesNotContain("Data Saved Successfully", html)
    End Sub

    <Fact>
    Public Sub Cancel_ClearsTheForm()
        LoadItem("IT1", "PARACETAMOL 500MG")
        Post("/StoreRateEditing.aspx", "btnCancel", "Cancel")
        Assert.Equal("", FieldValue("txtItemDesc"))
        Assert.DoesNotContain("B100", html)
        Assert.DoesNotContain("TABLETS", html)
    End Sub
End Class
