' Drives the site that "./run.sh test" serves, as a browser does: GET, then POST the form back with
' its hidden fields and a button. The run serves tests/profiles.xml as the data file.
Public Class SiteTests

    Private Const Url As String = "http://127.0.0.1:8085/step1cont.aspx"
    ''' <summary>
    ''' site/ holds the served site, whose App_Data/profiles.xml the save tests read back. Each
    ''' error e-mail appears as a new file in mail/.
    ''' </summary>
    Private Const RunDir As String = "/tmp/step1cont/"

    ' Mono then reads the served site's web.config here as well, so the tickets made here carry
    ' its cookie name and machineKey.
    Shared Sub New()
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", RunDir & "site/")
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
    End Sub

    ''' <summary>
    ''' One container for the whole test, so the forms ticket from SignIn and any cookie the site
    ''' sets go with every later request.
    ''' </summary>
    Private ReadOnly cookies As New Net.CookieContainer
    ''' <summary>
    ''' Redirects are not followed, so a save's 302 stays the current response and its Location can
    ''' be checked.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = cookies, .AllowAutoRedirect = False})
    ''' <summary>
    ''' These hold the last answer. Form and the assertions read page, so each Click posts back the
    ''' page the previous request returned.
    ''' </summary>
    Private response As HttpResponseMessage
    Private page As String

    Private Sub SignIn(ByVal login As String)
        ' The ticket is non-persistent and lasts 30 minutes. Encrypt uses the served site's
        ' configuration, so the site accepts the cookie as that login.
        Dim ticket As New Security.FormsAuthenticationTicket(login, False, 30)
        cookies.Add(New Uri(Url), New Net.Cookie(Security.FormsAuthentication.FormsCookieName, Security.FormsAuthentication.Encrypt(ticket)))
    End Sub

    Private Sub Open()
        Show(client.GetAsync(Url).Result)
    End Sub

    Private Sub Show(ByVal answer As HttpResponseMessage)
        response = answer
        page = answer.Content.ReadAsStringAsync().Result
    End Sub

    ' The form's fields as the page shows them, as a browser would post them back.
    Private Function Form() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        ' The type attribute must come first and must not be submit, so no button is posted unless
        ' Click adds one. Hidden fields such as view state go back HTML-decoded, and an input with
        ' no value attribute posts "".
        For Each input As Match In Regex.Matches(page, "<input type=""(?!submit)[^>]*")
            fields(Attribute(input.Value, "name")) = HttpUtility.HtmlDecode(Attribute(input.Value, "value"))
        Next
        For Each list As Match In Regex.Matches(page, "<select name=""(\w+)""[\s\S]*?</select>")
            ' This needs selected="selected" to sit directly before value on the chosen option;
            ' with no such option, the field posts "".
            fields(list.Groups(1).Value) = Attribute(list.Value, "selected=""selected"" value")
        Next
        Return fields
    End Function

    ' Posts the form back through the named button, with pairs of name and value changed.
    Private Sub Click(ByVal button As String, ByVal ParamArray changes As String())
        Dim fields = Form()
        ' Changes are read as name, value pairs, so their count must be even; for example,
        ' "txtZipCode", "123" sets the ZIP box to 123.
        For i = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        ' The page runs the Click of the button whose name is in the post; the value "x" does not
        ' matter.
        fields(button) = "x"
        Show(client.PostAsync(Url, New FormUrlEncodedContent(fields)).Result)
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Requires a leading space and double quotes; with no match, Group 1 is "".
        Return Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value
    End Function

    Private Sub Enter(ByVal address As String, ByVal zip As String)
        ' Only street and ZIP vary. City, state and the phone 555-987-6543 are fixed, and btnNext
        ' is clicked.
        Click("btnNext", "txtAddress", address, "txtAptNumber", "", "txtCity", "Springfield", "ddlState", "IL", "txtZipCode", zip,
              "txtArea", "555", "txtPrefix", "987", "txtExtension", "6543")
    End Sub

    Private Sub AssertSavedAndRedirected(ByVal adr As String, ByVal address As String)
        Assert.Equal(Net.HttpStatusCode.Redirect, response.StatusCode)
        ' adr is "0" after a confirmed, suggested or OK'd address, and "1" after the customer
        ' keeps their own entry.
        Assert.Equal("/mobile/cydetec/user/step2.aspx?adr=" & adr, response.Headers.Location.OriginalString)
        Dim saved = IO.File.ReadAllText(RunDir & "site/App_Data/profiles.xml")
        Assert.Contains("<Address>" & address & "</Address>", saved)
        Assert.Contains("<Phone>555-987-6543</Phone>", saved)
    End Sub

    <Fact>
    Public Sub SignedInCustomerSeesStoredProfile()
        SignIn("jsmith")
        Open()
        Assert.Matches("<title>\s*CydeTec Redemption Step 1\s*</title>", page)
        Dim fields = Form()
        Assert.Equal({"123 MAIN ST", "", "SPRINGFIELD", "IL", "62701", "555", "123", "4567"},
                     {fields("txtAddress"), fields("txtAptNumber"), fields("txtCity"), fields("ddlState"), fields("txtZipCode"),
                      fields("txtArea"), fields("txtPrefix"), fields("txtExtension")})
    End Sub

    <Fact>
    Public Sub StoredPhoneWithOneDashFillsTwoBoxes()
        SignIn("onedash")
        Open()
        Dim fields = Form()
        ' A stored phone with one dash, such as "555-1234", fills the area and prefix boxes and
        ' leaves the extension empty.
        Assert.Equal({"555", "1234", ""}, {fields("txtArea"), fields("txtPrefix"), fields("txtExtension")})
    End Sub

    <Fact>
    Public Sub VisitorGetsEmptyForm()
        Open()
        Assert.Equal(Net.HttpStatusCode.OK, response.StatusCode)
        ' Names starting with "__" are page-state fields; the eight that remain are the visible
        ' fields.
        Dim fields = Form().Where(Function(field) Not field.Key.StartsWith("__")).ToList
        Assert.Equal(8, fields.Count)
        Assert.All(fields, Sub(field) Assert.Equal("", field.Value))
    End Sub

    <Fact>
    Public Sub NextWithEmptyOrWrongFieldsListsEachMessage()
        Open()
        Click("btnNext", "txtZipCode", "123", "txtArea", "55")
        Assert.Contains("Save Error", page)
        For Each message In {"Address is required.", "City is required.", "State is required.", "ZIP Code must be 5 digits or ZIP+4.",
                             "Area code must be 3 digits.", "Phone prefix is required.", "Phone line number is required."}
            Assert.Contains("<br />" & message, page)
        Next
        ' A ZIP value was posted, so it draws the format message, not the required one.
        Assert.DoesNotContain("ZIP Code is required.", page)
    End Sub

    <Fact>
    Public Sub ConfirmedAddressIsSaved()
        SignIn("saver")
        Open()
        Enter("123 Main St", "62701")
        AssertSavedAndRedirected("0", "123 Main St")
    End Sub

    <Fact>
    Public Sub TakenSuggestionIsSaved()
        SignIn("saver")
        Open()
        Enter("456 oak avenue", "62704")
        Assert.Contains("456 oak avenue <br />Springfield, IL 62704", page)
        Assert.Contains("456 OAK AVE <br />SPRINGFIELD, IL 62704", page)
        Click("mpeAddrValidate$btnSuggested")
        AssertSavedAndRedirected("0", "456 OAK AVE")
    End Sub

    <Fact>
    Public Sub KeptEntryIsSavedAfterCancelAsksAgain()
        SignIn("saver")
        Open()
        Enter("456 Oak Avenue", "62704")
        ' Cancel returns the page without the popup and saves nothing. Next then asks again.
        Click("mpeAddrValidate$btnCancel")
        Assert.Equal(Net.HttpStatusCode.OK, response.StatusCode)
        Assert.DoesNotContain("Verify Address", page)
        Click("btnNext")
        Click("mpeAddrValidate$btnEntered")
        AssertSavedAndRedirected("1", "456 Oak Avenue")
    End Sub

    <Fact>
    Public Sub UnknownAddressIsSavedOnlyAfterOk()
        SignIn("saver")
        Open()
        Enter("999 Nowhere Rd", "62701")
        Assert.Contains("Address Validation", page)
        ' An address the service does not know brings up the generic popup instead. Its Cancel
        ' hides it, and OK saves the entry as typed.
        Click("ModalPopup$btnCancel")
        Assert.DoesNotContain("Address Validation", page)
        Click("btnNext")
        Assert.Contains("Address Validation", page)
        Click("ModalPopup$btnOk")
        AssertSavedAndRedirected("0", "999 Nowhere Rd")
    End Sub

    <Fact>
    Public Sub MissingProfileMailsTheErrorAndWarns()
        ' The listing taken beforehand lets Except(before).Single find exactly the one new mail
        ' file.
        Dim before = IO.Directory.GetFiles(RunDir & "mail")
        SignIn("nobody")
        Open()
        Enter("123 Main St", "62701")
        Assert.Contains("Save User Profile", page)
        Dim mail = IO.File.ReadAllText(IO.Directory.GetFiles(RunDir & "mail").Except(before).Single)
        Assert.Contains("The user profile does not exist.", mail)
        Assert.Contains(".SaveUserProfile", mail)
    End Sub

    <Fact>
    Public Sub BackGoesToStep1()
        Open()
        Click("btnBack")
        Assert.Equal("step1.aspx", response.Headers.Location.OriginalString.Split("/"c).Last)
    End Sub

    <Fact>
    Public Sub PageWiresTabNextToPhoneBoxes()
        Open()
        Assert.Contains("<script src=""Controls/autotab.js""", page)
        ' The quotes are HTML-encoded as &#39;, so the match uses that form.
        Assert.Contains("onKeyUp=""TabNext(this, &#39;up&#39;, 3, this.form.txtPrefix)""", page)
        Assert.Contains("TabNext(this, &#39;up&#39;, 3, this.form.txtExtension)", page)
        Assert.Contains("function TabNext(", client.GetStringAsync("http://127.0.0.1:8085/Controls/autotab.js").Result)
    End Sub

End Class
