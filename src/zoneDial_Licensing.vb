Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Security
Imports System.Management
Imports Microsoft.VisualBasic

''' <summary>
''' Decides whether this machine may run a given program module by decrypting a one-line license
''' file and matching it against hardware identifiers read through WMI. LicenseStatus does the work
''' and returns a status message, and checkLicense and isLicenseValid map that message to a Boolean
''' plus text for the caller. The decrypted license holds comma-separated volume serial, motherboard
''' serial, Windows serial and MAC address, then customer and installer names, with module tags and
''' an optional ",eval," marker plus closing end date in the same text. LicenseStatus also sets
''' runningEvalLicense, EvaluationDate, CustomerName and InstalledBy as side effects, so read them
''' only after a call.
''' </summary>
Public Class ZoneDial_Licensing
    Private ReadOnly Key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Private ReadOnly IV() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    ''' <summary>
    ''' The wrapper is built once per instance from these arrays; LicenseStatus uses its text
    ''' Decrypt, which returns "Invalid" on failure.
    ''' </summary>
    Private DES As New cTripleDES(Key, IV)

    Private Structure HardDrive
        Dim serialNumber As String
        Dim Model As String
        Dim Type As String
    End Structure

    Public EvaluationDate As String = ""
    Public Const SILENT_MODE As Boolean = False
    Public Const VERBOSE_MODE As Boolean = True
    Public Const MODULE_RUNTIME As String = "mRuntime"
    Public Const MODULE_CONFIGURATOR As String = "mConfigure"
    Public Const MODULE_INVOICER As String = "mInvoice"
    Public Const MODULE_WEB As String = "mWeb"

    Public CustomerName As String = ""
    Public InstalledBy As String = ""

    Public Const MODULE_RUNTIME_NAME As String = "ZoneDial Runtime Engine"
    Public Const MODULE_CONFIGURATOR_NAME As String = "ZoneDial Configuration Interface"
    Public Const MODULE_INVOICER_NAME As String = "ZoneDial Invoice Generator"
    Public Const MODULE_WEB_NAME As String = "ZoneDial Web Interface"

    Public Const MODULE_RUNTIME_INDEX As Integer = 1
    Public Const MODULE_CONFIGURATOR_INDEX As Integer = 2
    Public Const MODULE_INVOICER_INDEX As Integer = 3
    Public Const MODULE_WEB_UI_INDEX As Integer = 4

    ''' <summary>
    ''' Starts True and is overwritten only when LicenseStatus gets far enough to find or miss the
    ''' ",eval," marker.
    ''' </summary>
    Public runningEvalLicense As Boolean = True

    ''' <summary>
    ''' Filled by GetVolumeSerialNumber through its ByRef arguments during LicenseStatus and
    ''' compared there with the license fields.
    ''' </summary>
    Private sPC_MotherBoardKey As String = ""
    Private sPC_WindowsKey As String = ""
    Private sPC_MACaddress As String = ""

    Private hdCollection() As HardDrive

    ''' <summary>
    ''' Returns "OK", "Eval OK" or a message, and callers test for those two exact strings. The
    ''' initial message survives when the file cannot be opened, and any later exception keeps
    ''' whichever message was last assigned.
    ''' </summary>
    Friend Function LicenseStatus(ByVal iModule As Short) As String
        Dim strResult As String
        Dim strInputFile As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        strInputFile = strInputFile.Substring(0, strInputFile.LastIndexOf(Path.DirectorySeparatorChar))

        'Find License File

        strResult = "License.dat could not be found"
        Dim IN_FILE As StreamReader
        Try
            'open the license file   
            IN_FILE = New StreamReader("c:\\program files\\contoso\\zonedial.net\\license.dat")
            'Read the encrypted license file

            Dim strLine As String = IN_FILE.ReadLine

            ' The stored line is wrapped by one character at each end, and the decrypted text by
            ' another pair, so both are trimmed before use; a line shorter than two characters
            ' throws and is swallowed below.
            strLine = strLine.Substring(1, strLine.Length - 2)
            strLine = DES.Decrypt(strLine)
            If strLine = "Invalid" Then
                strResult = "License is not valid, please contact your service provider"

            Else
                strLine = strLine.Substring(1, strLine.Length - 2)

                Dim scratch As String
                ' Must run before the comparisons: it reads the hardware values into the sPC_
                ' fields and returns the volume serial.
                Dim sVSN_PC As String = GetVolumeSerialNumber(sPC_MotherBoardKey, sPC_WindowsKey, sPC_MACaddress)

                scratch = strLine
                ' The first four fields are volume serial, motherboard, Windows serial and MAC;
                ' afterwards iIndex sits on the comma ending the MAC field, which the customer
                ' parsing below relies on.
                Dim iIndex As Object = scratch.IndexOf(",")
                Dim sVSN_Lic As String = scratch.Substring(0, CInt(iIndex))

                Dim iStart As Integer = CInt(iIndex + 1)
                iIndex = scratch.IndexOf(",", iStart)
                Dim sMBKey_Lic As String = scratch.Substring(iStart, CInt(iIndex - iStart))

                iStart = CInt(iIndex + 1)
                iIndex = scratch.IndexOf(",", iStart)
                Dim sWindowsKey_Lic As String = scratch.Substring(iStart, CInt(iIndex - iStart))

                iStart = CInt(iIndex + 1)
                iIndex = scratch.IndexOf(",", iStart)
                Dim sMACaddress_Lic As String = scratch.Substring(iStart, CInt(iIndex - iStart))

                ' Check it is an evaluation license
                Dim evalIndex As Object = scratch.IndexOf(",eval,")

                ' For "VSN,MB,WIN,MAC,Cust,Inst,mRuntime,eval,12/31/2030" the text after the last
                ' comma is "12/31/2030", read as month/day/year into 31 December 2030.
                If evalIndex > -1 Then
                    Dim lastCommaIndex As Object = scratch.LastIndexOf(",")
                    Dim sEvalDate As String = scratch.Substring(CInt(lastCommaIndex + 1))
                    Dim aDateElements() As String = sEvalDate.Split("/")
                    Dim dateEnd As Date

                    If aDateElements.Length = 3 Then
                        dateEnd = New Date(aDateElements(2), aDateElements(0), aDateElements(1))
                    Else
                        strResult = "Invalid eval date format entered"
                    End If

                    ' Cutting at the marker limits the module search to the text before ",eval,".
                    scratch = scratch.Substring(0, CInt(evalIndex))
                    If sVSN_Lic <> sVSN_PC Or sMBKey_Lic <> sPC_MotherBoardKey Or sWindowsKey_Lic <> sPC_WindowsKey Or sMACaddress_Lic <> sPC_MACaddress Then
                        strResult = "Evaluation license not valid"
                    Else
                        ' The current short date string is converted back to a Date, dropping the
                        ' time of day, so the license stays valid through its end date itself.
                        If Date.Now.ToShortDateString > dateEnd Then
                            strResult = "Not in valid evaluation period"
                        Else
                            Dim sModuleName As String = ""
                            If Validate_Module(iModule, scratch, sModuleName) Then
                                strResult = "Eval OK"
                                EvaluationDate = sEvalDate
                            Else
                                strResult = "The license does not include access to the " & sModuleName
                            End If
                        End If
                    End If
                    ' Set even when the hardware or date checks fail, since it records only that
                    ' an ",eval," marker was found.
                    runningEvalLicense = True
                Else
                    runningEvalLicense = False

                    If sVSN_Lic <> sVSN_PC Or sMBKey_Lic <> sPC_MotherBoardKey Or sWindowsKey_Lic <> sPC_WindowsKey Or sMACaddress_Lic <> sPC_MACaddress Then
                        strResult = "License not valid"
                    Else
                        Dim sModuleName As String = ""
                        If Validate_Module(iModule, scratch, sModuleName) Then
                            strResult = "OK"

                        Else
                            strResult = "The license does not include access to the " & sModuleName
                        End If
                    End If
                End If

                Dim iEnd As Object = strLine.IndexOf(",", CInt(iIndex + 1))
                ' These are the fifth and sixth fields; a backtick in the license stands for a
                ' comma, letting names contain commas without breaking the split. Without a
                ' further comma IndexOf returns -1 and Substring throws, leaving the status
                ' already chosen.
                CustomerName = strLine.Substring(CInt(iIndex + 1), CInt((iEnd - iIndex - 1)))
                CustomerName = CustomerName.Trim.Replace("`", ",")

                iIndex = iEnd
                iEnd = strLine.IndexOf(",", CInt(iIndex + 1))
                InstalledBy = strLine.Substring(CInt(iIndex + 1), CInt((iEnd - iIndex - 1)))
                InstalledBy = InstalledBy.Trim.Replace("`", ",")


            End If


        Catch ex As Exception

            'Do nothing
        Finally
            ' IN_FILE is Nothing when the open failed, so Close throws and is swallowed here.
            Try
                'Close the file
                IN_FILE.Close()

            Catch exFinal As Exception
                'Do nothing
            End Try
        End Try


        Return strResult

    End Function

    ''' <summary>
    ''' Looks for the module's tag as a plain substring of the license text and reports the display
    ''' name through sModuleName; an unknown index leaves the result False and the name unchanged.
    ''' </summary>
    Private Function Validate_Module(ByVal iModule As Short, ByVal licenseInfo As String, ByRef sModuleName As String) As Boolean
        Try
            Validate_Module = False
            Select Case iModule
                Case MODULE_WEB_UI_INDEX
                    Validate_Module = licenseInfo.IndexOf(MODULE_WEB) >= 0
                    sModuleName = MODULE_WEB_NAME
                Case MODULE_RUNTIME_INDEX
                    Validate_Module = licenseInfo.IndexOf(MODULE_RUNTIME) >= 0
                    sModuleName = MODULE_RUNTIME_NAME
                Case MODULE_CONFIGURATOR_INDEX
                    Validate_Module = licenseInfo.IndexOf(MODULE_CONFIGURATOR) >= 0
                    sModuleName = MODULE_CONFIGURATOR_NAME
                Case MODULE_INVOICER_INDEX
                    Validate_Module = licenseInfo.IndexOf(MODULE_INVOICER) >= 0
                    sModuleName = MODULE_INVOICER_NAME
            End Select
        Catch ex As Exception
            MsgBox("Unknown error in licensing module." & vbCrLf & ex.Message.ToString & vbCrLf & ex.InnerException.ToString & vbCrLf & ex.StackTrace.ToString)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Runs four WMI queries: the C: volume serial is returned, and motherboard serial, Windows
    ''' serial and MAC address come back through the ByRef arguments.
    ''' </summary>
    Public Function GetVolumeSerialNumber(ByRef MboardKey As String, ByRef WindowsKey As String, ByRef sMACaddress As String) As String

        Dim DriveLetter As String = ""
        Dim q As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_LogicalDisk WHERE Name = 'C:'")
        Dim info As System.Management.ManagementObject

        For Each info In q.Get()
            DriveLetter = CStr(info("VolumeSerialNumber"))
            Exit For
        Next

        Dim i As Integer = 1
        Dim boardQuery As Object = New ManagementObjectSearcher("SELECT SerialNumber from Win32_BaseBoard")
        i = 1
        ' With several boards or OS entries the loop keeps overwriting, so the last one returned
        ' wins.
        For Each os As ManagementObject In boardQuery.Get
            MboardKey = CStr(os("SerialNumber"))
        Next


        Dim q1 As Object = New ManagementObjectSearcher("SELECT * from Win32_OperatingSystem ")
        i = 1
        For Each os As ManagementObject In q1.Get
            Dim t As String
            t = ""
            WindowsKey = os("SerialNumber").ToString()

        Next

        Dim IpAddress As String = ""

        Dim Query As String
        Dim Searcher As ManagementObjectSearcher
        Query = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = True"
        Searcher = New ManagementObjectSearcher(Query)
        Dim QueryCollection As ManagementObjectCollection = Searcher.Get
        For Each Nic As ManagementObject In QueryCollection
            ' Only the first IP-enabled adapter is used, with colons removed, so
            ' "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E".
            IpAddress = Nic.Item("MacAddress").ToString.Replace(":", "")
            sMACaddress = IpAddress

            Exit For
        Next

        ' When no adapter qualifies the MAC becomes "101", which a license must then also carry to
        ' match.
        If IpAddress = "" Then
            sMACaddress = "101"
        End If

        GetVolumeSerialNumber = DriveLetter

    End Function
    ''' <summary>
    ''' Maps LicenseStatus to True for "OK" or "Eval OK"; strStatus gets a success text only when
    ''' bVerbose but a failure message always, and any exception returns False with strStatus
    ''' untouched.
    ''' </summary>
    Public Function checkLicense(ByVal bVerbose As Boolean, ByVal iModule As Short, ByRef strStatus As String) As Boolean

        Try
            checkLicense = False
            Dim sLicenseStatus As String = LicenseStatus(iModule)
            Select Case sLicenseStatus

                Case "OK"
                    checkLicense = True

                    If bVerbose Then
                        strStatus = "Full-time license includes this module"
                    End If

                Case "Eval OK"
                    checkLicense = True
                    If bVerbose Then
                        strStatus = "Evaluation license valid for today"
                    End If

                Case Else
                    strStatus = sLicenseStatus

            End Select


        Catch ex As Exception
            'Do nothing
        End Try

    End Function

    ''' <summary>
    ''' Checks a month/day/year end date, such as EvaluationDate, against today with the same
    ''' date-only comparison as LicenseStatus; an empty date means a full-time license. True is set
    ''' only inside the bVerbose branches, so a non-verbose call returns False.
    ''' </summary>
    Public Function checkEvalPeriod(ByVal bVerbose As Boolean, ByVal sDate As String, ByRef strStatus As String) As Boolean

        Dim dateEnd As Date
        Dim aDateElements() As String

        Try
            checkEvalPeriod = False

            If sDate <> "" Then
                aDateElements = sDate.Split("/")
                dateEnd = New Date(aDateElements(2), aDateElements(0), aDateElements(1))

                If Date.Now.ToShortDateString > dateEnd Then
                    strStatus = "Evaluation period expired"
                Else
                    If bVerbose Then
                        strStatus = "Evaluation license OK"
                        checkEvalPeriod = True
                    End If

                End If
            Else
                If bVerbose Then
                    strStatus = "Full-time license in place"
                    checkEvalPeriod = True
                End If
            End If


        Catch ex As Exception
            'Do nothing
        End Try

    End Function
    ''' <summary>
    ''' Like checkLicense without verbosity: strStatus is cleared first and holds the failure
    ''' message only when the result is False.
    ''' </summary>
    Public Function isLicenseValid(ByVal iModule As Short, ByRef strStatus As String) As Boolean

        Try
            strStatus = ""
            isLicenseValid = False

            Dim sLicenseStatus As String = LicenseStatus(iModule)
            Select Case sLicenseStatus

                Case "OK", "Eval OK"
                    isLicenseValid = True
                Case Else
                    strStatus = sLicenseStatus

            End Select


        Catch ex As Exception
            'Do nothing
        End Try

    End Function
End Class
