Imports System.IO

Public Class clsMUGPDAWebMU

    Private m_sURL As String = String.Empty
    Private m_sPath As String = String.Empty
    Private m_sVersionFileName As String = String.Empty
    Private m_iPreviousVersion As Integer = 0
    Private m_sUpdaterInfoFileName As String = "MU.info"
    Private m_oMU As MUGPDAWebMU.MUService.MUService
    Private m_sLastError As String = String.Empty

    Private m_sDeviceId As String
    Private m_sAppName As String
    Private m_sFileNames() As String
    Private m_sClientLocations() As String
    Private m_iVersions() As Integer
    Private m_iRegister() As Integer
    Private m_iNumRows As Integer

    Public Property URL() As String
        Get
            URL = m_sURL
        End Get
        Set(ByVal Value As String)
            m_sURL = Value
        End Set
    End Property


    Public Function LastError() As String
        LastError = m_sLastError
    End Function

    Public Function CheckForUpdates(ByVal sPath As String, _
                                    ByVal sDeviceId As String, _
                                    ByVal sAppName As String, _
                                    ByRef iNumUpdates As Integer) As Integer
        'Function returns 1 if error, 0 if checked ok
        'Caller should check iNumUpdates if function returns 0
        Dim sError As String
        Dim iRetVal As Integer
        Dim iRetCode As Integer = 1

        On Error GoTo eh

        sError = String.Empty
        m_sPath = sPath
        m_sDeviceId = sDeviceId
        m_sAppName = sAppName

        'If there is an error reading the version file, default it to 1, WHICH IS THE LOWEST UPDATE VERSION THIS MODULE SUPPORTS
        m_sVersionFileName = m_sPath & m_sAppName & ".ver"
        iRetVal = ReadVersionFile(m_sVersionFileName, m_iPreviousVersion)
        If iRetVal <> 0 Then
            MsgBox(m_sLastError, , "Updates")
            m_iPreviousVersion = 1
        End If

        iRetVal = SetupWebMUObject()
        If iRetVal <> 0 Then
            Return iRetCode
        End If

        ' If in development mode on your local SVN working copy, you will need to rename the
        ' MU.asmx file to MU.asmx.txt. SVN is considering the MU.asmx as the main project file.
        iRetVal = m_oMU.GetUpdateList(sDeviceId, sAppName, m_iPreviousVersion, m_sFileNames, m_sClientLocations, m_iVersions, m_iRegister, m_iNumRows, sError)
        If iRetVal <> 0 Then
            m_sLastError = "Error checking for updates: " & sError
            Return iRetCode
        End If

        iNumUpdates = m_iNumRows

        Return 0
