' Stand-in for the MU web service (MU.asmx), which is not part of this project: it serves the
' updates kept under Updates/<AppName>/, listed in that folder's Updates.txt, to the library's
' MUService proxy. 0 is success; 1 is an error, with the reason in sError.

<WebService(Namespace:="http://calnenex.com/MU/MUService")> _
Public Class MUService
    Inherits WebService

    <WebMethod()> _
    Public Function TestWebService() As Boolean
        Return True
    End Function

    <WebMethod()> _
    Public Function GetUpdateList(ByVal sDeviceId As String, ByVal sAppName As String, ByVal iVersion As Integer, ByRef sFileNames() As String, ByRef sClientLocations() As String, ByRef iVersions() As Integer, ByRef iRegister() As Integer, ByRef iNumRows As Integer, ByRef sError As String) As Integer
        Dim sFolder As String = AppFolder(sAppName)
        If Not Directory.Exists(sFolder) Then
            sError = "Unknown application: " & sAppName
            Return 1
        End If

        'Rows: FileName, ClientLocation, Version, Register; version -1 is the updater, sent along with any update
        Dim oUpdates As New List(Of String())
        Dim oUpdater As New List(Of String())
        For Each sLine As String In File.ReadAllLines(Path.Combine(sFolder, "Updates.txt"))
            If sLine.Trim() = String.Empty OrElse sLine.StartsWith("#") Then Continue For
            Dim sFields() As String = sLine.Split(","c)
            Dim iRowVersion As Integer = CInt(sFields(2))
            If iRowVersion = -1 Then
                oUpdater.Add(sFields)
            ElseIf iRowVersion > iVersion Then
                oUpdates.Add(sFields)
            End If
        Next
        If oUpdates.Count > 0 Then oUpdates.AddRange(oUpdater)

        iNumRows = oUpdates.Count
        ReDim sFileNames(iNumRows - 1), sClientLocations(iNumRows - 1), iVersions(iNumRows - 1), iRegister(iNumRows - 1)
        For i As Integer = 0 To iNumRows - 1
            sFileNames(i) = oUpdates(i)(0).Trim()
            sClientLocations(i) = oUpdates(i)(1).Trim()
            iVersions(i) = CInt(oUpdates(i)(2))
            iRegister(i) = CInt(oUpdates(i)(3))
        Next
        sError = String.Empty
        Return 0
    End Function

    <WebMethod()> _
    Public Function GetUpdateFile(ByVal sDeviceId As String, ByVal sAppName As String, ByVal sFileName As String, ByRef oFileContents() As Byte, ByRef sError As String) As Integer
        Dim sFullFileName As String = Path.Combine(AppFolder(sAppName), sFileName)
        If Not File.Exists(sFullFileName) Then
            sError = "No such update file: " & sAppName & "/" & sFileName
            Return 1
        End If
        oFileContents = File.ReadAllBytes(sFullFileName)
        sError = String.Empty
        Return 0
    End Function

    Private Function AppFolder(ByVal sAppName As String) As String
        Return Server.MapPath("~/Updates/" & sAppName)
    End Function
End Class
