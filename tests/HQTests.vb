Imports System.IO

Public Class HQTests
    Inherits PageTest

    ''' <summary>A second database on the local MariaDB with the shipped schema and data, as a shop's HQ.</summary>
    Private Shared Sub HQDatabase()
        ' SHOW DATABASES gives no row when pos_hq is missing, and ExecuteScalar then returns
        ' Nothing, so the database is built only once and later runs reuse it.
        If Db("SHOW DATABASES LIKE 'pos_hq'") Is Nothing Then
            ' The folder that holds src is taken as four levels up from the test binaries.
            Dim appData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "App_Data")
            ' Db runs all these statements on one connection, so USE pos_hq holds for both scripts
            ' and the staff insert. Every later Db call opens a fresh connection on pos and must
            ' name pos_hq explicitly.
            Db("CREATE DATABASE pos_hq CHARACTER SET utf8mb4; USE pos_hq; " & File.ReadAllText(Path.Combine(appData, "schema.sql")) & File.ReadAllText(Path.Combine(appData, "data.sql")) &
               "INSERT INTO staffs VALUES (2, 'tester', UPPER(SHA1('secret')), 'Test', 'Buyer', 1);")
        End If
        ' Reset clears only the pos database, so documents the test staff left in pos_hq on a
        ' previous run are removed here.
        Db("DELETE FROM pos_hq.document WHERE InsertStaffID=2")
    End Sub

    <Fact>
    Public Sub DocumentsLandInAReachableHQDatabase()
        HQDatabase()
        ' Reset sets this back to 0 after each test.
        Db("UPDATE globalproperty SET CreateConnectionDatabasePODocument=99")
        Db("UPDATE shophqaddress SET IPConnection='127.0.0.1', DatabaseName='pos_hq'")
        Dim id As Integer = WorkingDocument()
        Assert.Equal(1, CInt(Db("SELECT DocumentStatus FROM pos_hq.document WHERE DocumentID=@p0 AND InsertStaffID=2", id)))
        ' The document must exist only in pos_hq and not in the branch's own document table.
        Assert.Equal(0L, Db("SELECT COUNT(*) FROM document WHERE InsertStaffID=2"))
        Assert.DoesNotContain("display:none", Browser.Tag("btnReload"))
    End Sub

    <Fact>
    Public Sub AnUnreachableHQShowsTheMessageAndLocksThePage()
        Db("UPDATE globalproperty SET CreateConnectionDatabasePODocument=99")
        ' A name under .invalid never resolves, so the connection to HQ fails.
        Db("UPDATE shophqaddress SET IPConnection='hq.invalid'")
        Browser.SignIn()
        Assert.Equal("Cannot connect to the HQ database.", Browser.Text("msgResponse"))
        Assert.Contains("disabled", Browser.Tag("btnCreateDocument"))
        Assert.Contains("disabled", Browser.Tag("ddlVendorGroup"))
        Assert.Contains("readonly", Browser.Tag("txtNote").ToLower())
    End Sub

    <Fact>
    Public Sub ReloadIsHiddenWhenDocumentsStayInTheBranch()
        Assert.Contains("display:none", Browser.SignIn().Tag("btnReload"))
    End Sub
End Class