eh:
        m_sLastError = "Error checking for updates: " & Err.Number & " - " & Err.Description & vbCrLf & m_sURL
        If (Err.Number = 5 AndAlso (Err.Description = "WebException" Or Err.Description = "Could not establish connection to network.")) Then
            'Web service was not available, ignore error
            iNumUpdates = 0
            iRetCode = 0
        End If
        CheckForUpdates = iRetCode
    End Function

    Public Function PrepForUpdate(ByVal sExecutable As String, _
                                  ByRef bRunUpdater As Boolean, _
                                  ByRef sUpdaterFullFileName As String) As Integer

        Dim sError As String
        Dim oFileContents() As Byte
        Dim i As Integer
        Dim iRetCode As Integer = 1
        Dim iRetVal As Integer
        Dim sFile As String = String.Empty
        Dim sPath As String = String.Empty
        Dim sUpdateFileName As String = String.Empty
        Dim sFullFileName As String = String.Empty
        Dim iUpdateVersion As Integer = 0
        Dim iVersion As Integer
        Dim sConfigFile As String = String.Empty
        Dim sUpdaterConfigInfo As String = String.Empty
        Dim sUpdaterPath As String = String.Empty

        On Error GoTo eh

        sError = String.Empty
        sFile = String.Empty
        sPath = String.Empty
        sUpdateFileName = String.Empty
        sFullFileName = String.Empty
        iUpdateVersion = 0
        sConfigFile = String.Empty
        sUpdaterConfigInfo = String.Empty
        sUpdaterPath = String.Empty
        bRunUpdater = False
        sUpdaterFullFileName = String.Empty

        If m_iNumRows = 0 Then
            PrepForUpdate = 0
            Exit Function
        End If

        sConfigFile = "Path: " & m_sPath & vbCrLf
        sConfigFile = sConfigFile & "AppName: " & m_sAppName & vbCrLf
        sConfigFile = sConfigFile & "Executable: " & sExecutable & vbCrLf
        sConfigFile = sConfigFile & "VersionFileName: " & m_sVersionFileName & vbCrLf
        sConfigFile = sConfigFile & "PreviousVersion: " & m_iPreviousVersion & vbCrLf

        For i = 0 To m_iNumRows - 1
            sFile = m_sFileNames(i)
            sPath = m_sClientLocations(i)
            iVersion = m_iVersions(i)

            iRetVal = m_oMU.GetUpdateFile(m_sDeviceId, m_sAppName, sFile, oFileContents, sError)
            If iRetVal <> 0 Then
                m_sLastError = "Error getting update: " & sError
                Return iRetCode
            End If

            If iVersion = -1 Then
                'Write the ExeUpdater.exe out to the local directory
                sUpdaterPath = sPath
                sUpdaterFullFileName = sPath & sFile
                iRetVal = WriteFile(sUpdaterFullFileName, oFileContents)
                If iRetVal <> 0 Then
                    Return iRetCode
                End If
            Else
                'Write the update file (e.g. MU.exe.upd) out to the local directory
                sFullFileName = sPath & sFile
                sUpdateFileName = sFullFileName & ".upd"
                iRetVal = WriteFile(sUpdateFileName, oFileContents)
                If iRetVal <> 0 Then
                    Return iRetCode
                End If
                If iVersion > iUpdateVersion Then
                    'iUpdateVersion is used to update the current version of the application when app exits and MUGPDA tries to update it
                    iUpdateVersion = iVersion
                End If
                sUpdaterConfigInfo = sUpdaterConfigInfo & "File:" & sUpdateFileName & ", " & sFullFileName & vbCrLf
            End If
        Next

        ' The ConfigFile will tell the ExeUpdater (running on the client) to update the configuration settings for the
        ' files in the above listing with the current version number.  For example, MU.ini will have its iVersion value
        ' updated in its MU.ini file
        sConfigFile = sConfigFile & "UpdateVersion: " & iUpdateVersion & vbCrLf
        sUpdaterConfigInfo = sConfigFile & sUpdaterConfigInfo

        iRetVal = WriteFile(sUpdaterPath & m_sUpdaterInfoFileName, sUpdaterConfigInfo)
        If iRetVal <> 0 Then
            Return iRetCode
        End If

        bRunUpdater = True
        PrepForUpdate = 0
Exit Function
eh:
        m_sLastError = "Error preparing for update: " & Err.Number & " - " & Err.Description & vbCrLf & m_sURL
        PrepForUpdate = iRetCode
    End Function


    Private Function SetupWebMUObject() As Integer
        Dim iRetCode As Integer = 1

        On Error GoTo eh

        If m_oMU Is Nothing Then
            m_oMU = New MUGPDAWebMU.MUService.MUService
            m_oMU.Url = m_sURL
            m_oMU.Timeout = -1      'Since the call may take awhile, don't let it time out

            ' Setup a Policy that only accepts certificates without validation problems
            System.Net.ServicePointManager.CertificatePolicy = New clsMUGPDAWebMU.TrustAllCertificatePolicy
        End If

        If m_oMU Is Nothing Then
            m_sLastError = "Error instantiating MUService object.  No object returned."
            Return iRetCode
        End If
        SetupWebMUObject = 0
