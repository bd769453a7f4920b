' Does a handheld application's part: checks the MU web service for updates and prepares them.
' Usage: Example.exe <service URL> <application path, with trailing slash> <device id> <application name>
Module Program

    Function Main(ByVal sArgs() As String) As Integer
        Dim oMU As New MUGPDAWebMU.clsMUGPDAWebMU
        Dim iNumUpdates As Integer
        Dim bRunUpdater As Boolean
        Dim sUpdaterFullFileName As String = String.Empty

        oMU.URL = sArgs(0)
        If oMU.CheckForUpdates(sArgs(1), sArgs(2), sArgs(3), iNumUpdates) <> 0 Then
            Console.WriteLine(oMU.LastError())
            Return 1
        End If
        Console.WriteLine("Updates: " & iNumUpdates)

        If oMU.PrepForUpdate(sArgs(3) & ".exe", bRunUpdater, sUpdaterFullFileName) <> 0 Then
            Console.WriteLine(oMU.LastError())
            Return 1
        End If
        Console.WriteLine("Run updater: " & bRunUpdater & " " & sUpdaterFullFileName)
        Return 0
    End Function
End Module
