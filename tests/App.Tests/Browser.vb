Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql

' The tests share the database's hospital settings row.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the page over HTTP through nginx and fastcgi-mono-server4 as a browser does (./start
''' serves it), keeping the session cookie.
''' </summary>
Public Class Browser
    Public Const Site As String = "http://127.0.0.1:8470"
    Public Const PagePath As String = "/EMR/DischargeSummary.aspx"
    Private ReadOnly _client As HttpClient
    Public Html As String

    Public Sub New(Optional ByVal followRedirects As Boolean = True)
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = followRedirects})
    End Sub

    ''' <summary>Signs the user in through the sign-in stand-in, which then opens the page with the query.</summary>
    Public Shared Function Open(ByVal userCode As String, ByVal query As String) As Browser
        Dim _browser As New Browser
        _browser.Request(HttpMethod.Get, "/SignIn.ashx?UserCode=" & userCode & "&UserName=Name+" & userCode & "&ReturnUrl=" & Uri.EscapeDataString(PagePath & query))
        Return _browser
    End Function

    Public Function Request(ByVal method As HttpMethod, ByVal path As String, Optional ByVal content As HttpContent = Nothing) As HttpResponseMessage
        Dim _response As HttpResponseMessage = _client.SendAsync(New HttpRequestMessage(method, Site & path) With {.Content = content}).Result
        Html = _response.Content.ReadAsStringAsync().Result
        Return _response
    End Function

    ''' <summary>Posts the form back as rendered, with __EVENTTARGET set to the control and the fields changed as given (name, value, ...).</summary>
    Public Sub PostBack(ByVal target As String, ByVal ParamArray changes() As String)
        Dim _form As Dictionary(Of String, String) = Fields()
        _form("__EVENTTARGET") = target
        For i = 0 To changes.Length - 1 Step 2
            _form(changes(i)) = changes(i + 1)
        Next
        Dim _action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form method=""post"" action=""([^""]*)""").Groups(1).Value)
        Request(HttpMethod.Post, "/EMR/" & _action, New FormUrlEncodedContent(_form))
    End Sub

    ''' <summary>The form's fields as the browser would post them: inputs other than buttons, and text areas.</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim _fields As New Dictionary(Of String, String)
        For Each _input As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim _name As String = Attribute(_input.Value, "name")
            If _name <> "" AndAlso Not _input.Value.Contains("type=""button""") Then _fields(_name) = Attribute(_input.Value, "value")
        Next
        For Each _area As Match In Regex.Matches(Html, "<textarea name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            _fields(_area.Groups(1).Value) = WebUtility.HtmlDecode(_area.Groups(2).Value)
        Next
        Return _fields
    End Function

    ''' <summary>The value the page shows in a field; Nothing where the page has no such field.</summary>
    Public Function Field(ByVal name As String) As String
        Dim _fields As Dictionary(Of String, String) = Fields()
        Return If(_fields.ContainsKey(name), _fields(name), Nothing)
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class

''' <summary>The database behind the page, where each test writes its own rows.</summary>
Public Module Db
    Public Const Connection As String = "Host=127.0.0.1;Port=5432;Database=emr;Username=emr;Password=emr"

    ''' <summary>Runs the SQL with values @p0, @p1 ...; returns the first value it gives.</summary>
    Public Function Exec(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using _con As New NpgsqlConnection(Connection)
            _con.Open()
            Dim _cmd As New NpgsqlCommand(sql, _con)
            For i = 0 To values.Length - 1
                _cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return _cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A code no other test run has used.</summary>
    Public Function NewCode(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>A doctor of a new department; returns the doctor's code.</summary>
    Public Function NewDoctor(ByRef dpCode As String) As String
        Dim _doCode As String = NewCode("DO")
        dpCode = NewCode("DP")
        Exec("INSERT INTO doctor (do_code, do_name, dp_code) VALUES (@p0, 'Dr ' || @p0, @p1)", _doCode, dpCode)
        Return _doCode
    End Function

    ''' <summary>A file on the image server stand-in (PatientFiles/ at the repository's root).</summary>
    Public Sub WriteImage(ByVal path As String, ByVal bytes As Byte())
        Dim _file As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "PatientFiles", path))
        Directory.CreateDirectory(IO.Path.GetDirectoryName(_file))
        File.WriteAllBytes(_file, bytes)
    End Sub
End Module