Exit Function
eh:
        m_sLastError = "Error (" & Me.GetType().ToString & ".SetupWebMUObject): " & m_sURL & " - " & Err.Number & " - " & Err.Description
        SetupWebMUObject = iRetCode
    End Function

    Private Function ReadVersionFile(ByVal sVersionFileName As String, ByRef iVersion As Integer) As Integer
        Dim sFileContents As String = String.Empty
        Dim iRetVal As Integer
        Dim iRetCode As Integer = 1

        On Error GoTo eh

        ' When debugging in VB, (if running in VB) if you want to reset the version number back to 1 (thus
        ' downloading everything from the server at iVersion level 1), you will just need to remove the
        ' version file found in C:\Program Files\MU (and any other files you may have already downloaded because
        ' of having a previously higher version number).  Once these files have been removed, just restart the
        ' exe from VB

        If Not File.Exists(sVersionFileName) Then
            iVersion = 1
            Return 0
        End If

        iRetVal = ReadFile(sVersionFileName, sFileContents)
        If iRetVal <> 0 Then
            Return iRetCode
        End If

        iVersion = CInt(sFileContents)
        Return 0
eh:
        m_sLastError = "Error (" & Me.GetType().ToString & ".ReadVersionFile): " & Err.Number & " - " & Err.Description
        Return iRetCode
    End Function


    Private Function ReadFile(ByVal sFileName As String, ByRef sFileContents As String) As Integer
        Dim oSR As StreamReader
        Dim iRetCode As Integer = 1

        On Error GoTo eh

        ' Open the file for reading.
        oSR = New StreamReader(sFileName)

        ' Read in all of the configuration information from the INI file, and assign it to the Configuration Variable
        sFileContents = Trim(oSR.ReadToEnd)
        oSR.Close()

        Return 0
eh:
        m_sLastError = "Error (" & Me.GetType().ToString & ".ReadFile): " & Err.Number & " - " & Err.Description
        Return iRetCode
    End Function


    Private Function WriteFile(ByVal sFileName As String, ByRef sFileContents As String) As Integer
        Dim oFileContents() As Byte
        Dim iRetCode As Integer = 1

        On Error GoTo eh

        oFileContents = System.Text.Encoding.UTF8.GetBytes(sFileContents)
        WriteFile = WriteFile(sFileName, oFileContents)
Exit Function
eh:
        m_sLastError = "Error (" & Me.GetType().ToString & ".WriteFile): " & m_sURL & " - " & Err.Number & " - " & Err.Description
        WriteFile = iRetCode
    End Function

    Private Function WriteFile(ByVal sFileName As String, ByRef oFileContents() As Byte) As Integer
        Dim oFS As System.IO.FileStream
        Dim iRetCode As Integer = 1

        On Error GoTo eh

        oFS = New FileStream(sFileName, FileMode.Create, FileAccess.Write)
        oFS.Write(oFileContents, 0, oFileContents.Length)
        oFS.Flush()
        oFS.Close()

        WriteFile = 0
Exit Function
eh:
        m_sLastError = "Error (" & Me.GetType().ToString & ".WriteFile): " & m_sURL & " - " & Err.Number & " - " & Err.Description
        If Not oFS Is Nothing Then oFS.Close()
        WriteFile = iRetCode
    End Function

    Public Class TrustAllCertificatePolicy
        Implements System.Net.ICertificatePolicy
        Public Function CheckValidationResult(ByVal srvPoint As System.Net.ServicePoint, _
                                                        ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
                                                        ByVal request As System.Net.WebRequest, _
                                                        ByVal certificateProblem As Integer) As Boolean _
                                                        Implements System.Net.ICertificatePolicy.CheckValidationResult
            Return (certificateProblem = 0)
        End Function
    End Class
End Class
