Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports MySql.Data.MySqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser on the running site: signs in, opens the page and posts it back with its form fields.</summary>
Public Class Site
    ''' <summary>
    ''' SITE_URL, when set, points the tests at another running site.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    ''' <summary>
    ''' Opens the page as staff 2 (tester) with role 1, shop 1 and English. Open joins any extra
    ''' query with &amp;, since this path already has one.
    ''' </summary>
    Public Const Page As String = "Inventory/PurchaseDocument_New.aspx?LangID=2&StaffID=2&StaffRoleID=1&InvenID=1"
    ''' <summary>
    ''' Each Site has one client with its own cookie jar, which keeps the sign-in cookie for later
    ''' requests. Its handler follows redirects, so each response is the final page.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    ''' <summary>
    ''' Html and Url hold the last response, and PostBack builds the next form from them.
    ''' </summary>
    Public Html As String = ""
    Public Url As Uri

    Public Function SignIn(Optional ByVal lang As Integer = 2, Optional ByVal code As String = "tester") As Site
        ' Posting to logout.aspx signs in and redirects to the page, so after SignIn the Html is
        ' already the page. The default lang 2 is why most tests compare English text.
        Return Send("logout.aspx", Fields("code", code, "password", "secret", "lang", lang))
    End Function

    Public Function Open(Optional ByVal query As String = "", Optional ByVal path As String = Page) As Site
        Dim response As HttpResponseMessage = client.GetAsync(path & If(query = "", "", "&" & query)).Result
        Return Read(response)
    End Function

    ''' <summary>Posts the form as a browser would, with the event target and the given fields.</summary>
    Public Function PostBack(ByVal target As String, Optional ByVal fields As Dictionary(Of String, String) = Nothing) As Site
        Dim form As New Dictionary(Of String, String)
        ' Inputs are taken as a browser would send them. Hidden fields such as the view state go
        ' along, while disabled inputs, submit buttons and checkboxes are left out, so tests pass
        ' checked boxes through fields.
        For Each input As Match In Regex.Matches(Html, "<input([^>]*)>")
            Dim name As String = Attr(input.Value, "name"), type As String = Attr(input.Value, "type")
            If name IsNot Nothing AndAlso Attr(input.Value, "disabled") Is Nothing AndAlso type <> "submit" AndAlso type <> "checkbox" Then form(name) = If(Attr(input.Value, "value"), "")
        Next
        ' A select sends its option marked selected=, or else its first option; a disabled select
        ' sends nothing.
        For Each sel As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If Attr(sel.Groups(1).Value, "disabled") IsNot Nothing Then Continue For
            Dim options As MatchCollection = Regex.Matches(sel.Groups(2).Value, "<option[^>]*>")
            Dim chosen As Match = options.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected="))
            If chosen Is Nothing AndAlso options.Count > 0 Then chosen = options(0)
            If chosen IsNot Nothing Then form(Attr(sel.Groups(1).Value, "name")) = Attr(chosen.Value, "value")
        Next
        ' __EVENTTARGET tells ASP.NET which control caused the postback: a button, or a control
        ' that posts back when it changes.
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        ' The given fields are applied last, so they override scraped values.
        If fields IsNot Nothing Then
            For Each field In fields
                form(field.Key) = field.Value
            Next
        End If
        ' The form's action is HTML-decoded, turning &amp; into &, and resolved against the
        ' current Url, so a relative action posts to the right path.
        Dim action As String = HttpUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(New Uri(Url, action).ToString(), form)
    End Function

    Private Function Send(ByVal path As String, ByVal form As Dictionary(Of String, String)) As Site
        Return Read(client.PostAsync(path, New FormUrlEncodedContent(form)).Result)
    End Function

    Private Function Read(ByVal response As HttpResponseMessage) As Site
        Html = response.Content.ReadAsStringAsync().Result
        ' RequestMessage.RequestUri is the address of the last request after redirects, which
        ' Query reads.
        Url = response.RequestMessage.RequestUri
        ' Html is set first so that a failed status shows the response body in the assertion
        ' message.
        Assert.True(response.IsSuccessStatusCode, Html)
        Return Me
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        ' Only double-quoted attributes preceded by whitespace are found, and an absent one gives
        ' Nothing. For <input name="a" disabled="disabled">, name gives a and disabled gives
        ' disabled.
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The text of a span, or the whole tag of any other element, by its id.</summary>
    Public Function Text(ByVal id As String) As String
        ' Matches only a span whose first attribute is this id, and only up to the first </span>,
        ' so nested spans cut the text short. With no match the result is an empty string.
        Return HttpUtility.HtmlDecode(Regex.Match(Html, "<span id=""" & id & """[^>]*>(.*?)</span>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    Public Function Tag(ByVal id As String) As String
        ' Returns only the opening tag, so tests can look for disabled, readonly or display:none
        ' on it. With no match the result is empty.
        Return Regex.Match(Html, "<[a-z]+ [^>]*id=""" & id & """[^>]*>").Value
    End Function

    Public Function Options(ByVal id As String) As List(Of String)
        Dim sel As String = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Gives each option's decoded display text in order, not its value.
        Return Regex.Matches(sel, ">([^<]*)</option>").Cast(Of Match).Select(Function(m) HttpUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    Public Function Selected(ByVal id As String) As String
        Dim sel As String = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Only the literal selected="selected" written right after <option counts. With none, Attr
        ' gets an empty string and returns Nothing.
        Return Attr(Regex.Match(sel, "<option selected=""selected""[^>]*>").Value, "value")
    End Function

    Public Function Value(ByVal id As String) As String
        Return Attr(Tag(id), "value")
    End Function

    Public Function Query(ByVal name As String) As String
        ' Reads the final Url, so after a redirect it gives the values the server put in the new
        ' address, such as Action and DocumentID.
        Return HttpUtility.ParseQueryString(Url.Query)(name)
    End Function
End Class

''' <summary>The site's database, and each test's clean start: no documents of the test staffs, settings as first shipped.</summary>
Public MustInherit Class PageTest
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the test class for each test, so each test gets its own Site
    ''' and cookie jar.
    ''' </summary>
    Protected ReadOnly Browser As New Site

    Public Shared Function Db(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cnn As New MySqlConnection("Server=127.0.0.1;Database=pos;User ID=pos;Password=pos;SslMode=None;CharSet=utf8mb4"), cmd As New MySqlCommand(sql, cnn)
            cnn.Open()
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' ExecuteScalar gives the first column of the first row, or Nothing when there is no
            ' row. COUNT(*) comes back as a Long, hence the 3L and 0L in the tests.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Protected Sub New()
        ' Clearing first removes whatever a test stopped part way may have left.
        Reset()
        ' INSERT IGNORE leaves existing rows alone, so reruns don't fail on duplicate keys.
        ' Passwords are the upper-case SHA1 hex that
        ' FormsAuthentication.HashPasswordForStoringInConfigFile produces at sign-in.
        Db("INSERT IGNORE INTO staffs VALUES (2, 'tester', UPPER(SHA1('secret')), 'Test', 'Buyer', 1), (3, 'clerk', UPPER(SHA1('secret')), 'Office', 'Clerk', 2)")
        Db("INSERT IGNORE INTO staffpermission VALUES (2, 18)")
        Db("INSERT IGNORE INTO staffroleshop VALUES (2, 1)")
    End Sub

    ''' <summary>
    ''' Runs at construction and again as Dispose after each test, so settings a test changes never
    ''' reach the next one.
    ''' </summary>
    Public Sub Reset() Implements IDisposable.Dispose
        ' The LEFT JOIN also deletes documents that have no lines; documents of other staff stay.
        Db("DELETE d, l FROM document d LEFT JOIN docdetail l ON l.DocumentID=d.DocumentID WHERE d.InsertStaffID IN (2, 3)")
        Db("UPDATE globalproperty SET HasTemplateFeature=1, CreateConnectionDatabasePODocument=0")
        ' Every program property becomes '0' except property 16, which becomes '1'.
        Db("UPDATE ProgramPropertyValue SET PropertyValue=IF(PropertyID=16, '1', '0')")
        Db("UPDATE documenttypeproperty SET CanEditOnlyAmount=0, NewDocumentOnlyFromTemplate=0")
        Db("UPDATE documenttemplate SET LockAddNewDocDetail=0")
        Db("UPDATE shophqaddress SET IPConnection='localhost', DatabaseName='pos'")
    End Sub

    ''' <summary>Signs in, creates a document and saves its header with vendor 1 of group 1; the page is then at Action=2.</summary>
    Protected Function WorkingDocument() As Integer
        ' SignIn already lands on the page; Open reloads it with no action before the document is
        ' created.
        Browser.SignIn().Open().PostBack("btnCreateDocument")
        Browser.PostBack("ddlVendorGroup", Fields("ddlVendorGroup", "1"))
        ' Only the vendor and the due date are given; everything else keeps the page's values.
        Browser.PostBack("btnSave", Fields("ddlVendor", "1", "RdoDues_DdlDay", "20", "RdoDues_DdlMonth", "12", "RdoDues_DdlYear", CStr(Now.Year)))
        Assert.Equal("2", Browser.Query("Action"))
        Return CInt(Browser.Query("DocumentID"))
    End Function

    ''' <summary>Types a material code into the line editor and saves the line.</summary>
    Protected Sub AddLine(ByVal code As String, Optional ByVal editorFields As Dictionary(Of String, String) = Nothing)
        ' The code postback fills the editor, and the save then sends those filled values plus any
        ' overrides.
        Browser.PostBack("txtCode", Fields("txtCode", code))
        Browser.PostBack("btnSaveMaterial", editorFields)
    End Sub
End Class

Public Module FormFields
    ''' <summary>Form fields from name, value pairs.</summary>
    Public Function Fields(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        ' Names sit at even positions and values at odd ones. A later duplicate name replaces the
        ' earlier value.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            result(pairs(i)) = pairs(i + 1)
        Next
        Return result
    End Function
End Module
