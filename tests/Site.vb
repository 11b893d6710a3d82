Imports POSMySQL.POSControl

' A browser on the started site (run.sh sets SITE_URL), and the site's database for the data a test inserts.
Public Class Site

    Public Shared ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' Shared by every Site and test in the process; 0 means NewId has not yet seeded it from the
    ''' database.
    ''' </summary>
    Private Shared lastId As Integer = 0
    ''' <summary>
    ''' The cookie container keeps the session cookie between requests, so each Site is its own
    ''' signed-in session.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    ''' <summary>
    ''' Html, Location and Response describe the last response; Submit and BatchID read from them.
    ''' </summary>
    Public Html As String
    Public Location As String
    Public Response As HttpResponseMessage

    Public Sub New(Optional ByVal signIn As Boolean = True)
        If signIn Then
            ' The login page is opened first so that Submit can resend its hidden fields.
            Open("/login.aspx")
            Submit(Fields("txtUser", "admin", "txtPassword", "admin", "btnLogin", "Sign in"))
        End If
    End Sub

    Public Function Open(ByVal path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, Url & path))
    End Function

    ' Posts the form of the page last read, as a browser would, with the given fields on top.
    Public Function Submit(ByVal fields As Dictionary(Of String, String)) As String
        Dim form As New Dictionary(Of String, String)
        ' Hidden inputs are found only when type is their first attribute. Their values are
        ' HTML-decoded because the page encodes them.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden""[^>]*>")
            form(Regex.Match(m.Value, "name=""([^""]+)""").Groups(1).Value) = HttpUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        ' A select is sent only if one of its options is marked selected.
        For Each m As Match In Regex.Matches(Html, "<select name=""(\w+)"".*?</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(m.Value, "<option selected=""selected"" value=""([^""]*)""")
            If selected.Success Then form(m.Groups(1).Value) = selected.Groups(1).Value
        Next
        ' A single leading line break is dropped from textarea content, as browsers do.
        For Each m As Match In Regex.Matches(Html, "<textarea[^>]* name=""(\w+)""[^>]*>\r?\n?(.*?)</textarea>", RegexOptions.Singleline)
            form(m.Groups(1).Value) = HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' Text inputs and checkboxes are not read from the page, so tests pass them in fields;
        ' these override anything read above.
        For Each f In fields
            form(f.Key) = f.Value
        Next
        ' The form is posted to Location, the URL of the last response after any redirects.
        Return Send(New HttpRequestMessage(HttpMethod.Post, Location) With {.Content = New FormUrlEncodedContent(form)})
    End Function

    ' Form fields from name, value, name, value, ...
    Public Shared Function Fields(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        ' Pairs are read two at a time, so an odd count makes pairs(i + 1) go out of range; a
        ' repeated name keeps its last value.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ' A postback of the page last read, raised by the control with that id.
    Public Function Click(ByVal target As String, Optional ByVal fields As Dictionary(Of String, String) = Nothing) As String
        If fields Is Nothing Then fields = New Dictionary(Of String, String)
        ' Adds the event target to the caller's dictionary itself; ASP.NET reads this field to
        ' raise the control's postback event.
        fields("__EVENTTARGET") = target
        Return Submit(fields)
    End Function

    Private Function Send(ByVal request As HttpRequestMessage) As String
        ' Blocks on the result, and the client follows redirects, so RequestMessage is the final
        ' request and Location is the URL actually reached.
        Response = client.SendAsync(request).Result
        Location = Response.RequestMessage.RequestUri.ToString()
        Html = Response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Public Shared Function PageUrl(ByVal staffID As Integer, Optional ByVal more As String = "", Optional ByVal langID As Integer = 1) As String
        ' more is appended as is, so it has to begin with "&".
        Return "/Inventory/PackingManagement.aspx?LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=1&DocumentTypeID=3&RequestDocumentTypeID=17&InvenID=1" & more
    End Function

    ' The batch ids of the page last read.
    Public Function BatchID() As Integer
        ' Reads the hidden hdfDocumentID field; if it is missing, CInt of an empty string throws.
        Return CInt(Regex.Match(Html, "id=""hdfDocumentID"" name=""hdfDocumentID"" value=""(\d+)""").Groups(1).Value)
    End Function

    ' A new working batch of staff, made through the page (Action=4), with the request documents added (Action=7).
    Public Function NewBatch(ByVal staffID As Integer, ParamArray requests() As Integer) As Integer
        ' Action=4 creates the batch, and its id is read from the returned page.
        Open(PageUrl(staffID, "&Action=4&DocumentID=3"))
        Dim id As Integer = BatchID()
        For Each request As Integer In requests
            ' Each request is added in its own GET with its own shop, so a request listed twice is
            ' added twice.
            Open(PageUrl(staffID, "&Action=7&DocumentID=" & id & "&DocumentShopID=1&chk=" & request & "," & Query("SELECT ShopID FROM document WHERE DocumentID = @p0", request).Rows(0)(0)))
        Next
        Return id
    End Function

    ' --- The database ---

    Public Shared Function Connect() As MySqlConnection
        ' The connection string comes from the first <add> element in the site's Web.config.
        Dim config As XDocument = XDocument.Load(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../src/Web.config"))
        Dim conn As New MySqlConnection(config...<add>.First().@connectionString)
        conn.Open()
        Return conn
    End Function

    Public Shared Function Query(ByVal sql As String, ParamArray values() As Object) As DataTable
        ' Each call opens its own connection and disposes of it once the table is returned.
        Using conn As MySqlConnection = Connect()
            Return New CDBUtil().List(sql, conn, values)
        End Using
    End Function

    Public Shared Function NewId() As Integer
        ' Seeded once from the highest id in staffs, inventory, materials and document, so ids
        ' drawn from this one counter clash with no existing row in those tables; if the maxima
        ' were 40, 12, 55 and 30, the first id would be 56.
        If lastId = 0 Then lastId = Query("SELECT GREATEST((SELECT MAX(StaffID) FROM staffs), (SELECT MAX(InventoryID) FROM inventory), (SELECT COALESCE(MAX(MaterialID), 0) FROM materials), (SELECT COALESCE(MAX(DocumentID), 0) FROM document))").Rows(0)(0)
        lastId += 1
        Return lastId
    End Function

    Public Shared Function NewStaff() As Integer
        Dim id As Integer = NewId()
        ' The insert is positional, so the values follow the column order of staffs.
        Query("INSERT INTO staffs VALUES (@p0, 1, @p1, 'Tester')", id, "Staff" & id)
        Return id
    End Function

    Public Shared Function NewMaterial(Optional ByVal unitLargeRatio As Decimal = 1, Optional ByVal unitSmallRatio As Decimal = 1) As Integer
        Dim id As Integer = NewId()
        Query("INSERT INTO materials VALUES (@p0, @p1, @p2, 7, 'Box', @p3, @p4)", id, "M" & id, "Material " & id, unitLargeRatio, unitSmallRatio)
        Return id
    End Function

    Public Shared Function NewBranch() As Integer
        Dim id As Integer = NewId()
        Query("INSERT INTO inventory VALUES (@p0, @p1)", id, "Branch " & id)
        Return id
    End Function

    ' A request document of the branch with its lines: material, amount, material, amount, ...
    Public Shared Function NewRequest(ByVal branch As Integer, ParamArray lines() As Decimal) As Integer
        Dim id As Integer = NewId()
        ' The shop is the branch, and DocumentNumber is "RQ" & id, which is the link text the page
        ' shows.
        Query("INSERT INTO document (DocumentID, ShopID, DocumentNumber, DocumentDate) VALUES (@p0, @p1, @p2, CURDATE())", id, branch, "RQ" & id)
        For i As Integer = 0 To lines.Length - 1 Step 2
            ' Takes lines as material, amount pairs; NewRequest(b, m, 2, m, 1) writes two lines
            ' for the same material.
            Query("INSERT INTO docdetail VALUES (@p0, @p1, @p2, @p3)", id, branch, lines(i), lines(i + 1))
        Next
        Return id
    End Function

    ' Stock of a material in an inventory, in the small unit.
    Public Shared Function Stock(ByVal inventoryID As Integer, ByVal materialID As Integer) As Decimal
        ' Sums movements of every date and gives 0 when there are none.
        Return Query("SELECT COALESCE(SUM(Amount), 0) FROM stockmovement WHERE InventoryID = @p0 AND MaterialID = @p1", inventoryID, materialID).Rows(0)(0)
    End Function

End Class
