Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Copies the built site to a temp folder and serves it on a free 127.0.0.1 port through
''' "run.sh serve" (nginx + fastcgi-mono-server4), so that the repo's data files never change.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' The folder holding run.sh; the shipped site and data are read from below it.
    ''' </summary>
    Public ReadOnly Root As String
    Public ReadOnly SiteDir As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly host As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test output folder until run.sh is found; TrimEnd makes
        ' GetDirectoryName drop the last folder, not just the trailing slash.
        Do Until File.Exists(Path.Combine(Root, "run.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        ' A new folder for each fixture, so each run serves and edits its own copy.
        SiteDir = Path.Combine(Path.GetTempPath(), "valdevex-" & Guid.NewGuid().ToString("N"))
        CopyFolder(Path.Combine(Root, "001_ValdeVex/src"), SiteDir)
        ' Port 0 lets the system pick a free port; the listener is stopped at once so the server
        ' can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = "http://127.0.0.1:" & port & "/"
        ' Paths are quoted, so a folder with spaces reaches run.sh as one argument.
        host = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}/run.sh"" serve ""{1}"" {2}", Root, SiteDir, port)) With {.UseShellExecute = False})
        Dim started As Date = Date.Now
        Do
            Try
                Using client As New WebClient()
                    client.DownloadString(BaseUrl & "default.aspx")
                End Using
                Exit Do
            Catch ex As WebException When Date.Now - started < TimeSpan.FromSeconds(90)
                Threading.Thread.Sleep(500)
            End Try
        Loop
    End Sub

    ''' <summary>Puts the shipped data files back into the served copy.</summary>
    Public Sub ResetData()
        ' Copies with overwrite, so shipped files come back as shipped, while files that tests
        ' added and that the shipped folder lacks are left in place.
        CopyFolder(Path.Combine(Root, "001_ValdeVex/src/data"), DataPath(""))
    End Sub

    Public Function DataPath(ByVal file As String) As String
        Return Path.Combine(SiteDir, "data", file)
    End Function

    ''' <summary>Reads a table of a data file as the site does.</summary>
    Public Function Table(ByVal file As String, ByVal name As String) As Data.DataTable
        Dim ds As New Data.DataSet()
        ds.ReadXml(DataPath(file))
        ' Tables(name) gives Nothing when the file has no such table.
        Return ds.Tables(name)
    End Function

    ''' <summary>Writes news.xml with one item for each "id|title|from|to|zone".</summary>
    Public Sub WriteNews(ParamArray ByVal items As String())
        ' For "7|a|2025-01-01|2025-01-01|1" this writes newsid 7, title a, summary "a sum",
        ' content "a text", both dates, user admin and zone 1. DirectCast makes the split array
        ' the format arguments rather than a single argument.
        File.WriteAllText(DataPath("news.xml"), "<news>" & String.Concat(items.Select(Function(i) String.Format("<newsitem><newsid>{0}</newsid><newstitle>{1}</newstitle><newssum>{1} sum</newssum><newscontent>{1} text</newscontent><datefrom>{2}</datefrom><dateto>{3}</dateto><newssource /><user>admin</user><zone>{4}</zone></newsitem>", DirectCast(i.Split("|"c), Object())))) & "</news>")
    End Sub

    Public Sub WriteZones(ParamArray ByVal zones As String())
        File.WriteAllText(DataPath("zones.xml"), "<zones>" & String.Concat(zones.Select(Function(z) String.Format("<zone><id>{0}</id><description>{1}</description></zone>", DirectCast(z.Split("|"c), Object())))) & "</zones>")
    End Sub

    ''' <summary>
    ''' Skips each folder named obj, at any depth.
    ''' </summary>
    Private Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
        Next
        For Each d In Directory.GetDirectories(source)
            If Path.GetFileName(d) <> "obj" Then CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends TERM to the bash process started above, then waits up to 10 seconds for it to end
        ' before the temp folder is deleted.
        Process.Start("kill", "-TERM " & host.Id).WaitForExit()
        host.WaitForExit(10000)
        Directory.Delete(SiteDir, True)
    End Sub
End Class

''' <summary>
''' xUnit builds one SiteFixture for every class marked Collection("site") and runs those classes
''' one after another, never in parallel, so they share one server and data folder in turn.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
