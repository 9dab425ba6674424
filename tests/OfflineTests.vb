Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports BraviRia

''' <summary>Offline sending and folder import, and the rules they rest on.</summary>
Public Class OfflineTests
    ''' <summary>
    ''' This is the same GUID that Site.MakeLocation writes by default, so rows built with it match
    ''' the site's own GUID.
    ''' </summary>
    Private Const SiteGuid As String = "7f3a9c1e-0b2d-4e5f-8a6b-1c2d3e4f5a6b"

    ''' <summary>
    ''' A guid of Nothing drops the GUID attribute altogether. Sql(SiteGuid, "1.0001", "Delete")
    ''' gives an Sql element with that GUID and version around an empty Delete element for table T.
    ''' </summary>
    Private Shared Function Sql(ByVal guid As String, ByVal version As String, Optional ByVal change As String = "Insert") As String
        Return "<Sql" & If(guid Is Nothing, "", " GUID=""" & guid & """") & " Version=""" & version & """><" & change & " Table=""T"" /></Sql>"
    End Function

    ''' <summary>The branch (location 2, offline) with export and import folders under its own folder.</summary>
    Private Shared Function Branch(ByVal site As Site) As String()
        ' Index 0 is the export folder and index 1 the import folder. Only the import folder is
        ' created here.
        Dim folders = {Path.Combine(site.Folder, "Export"), Path.Combine(site.Folder, "Import")}
        site.MakeLocation(2, "Branch", 55)
        site.AddLocation(1, "HeadOffice")
        site.Exec("UPDATE Server SET ExportFolder = @p0, ImportFolder = @p1", folders(0), folders(1))
        Directory.CreateDirectory(folders(1))
        Return folders
    End Function

    ''' <summary>
    ''' entries holds name and content in alternating pairs, so an odd count fails on the last name.
    ''' </summary>
    Friend Shared Sub MakeZip(ByVal file As String, ByVal ParamArray entries As String())
        Using z = ZipFile.Open(file, ZipArchiveMode.Create)
            For i = 0 To entries.Length - 1 Step 2
                Using w As New StreamWriter(z.CreateEntry(entries(i)).Open())
                    w.Write(entries(i + 1))
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The branch's settings as the start leaves them, for calls in this process.</summary>
    Private Shared Function InProcess(ByVal site As Site, Optional ByVal localGuid As String = SiteGuid) As String()
        ' The program's shared settings table is filled as a start would fill it, so methods run
        ' through CallModule in this process use this site's database and folders. localGuid
        ' changes only the table entry; the Server row keeps SiteGuid.
        Dim folders = Branch(site)
        HashTableAddOrUpdate(HTKey.ConnectionString, site.ConnectionString)
        HashTableAddOrUpdate(HTKey.MethodOfLink, 55)
        HashTableAddOrUpdate(HTKey.MLDefaultLocation, "2")
        HashTableAddOrUpdate(HTKey.MLGUID, localGuid)
        HashTableAddOrUpdate(HTKey.ExportPath, folders(0))
        HashTableAddOrUpdate(HTKey.ImportPath, folders(1))
        Return folders
    End Function

    ''' <summary>
    ''' The outbox rows are: row 1, a bare Sql element, which is removed and not sent; rows 2 and 3,
    ''' which are sent to location 1 in one zip. The test expects two rows left, both marked
    ''' uploaded.
    ''' </summary>
    <Fact>
    Public Sub OfflineSendZipsTheOutboxOfEachLocation()
        Using site As New Site("offsend")
            Dim folder = Path.Combine(Branch(site)(0), "HeadOffice")
            site.Exec("INSERT INTO OutBoxData (ID, OutBoxXML, LocationID) VALUES (1, '<Sql />', 1), (2, @p0, 1), (3, @p1, 1)", Sql(SiteGuid, "1.0001"), Sql(SiteGuid, "1.0001", "Delete"))
            site.Start("start")
            ' The folder must hold exactly one file, and that file must be a zip.
            Assert.True(Site.WaitFor(Function() Directory.Exists(folder) AndAlso Directory.GetFiles(folder).Length = 1 AndAlso Directory.GetFiles(folder, "*.zip").Length = 1, 40), site.Log)
            Dim zip = Directory.GetFiles(folder).Single()
            Assert.StartsWith("From_2_To_1_", Path.GetFileName(zip))
            Using z = ZipFile.OpenRead(zip)
                ' Entries are sorted by name. Each entry's captured one-digit id is prefixed to
                ' its trimmed text, so name and content are checked together.
                Dim sent = z.Entries.OrderBy(Function(e) e.Name).Select(Function(e) Regex.Match(e.Name, "^From_2_To_1_Id_(\d)_Time_[^_]+\.xml$").Groups(1).Value & New StreamReader(e.Open()).ReadToEnd().Trim())
                Assert.Equal({"2" & Sql(SiteGuid, "1.0001"), "3" & Sql(SiteGuid, "1.0001", "Delete")}, sent)
            End Using
            Assert.Equal({2, 3}, site.Query("SELECT ID FROM OutBoxData WHERE IsUploaded = 1 ORDER BY ID").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
            Assert.Equal(2, CInt(site.Scalar("SELECT COUNT(*) FROM OutBoxData")))
            Assert.Contains("Total data sent OFFLINE: 2", site.Log)
        End Using
    End Sub

    ''' <summary>
    ''' In the first zip, id 11 passes, id 12 has a different GUID, id 13 has an older version, and
    ''' notes.xml does not follow the naming pattern. The second zip repeats id 11, and the third
    ''' has an entry that climbs out of the folder. The test expects row 11 stored once, the third
    ''' zip left unopened, notes.xml left in the folder, and nothing written above the folder.
    ''' </summary>
    <Fact>
    Public Sub FolderImportStoresCheckedFilesAndKeepsAnEscapingZip()
        Using site As New Site("offimport")
            Dim import = Branch(site)(1)
            MakeZip(Path.Combine(import, "From_1_To_2_Time_1_pc_mac.zip"),
                    "From_1_To_2_Id_11_Time_1.xml", Sql(SiteGuid, "1.0001"),
                    "From_1_To_2_Id_12_Time_1.xml", Sql("00000000-0000-0000-0000-000000000000", "1.0001"),
                    "From_1_To_2_Id_13_Time_1.xml", Sql(SiteGuid, "0.5"),
                    "notes.xml", "<notes />")
            MakeZip(Path.Combine(import, "From_1_To_2_Time_2_pc_mac.zip"), "From_1_To_2_Id_11_Time_2.xml", Sql(SiteGuid, "1.0001"))
            MakeZip(Path.Combine(import, "From_1_To_2_Time_3_pc_mac.zip"), "../From_1_To_2_Id_15_Time_3.xml", Sql(SiteGuid, "1.0001"))
            site.Start("start")
            Assert.True(site.WaitForLog("Version mismatch", 40), site.Log)
            ' The test waits until only the third zip is left among the From files.
            Assert.True(Site.WaitFor(Function() Directory.GetFiles(import, "From*").Length = 1, 10))
            Assert.Equal(Sql(SiteGuid, "1.0001"), CStr(site.Scalar("SELECT InboxXML FROM InboxData WHERE ID = 11")).Trim())
            Assert.Equal(1, CInt(site.Scalar("SELECT COUNT(*) FROM InboxData")))
            Assert.Equal({"From_1_To_2_Time_3_pc_mac.zip", "notes.xml"}, Directory.GetFiles(import).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.False(File.Exists(Path.Combine(site.Folder, "From_1_To_2_Id_15_Time_3.xml")))
            Assert.Contains("GUID mismatch (" & SiteGuid & " : 00000000-0000-0000-0000-000000000000)", site.Log)
            Assert.Contains("Version mismatch : 1.0001  and incoming version : 0.5", site.Log)
            Assert.Contains("Error importing data: ../From_1_To_2_Id_15_Time_3.xml", site.Log)
        End Using
    End Sub

    ''' <summary>A file is refused only when both sides have a GUID and they differ.</summary>
    <Theory>
    <InlineData("", SiteGuid, True)>
    <InlineData(Nothing, SiteGuid, True)>
    <InlineData("00000000-0000-0000-0000-000000000000", "", True)>
    <InlineData("00000000-0000-0000-0000-000000000000", SiteGuid, False)>
    Public Sub ImportChecksTheGuid(ByVal fileGuid As String, ByVal localGuid As String, ByVal stored As Boolean)
        Using site As New Site("guid")
            ' The file goes straight into the import folder, without a zip.
            Dim file = Path.Combine(InProcess(site, localGuid)(1), "From_1_To_2_Id_21_Time_1.xml")
            IO.File.WriteAllText(file, Sql(fileGuid, "1.0001"))
            Site.CallModule("ImportToDisc")
            Assert.Equal(If(stored, 1, 0), CInt(site.Scalar("SELECT COUNT(*) FROM InboxData WHERE ID = 21")))
            ' The file is deleted whether it was stored or refused.
            Assert.False(IO.File.Exists(file))
        End Using
    End Sub

    ''' <summary>2.0122 and newer, or the database's version, is stored; an older file only when it deletes, with the database's version.</summary>
    <Theory>
    <InlineData("2.5", "Insert", "2.5")>
    <InlineData("0.5", "Delete", "1.0001")>
    <InlineData("1.5", "Delete", Nothing)>
    Public Sub ImportChecksTheVersion(ByVal version As String, ByVal change As String, ByVal storedVersion As String)
        Using site As New Site("version")
            IO.File.WriteAllText(Path.Combine(InProcess(site)(1), "From_1_To_2_Id_22_Time_1.xml"), Sql(SiteGuid, version, change))
            Site.CallModule("ImportToDisc")
            Dim xml = site.Scalar("SELECT InboxXML FROM InboxData WHERE ID = 22")
            ' A missing row gives Nothing. In the three cases, 2.5 Insert is stored as 2.5, 0.5
            ' Delete comes back with version 1.0001, and 1.5 Delete is not stored.
            Assert.Equal(storedVersion, If(xml Is Nothing, Nothing, XElement.Parse(xml).@Version))
        End Using
    End Sub

    ''' <summary>
    ''' The absolute entry must not be extracted, and UnZipFiles returns False. The entry that goes
    ''' into sub and back out resolves inside the import folder, so it is extracted and the call
    ''' returns True. The target folder is passed with a trailing backslash.
    ''' </summary>
    <Theory>
    <InlineData("/tmp/From_1_To_2_Id_23_Time_1.xml", False)>
    <InlineData("sub/../From_1_To_2_Id_23_Time_1.xml", True)>
    Public Sub UnzipRefusesAnEntryOutsideTheFolder(ByVal entry As String, ByVal extracted As Boolean)
        Using site As New Site("unzip")
            Dim import = InProcess(site)(1)
            Dim zip = Path.Combine(site.Folder, "From_1_To_2_Time_1_pc_mac.zip")
            MakeZip(zip, entry, Sql(SiteGuid, "1.0001"))
            Assert.Equal(extracted, Site.CallModule("UnZipFiles", zip, import & "\"))
            Assert.Equal(extracted, File.Exists(Path.Combine(import, "From_1_To_2_Id_23_Time_1.xml")))
        End Using
    End Sub

    ''' <summary>A folder whose files cannot be zipped is left for a later run, and the next folder's zip holds its own files only.</summary>
    <Theory>
    <InlineData("CreateZipFile")>
    <InlineData("CreateAttachment")>
    Public Sub ZipFailureInOneFolderLeavesTheNextFolderWhole(ByVal method As String)
        ' A symbolic link to a missing path makes the Gone folder's file unreadable, while
        ' HeadOffice holds one real file. The call runs on a background thread joined for 30
        ' seconds, so a hang fails the test rather than blocking the run. HeadOffice must then
        ' hold a single zip containing only its own entry.
        Using site As New Site("zipfail")
            Dim export = InProcess(site)(0)
            Directory.CreateDirectory(Path.Combine(export, "Gone"))
            Diagnostics.Process.Start("ln", "-s /nonexistent " & Path.Combine(export, "Gone", "From_2_To_3_Id_4_Time_1.xml")).WaitForExit()
            Directory.CreateDirectory(Path.Combine(export, "HeadOffice"))
            File.WriteAllText(Path.Combine(export, "HeadOffice", "From_2_To_1_Id_5_Time_1.xml"), Sql(SiteGuid, "1.0001"))
            Dim zipping As New Threading.Thread(Sub() Site.CallModule(method)) With {.IsBackground = True}
            zipping.Start()
            Assert.True(zipping.Join(30000))
            Using z = ZipFile.OpenRead(Directory.GetFiles(Path.Combine(export, "HeadOffice")).Single())
                Assert.Equal({"From_2_To_1_Id_5_Time_1.xml"}, z.Entries.Select(Function(e) e.Name))
            End Using
        End Using
    End Sub

    ''' <summary>Only the row whose whole text is an empty Sql element, in any case, is deleted unsent.</summary>
    <Fact>
    Public Sub SendDeletesTheEmptySqlRowOnly()
        ' Row 4, whose text is an upper-case empty Sql element padded with spaces, is deleted. Row
        ' 5, an Sql element with an explicit closing tag, is sent in one zip.
        Using site As New Site("emptysql")
            Dim export = InProcess(site)(0)
            site.Exec("INSERT INTO OutBoxData (ID, OutBoxXML, LocationID) VALUES (4, ' <SQL /> ', 1), (5, '<Sql></Sql>', 1)")
            Site.CallModule("SendOutBoxData")
            Assert.Equal(5, CInt(site.Scalar("SELECT ID FROM OutBoxData WHERE IsUploaded = 1")))
            Assert.Equal(1, CInt(site.Scalar("SELECT COUNT(*) FROM OutBoxData")))
            Assert.Single(Directory.GetFiles(export, "From_2_To_1_*.zip", SearchOption.AllDirectories))
        End Using
    End Sub

    ''' <summary>The parts of a file name are counted along the whole path: a path with "_" shifts them.</summary>
    <Theory>
    <InlineData("/tmp/Import\From_1_To_2_Id_7_Time_1215.xml", 1, "1")>
    <InlineData("/tmp/Import\From_1_To_2_Id_7_Time_1215.xml", 5, "7")>
    <InlineData("/tmp/my_import/From_1_To_2_Id_7_Time_1215.xml", 5, "Id")>
    Public Sub ParseRemoteFileCountsPartsAlongThePath(ByVal file As String, ByVal position As Integer, ByVal part As String)
        ' Parts are zero-based after splitting the whole path on "_". For
        ' "/tmp/Import\From_1_To_2_Id_7_Time_1215.xml", part 0 is "/tmp/Import\From", part 1 is
        ' "1" and part 5 is "7". The underscore in "my_import" adds one part, so part 5 becomes
        ' "Id".
        Assert.Equal(part, Site.CallModule("ParseRemoteFile", file, position))
    End Sub
End Class
