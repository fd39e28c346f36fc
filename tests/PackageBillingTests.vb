Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

'Drives the page over HTTP as start.sh serves it; the sample is loaded afresh before each test.
Public Class PackageBillingTests

    Private Const Url As String = "http://127.0.0.1:8087/IP_ipPackageBilling.aspx"
    ''' <summary>
    ''' Script the page emits when a package action runs with no package chosen.
    ''' </summary>
    Private Const NoPackage As String = "ShowError('Warning','Select any package from applied package list')"

    ''' <summary>
    ''' xUnit builds a new instance per test, so this reloads schema.sql then sample.sql before
    ''' every test; ON_ERROR_STOP makes psql exit nonzero on the first SQL error, failing the test,
    ''' and environment variables reach psql only with UseShellExecute False.
    ''' </summary>
    Public Sub New()
        Dim db As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../db/"))
        Dim psql As New ProcessStartInfo("psql", "-q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U ipbilling ipbilling -f schema.sql -f sample.sql") With {
            .WorkingDirectory = db, .UseShellExecute = False}
        psql.EnvironmentVariables("PGPASSWORD") = "ipbilling"
        psql.EnvironmentVariables("PGOPTIONS") = "-c client_min_messages=warning"
        Using p As Process = Process.Start(psql)
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the HTML-decoded value of a double-quoted attribute preceded by whitespace, or
    ''' Nothing; value on &lt;input value="a&amp;amp;b"&gt; gives a&amp;b.
    ''' </summary>
    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    'Posts the form back as a browser does: every input (a checkbox only when checked), the changes (name, value; Nothing unticks) and the button.
    Private Shared Function PostBack(ByVal html As String, ByVal button As String, ByVal ParamArray changes() As String) As String
        Dim form As New NameValueCollection
        For Each m As Match In Regex.Matches(html, "<input[^>]*>")
            Dim type As String = Attr(m.Value, "type")
            ' Submit inputs are skipped so only the clicked button posts; unchecked checkboxes are
            ' skipped as in a browser, and checked ones post on.
            If type = "submit" OrElse (type = "checkbox" AndAlso Not m.Value.Contains("checked")) Then Continue For
            form(Attr(m.Value, "name")) = If(type = "checkbox", "on", If(Attr(m.Value, "value"), ""))
        Next
        ' Pairs are name then value, so the count must be even; removing first lets a Nothing
        ' value untick a checkbox, and a later pair for a name wins.
        For i As Integer = 0 To changes.Length - 1 Step 2
            form.Remove(changes(i))
            If changes(i + 1) IsNot Nothing Then form(changes(i)) = changes(i + 1)
        Next
        ' ASP.NET finds the clicked button by its name in the post.
        form(button) = "x"
        Using web As New WebClient
            Return Encoding.UTF8.GetString(web.UploadValues(Url, form))
        End Using
    End Function

    Private Shared Function OpenPage() As String
        Using web As New WebClient
            Return web.DownloadString(Url)
        End Using
    End Function

    Private Shared Function LoadPatient(ByVal patientId As String) As String
        ' Types the ID into a fresh page and clicks the patient button.
        Return PostBack(OpenPage(), "btnGetPatient", "txtPatientID", patientId)
    End Function

    'Clicks the package's row as the browser's SelectPackage does: the row's cells and codes go into the package fields.
    Private Shared Function ChoosePackage(ByVal html As String, ByVal name As String, ByVal button As String, ByVal ParamArray changes() As String) As String
        ' Captures the package code, the numeric detail code and the five cells after the name;
        ' the name enters the pattern unescaped, so it must hold no regex metacharacters.
        Dim row As Match = Regex.Match(html, "SelectPackage\(this, '(\w+)', '(\d+)'\)""><td>" & name & "</td>((?:\s*<td>[^<]*</td>){5})")
        Assert.True(row.Success, name)
        Dim cells = Regex.Matches(row.Groups(3).Value, "<td>([^<]*)</td>")
        Dim fields As New List(Of String) From {"txtPackname", name, "hidPkcode", row.Groups(1).Value, "hidDetcode", row.Groups(2).Value}
        Dim ids() As String = {"txtAmount", "txtStdate", "txtDuration", "txtEndDate", "txtAppAmount"}
        For i As Integer = 0 To 4
            fields.AddRange({ids(i), cells(i).Groups(1).Value})
        Next
        ' Appended last, the caller's changes override the copied fields.
        fields.AddRange(changes)
        Return PostBack(html, button, fields.ToArray())
    End Function

    'The item's table row, found by its description.
    Private Shared Function ItemRow(ByVal html As String, ByVal descr As String) As String
        ' The tempered (?:(?!</tr>).)* keeps the match within one row, and Singleline lets it
        ' cross line breaks.
        Dim m As Match = Regex.Match(html, "<tr id=""\w*rwSelected\w*""(?:(?!</tr>).)*<td>" & Regex.Escape(descr) & "</td>(?:(?!</tr>).)*</tr>", RegexOptions.Singleline)
        Return If(m.Success, m.Value, Nothing)
    End Function

    Private Shared Function Ticked(ByVal row As String) As Boolean
        ' True when a checkbox in the row carries checked after its type attribute.
        Return Regex.IsMatch(row, "type=""checkbox""[^>]*checked")
    End Function

    ''' <summary>
    ''' Before any patient loads, all six billing sections render with no inline style.
    ''' </summary>
    <Fact>
    Public Sub OpenPageShowsEmptyFormWithSectionsHidden()
        Dim html As String = OpenPage()
        Assert.Contains("<input name=""txtPatientID"" id=""txtPatientID"" type=""text"" />", html)
        For Each section In {"Rom", "Svc", "Vst", "Bill", "Phb", "Sur"}
            Assert.Contains("<div id=""BillMain" & section & """ class=""section"">", html)
        Next
    End Sub

    ''' <summary>
    ''' A known patient fills the name and the read-only IP number and lists the packages.
    ''' </summary>
    <Fact>
    Public Sub LoadPatientFillsPatientAndListsPackages()
        Dim html As String = LoadPatient("P1001")
        Assert.Contains("value=""Ravi Kumar""", html)
        Assert.Contains("id=""txtIpno"" type=""text"" readonly=""readonly"" value=""IP5001""", html)
        Assert.Contains("<td>Knee Replacement</td>", html)
        Assert.Contains("<td>Physiotherapy</td>", html)
    End Sub

    <Fact>
    Public Sub LoadPatientWarnsOfBlockedAndUnknownPatients()
        Dim blocked As String = LoadPatient("P1002")
        Assert.Contains("ShowError('Warning() ','Patient blocked: last month\u0027s bill unpaid');", blocked)
        Assert.DoesNotContain("Lata Menon", blocked)
        Dim unknown As String = LoadPatient("P9999")
        Assert.Contains("ShowError('Warning','No admission found for this patient ID')", unknown)
        Assert.DoesNotContain("<td>Knee Replacement</td>", unknown)
    End Sub

    ''' <summary>
    ''' This row layout is what ChoosePackage reads: code, numeric detail code, name, amount to two
    ''' decimals, then dates, duration and applied amount.
    ''' </summary>
    <Fact>
    Public Sub ChoosePackageRowCarriesItsFields()
        Assert.Matches("SelectPackage\(this, 'PK01', '\d+'\)""><td>Knee Replacement</td><td>150000.00</td>\s*<td>01/12/2026</td><td>5</td><td>05/12/2026</td><td>140000.00</td>", LoadPatient("P1001"))
    End Sub

    ''' <summary>
    ''' Items outside the package's date span are absent, its own items ticked and other packages'
    ''' items highlighted with #FDD7E4; totals show thousands separators while hidTotAmount holds
    ''' the plain sum, and without a chosen package the button only warns.
    ''' </summary>
    <Fact>
    Public Sub GetDetailsListsPackageItemsWithinItsDates()
        Dim html As String = ChoosePackage(LoadPatient("P1001"), "Knee Replacement", "btnGetDetails")
        Assert.True(Ticked(ItemRow(html, "X-Ray Knee")))
        Assert.False(Ticked(ItemRow(html, "Paracetamol 500mg")))
        Assert.Null(ItemRow(html, "Blood Test"))
        Assert.Contains("background-color:#FDD7E4", ItemRow(html, "Visit Dr. A. Menon (physio)"))
        Assert.DoesNotContain("background-color", ItemRow(html, "Visit Dr. S. Rao"))
        Assert.Contains("<div id=""BillTotSur"" class=""section"" style=""display:block;"">Total : 25,000.00</div>", html)
        Assert.Contains("name=""hidTotAmount"" id=""hidTotAmount"" type=""hidden"" value=""101050""", html)
        Assert.Contains(NoPackage, PostBack(LoadPatient("P1001"), "btnGetDetails"))
    End Sub

    ''' <summary>
    ''' With no package chosen every item is listed and keeps its own package code.
    ''' </summary>
    <Fact>
    Public Sub PackageDetailsListsAllItemsAsTheyAre()
        Dim html As String = PostBack(LoadPatient("P1001"), "btnGetPackDetl")
        Assert.NotNull(ItemRow(html, "Blood Test"))
        Assert.Contains("value=""PK02""", ItemRow(html, "Ibuprofen Gel"))
        Assert.Contains("<div id=""BillTotSvc"" class=""section"" style=""display:block;"">Total : 1,200.00</div>", html)
    End Sub

    ''' <summary>
    ''' Ticking chkExludedItem hides ticked rows with display:none and leaves unticked ones shown.
    ''' </summary>
    <Fact>
    Public Sub ExcludedItemsHidesTickedItems()
        Dim html As String = ChoosePackage(LoadPatient("P1001"), "Knee Replacement", "btnGetDetails", "chkExludedItem", "on")
        Assert.Contains("display:none", ItemRow(html, "X-Ray Knee"))
        Assert.DoesNotContain("display:none", ItemRow(html, "Paracetamol 500mg"))
    End Sub

    ''' <summary>
    ''' chkInclude names are generated by ASP.NET, so they are read from the rows; after ticking one
    ''' item, unticking another and saving, choosing the package again shows the new links while its
    ''' name field is cleared.
    ''' </summary>
    <Fact>
    Public Sub SaveMovesTickedItemsAndRoomsIntoPackage()
        Dim details As String = ChoosePackage(LoadPatient("P1001"), "Knee Replacement", "btnGetDetails")
        Dim paracetamol As String = Attr(Regex.Match(ItemRow(details, "Paracetamol 500mg"), "<input name=""[^""]*chkInclude""").Value, "name")
        Dim xray As String = Attr(Regex.Match(ItemRow(details, "X-Ray Knee"), "<input name=""[^""]*chkInclude""").Value, "name")
        Dim saved As String = PostBack(details, "btSave", paracetamol, "on", xray, Nothing)
        Assert.Contains("ShowError('Info','Data saved successfully.');", saved)
        Assert.Contains("id=""txtPackname"" type=""text"" readonly=""readonly"" value="""" />", saved)
        Assert.Contains("<td>Knee Replacement</td>", saved)
        Dim again As String = ChoosePackage(saved, "Knee Replacement", "btnGetDetails")
        Assert.True(Ticked(ItemRow(again, "Paracetamol 500mg")))
        Assert.False(Ticked(ItemRow(again, "X-Ray Knee")))
        Assert.True(Ticked(ItemRow(again, "Semi Private S1-03")))
        Assert.Contains("background-color:#FDD7E4", ItemRow(again, "Visit Dr. A. Menon (physio)"))
    End Sub

    ''' <summary>
    ''' A total the database rejects, or an empty one, fails the save, and the rollback keeps the
    ''' previously linked item ticked.
    ''' </summary>
    <Fact>
    Public Sub SaveWarnsWithoutPackageAndWhenDatabaseRefuses()
        Assert.Contains(NoPackage, PostBack(LoadPatient("P1001"), "btSave"))
        Dim details As String = ChoosePackage(LoadPatient("P1001"), "Knee Replacement", "btnGetDetails")
        Dim refused As String = PostBack(details, "btSave", "hidTotAmount", "99999999999999")
        Assert.Contains("ShowError('Warning','Failed to Save');", refused)
        Assert.Contains("ShowError('Warning','Failed to Save');", PostBack(details, "btSave", "hidTotAmount", ""))
        Assert.True(Ticked(ItemRow(ChoosePackage(refused, "Knee Replacement", "btnGetDetails"), "X-Ray Knee")))
    End Sub

    ''' <summary>
    ''' Clear empties patient, packages and items and sets display:none on both main and total
    ''' sections.
    ''' </summary>
    <Fact>
    Public Sub ClearEmptiesAndHidesEverything()
        Dim html As String = PostBack(ChoosePackage(LoadPatient("P1001"), "Knee Replacement", "btnGetDetails"), "btClear")
        Assert.DoesNotContain("Ravi Kumar", html)
        Assert.DoesNotContain("<td>Knee Replacement</td>", html)
        Assert.Null(ItemRow(html, "X-Ray Knee"))
        Assert.Contains("<div id=""BillMainRom"" class=""section"" style=""display:none;"">", html)
        Assert.Contains("<div id=""BillTotRom"" class=""section"" style=""display:none;"">", html)
    End Sub

End Class
