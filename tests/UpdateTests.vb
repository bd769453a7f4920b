' Runs the library against the MU web service stand-in (stubs/MUService/start), as a handheld application would.

Public Class UpdateTests

    ''' <summary>
    ''' Service endpoint used by every test unless NewUpdater is given another URL.
    ''' </summary>
    Private Const URL As String = "http://localhost:8080/MU/MU.asmx"
    ''' <summary>
    ''' The trailing slash matters because paths are built by concatenation, so AppPath &amp;
    ''' "MU.ver" gives /tmp/MU/MU.ver.
    ''' </summary>
    Private Const AppPath As String = "/tmp/MU/"
    ''' <summary>
    ''' This is the folder the service serves for application "MU", reached four levels up from the
    ''' test output folder. The tests compare downloaded bytes against these originals.
    ''' </summary>
    Private ReadOnly ServedPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/MUService/Updates/MU/")

    ' Lays out the application's folder with the given .ver contents (Nothing: no .ver file).
    Private Function NewUpdater(ByVal sVersion As String, Optional ByVal sURL As String = URL) As MUGPDAWebMU.clsMUGPDAWebMU
        ' Each test starts from an empty folder, so .upd, .info and updater files left by an
        ' earlier test cannot change its counts or files.
        If Directory.Exists(AppPath) Then Directory.Delete(AppPath, True)
        Directory.CreateDirectory(AppPath)
        ' Passing Nothing leaves no version file, and the info file then records PreviousVersion
        ' 1.
        If sVersion IsNot Nothing Then File.WriteAllText(AppPath & "MU.ver", sVersion)
        Dim oMU As New MUGPDAWebMU.clsMUGPDAWebMU
        oMU.URL = sURL
        Return oMU
    End Function

    <Fact>
    Public Sub CheckForUpdatesCountsWhatIsNewerThanTheVersionFile()
        ' With version 2, the service returns the rows newer than 2 plus its version -1 updater
        ' row, which gives two.
        Dim oMU = NewUpdater("2")
        Dim iNumUpdates As Integer
        Assert.Equal(0, oMU.CheckForUpdates(AppPath, "PDA01", "MU", iNumUpdates))
        Assert.Equal(2, iNumUpdates) 'Help.txt at version 3, and the updater
    End Sub

    <Fact>
    Public Sub PrepForUpdateWritesTheUpdatesTheUpdaterAndItsInfo()
        Dim oMU = NewUpdater(Nothing)
        Dim iNumUpdates As Integer
        Dim bRunUpdater As Boolean
        Dim sUpdaterFullFileName As String = Nothing
        Assert.Equal(0, oMU.CheckForUpdates(AppPath, "PDA01", "MU", iNumUpdates))
        ' With no version file, three rows come back: MU.ini, Help.txt and the updater.
        Assert.Equal(3, iNumUpdates)

        Assert.Equal(0, oMU.PrepForUpdate("MU.exe", bRunUpdater, sUpdaterFullFileName))
        Assert.True(bRunUpdater)
        Assert.Equal(AppPath & "ExeUpdater.exe", sUpdaterFullFileName)
        Assert.Equal(File.ReadAllBytes(ServedPath & "ExeUpdater.exe"), File.ReadAllBytes(sUpdaterFullFileName))
        Assert.Equal(File.ReadAllBytes(ServedPath & "MU.ini"), File.ReadAllBytes(AppPath & "MU.ini.upd"))
        Assert.Equal(File.ReadAllBytes(ServedPath & "Help.txt"), File.ReadAllBytes(AppPath & "Help.txt.upd"))
        ' Each update except the updater is listed as File:<downloaded .upd>, <target>, and every
        ' line ends with CRLF.
        Assert.Equal("Path: /tmp/MU/" & vbCrLf & "AppName: MU" & vbCrLf & "Executable: MU.exe" & vbCrLf &
                     "VersionFileName: /tmp/MU/MU.ver" & vbCrLf & "PreviousVersion: 1" & vbCrLf & "UpdateVersion: 3" & vbCrLf &
                     "File:/tmp/MU/MU.ini.upd, /tmp/MU/MU.ini" & vbCrLf & "File:/tmp/MU/Help.txt.upd, /tmp/MU/Help.txt" & vbCrLf,
                     File.ReadAllText(AppPath & "MU.info"))
    End Sub

    <Fact>
    Public Sub ServiceAnswersTestWebService()
        Dim oService As New MUGPDAWebMU.MUService.MUService
        oService.Url = URL
        Assert.True(oService.TestWebService())
    End Sub

    <Fact>
    Public Sub NothingNewerLeavesTheUpdaterUnrun()
        Dim oMU = NewUpdater("3")
        ' The outputs are preset to the opposite of the expected results, so the asserts show that
        ' the calls actually set them.
        Dim iNumUpdates As Integer = -1
        Dim bRunUpdater As Boolean = True
        Dim sUpdaterFullFileName As String = Nothing
        Assert.Equal(0, oMU.CheckForUpdates(AppPath, "PDA01", "MU", iNumUpdates))
        Assert.Equal(0, iNumUpdates)
        Assert.Equal(0, oMU.PrepForUpdate("MU.exe", bRunUpdater, sUpdaterFullFileName))
        Assert.False(bRunUpdater)
        ' When there are no updates, no info file is written.
        Assert.False(File.Exists(AppPath & "MU.info"))
    End Sub

    <Fact>
    Public Sub ServiceErrorsAndAnUnreachableServiceAreReported()
        Dim iNumUpdates As Integer
        Dim oMU = NewUpdater(Nothing)
        ' A service-side error returns 1, and LastError adds the library's prefix to the service's
        ' reason.
        Assert.Equal(1, oMU.CheckForUpdates(AppPath, "PDA01", "Nope", iNumUpdates))
        Assert.Equal("Error checking for updates: Unknown application: Nope", oMU.LastError())

        ' Nothing is expected to answer on port 1, so the failure message should end with the URL.
        oMU = NewUpdater(Nothing, "http://localhost:1/MU/MU.asmx")
        Assert.Equal(1, oMU.CheckForUpdates(AppPath, "PDA01", "MU", iNumUpdates))
        Assert.StartsWith("Error checking for updates: ", oMU.LastError())
        Assert.EndsWith("http://localhost:1/MU/MU.asmx", oMU.LastError())
    End Sub
End Class
