Imports System.IO

''' <summary>
''' Singleton class provides a single point of reference to the 
''' the BRE eCalc and BRE eVent applications
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class BreApps
    Private Shared _sharedInstance As BreApps

    ''' <summary>
    ''' Typed as Object, so calls are late bound and resolved at run time against whichever
    ''' component was created. A misspelt member fails only when it is reached.
    ''' </summary>
    Private _breVeControl As Object
    Private _breCpControl As Object

    Private _isLicensed As Boolean

    ''' <summary>
    ''' The first access creates both components and runs licensing; every later access returns
    ''' that same instance.
    ''' </summary>
    Public Shared ReadOnly Property SharedInstance() As BreApps

        Get
            If _sharedInstance Is Nothing Then
                ' The assignment happens only after the constructor returns. If initialisation
                ' throws, _sharedInstance stays Nothing and the next access repeats component
                ' creation and licensing.
                _sharedInstance = New BreApps()
            End If

            Return _sharedInstance
        End Get
    End Property

    Public Property BreVeControl() As Object
        Get
            Return _breVeControl
        End Get
        Set(ByVal value As Object)
            _breVeControl = value
        End Set
    End Property

    Public Property BreCpControl() As Object
        Get
            Return _breCpControl
        End Get
        Set(ByVal value As Object)
            _breCpControl = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects only the BVe2 licensing done in Initialize_BreVe; nothing sets it from the
    ''' BreCp result. The public setter can overwrite it.
    ''' </summary>
    Public Property IsLicensed() As Boolean
        Get
            Return _isLicensed
        End Get
        Set(ByVal value As Boolean)
            _isLicensed = value
        End Set
    End Property

    ''' <summary>
    ''' Private, so SharedInstance is the only way to obtain an instance.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        Initialize_BreApps()
    End Sub

    ''' <summary>
    ''' True only when GBSite returns 1; any other value gives False.
    ''' </summary>
    Public Function AnalyseSiteExposure() As Boolean
        Dim bAnalyseSiteExposure As Boolean

        bAnalyseSiteExposure = (_breVeControl.GBSite = 1)

        Return bAnalyseSiteExposure
    End Function

    ''' <summary>
    ''' AutoWizard is changed only for the Wizard call and then restored, leaving the value set
    ''' in Initialize_BreVe for later calls. Returns True only when Wizard returns 1.
    ''' </summary>
    Public Function RefineSiteExposure(ByVal autoWizard As Boolean) As Boolean
        Dim bRefineSiteExposure As Boolean
        Dim bAutoWizardStored As Boolean

        With _breVeControl
            bAutoWizardStored = .AutoWizard
            .AutoWizard = autoWizard
            bRefineSiteExposure = (.Wizard = 1)
            .AutoWizard = bAutoWizardStored
        End With

        Return bRefineSiteExposure
    End Function

    ''' <summary>
    ''' Members carry explicit integer values, so add new ones at the end rather than
    ''' renumbering existing ones.
    ''' </summary>
    Enum BreCpBuildingTypes As Integer
        VerticalWall = 0
        CircularWall = 1
        FlatRoof = 2
        ''' <summary>For single-pitch roofed buildings</summary>
        MonoPitchedRoof = 3
        ''' <summary>For dual-pitch roofed buildings and 'A' frame structures</summary>
        DuoPitchedRoof = 4
        HippedRoof = 5
        ''' <summary>As for vertical walls</summary>
        MonoPitchedCanopy = 6
        ''' <summary>For duo pitched canopy structures</summary>
        DuoPitchedCanopy = 7
        ''' <summary>As for vertical walls</summary>
        FreeStandingWall = 8
        ''' <summary>For wall systems with gable end roof structures</summary>
        GableWall = 9
        ''' <summary>As for vertical walls but for situations where the wall sections connect to other non-vertical elements</summary>
        NonVerticalWall = 10
        ''' <summary>For barrel vault roof structures</summary>
        BarrelVaultRoof = 11
    End Enum

#Region "Initialise BREVe"
    Private Sub Initialize_BreApps()
        Dim developerCode As String
        Dim licenseFilePath As String

        developerCode = "<DEVELOPER-CODE>"

        Try
            ' Any exception from here to the end of this Try switches to the BVe2_2X
            ' component. That includes one from a folder that Directory.GetFiles cannot read
            ' during the search.
            _breVeControl = CreateObject("BVe2XControl4.BVe2X")

            ' Now check if a license file exists and if so try to use that.
            ' If we find a license file in any form, then we assume an eCalc
            ' license is to follow...
            '
            ' First, try the Windows system directory...
            '
            licenseFilePath = Environment.SystemDirectory & "\njcdata"

            ' ...if not there, try the program files directory...
            '
            If File.Exists(licenseFilePath & "\BVe2.lic") = False Then
                ' Walks the whole Program Files tree depth first, so startup time grows with
                ' the number of folders under it.
                licenseFilePath = Path.GetDirectoryName(GetBreDataPath(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "BVe2.lic"))
                ' ...if not there, try the Windows work directory...
                '
                If File.Exists(licenseFilePath & "\BVe2.lic") = False Then
                    licenseFilePath = Path.GetDirectoryName(GetBreDataPath("\MSPROGWD", "BVe2.lic"))
                End If
            End If

            ' If a BVe2.Lic file now exists, then we will assume this is an eCalc licensed
            ' user (developers), in all other cases we will assume eVent licensing (end users)...
            '
            If File.Exists(licenseFilePath & "\BVe2.lic") = True Then
                ' Set the datapath property to point to the license file location 
                ' (set to the All Users application data path by default)...
                '
                _breVeControl.DataPath = licenseFilePath
            Else
                _breVeControl = CreateObject("BVe2_2XControl1.BVe2_2X")
            End If
        Catch ex As Exception
            _breVeControl = CreateObject("BVe2_2XControl1.BVe2_2X")
        Finally
            ' Runs on whichever component was created, even when the Catch was taken. An
            ' exception raised in the Catch still passes through here before leaving the
            ' constructor.
            Initialize_BreVe(developerCode)
        End Try

        ' If we get to here then we definitely have a BVe2 interface assigned to the _breVeControl. Now decide what interface should be
        ' used for the CP calculations (i.e. if BREVE2 is installed then the assumption is that BRECP2 should also be installed).
        ' If BRECP2 is not installed then there is a backwards compatibility route when BVe2X is the only application installed...
        '
        Try
            ' BreCpX and the licence-file search below are used only when creating BreCp2_2X
            ' throws.
            _breCpControl = CreateObject("BreCp2_2XControl3.BreCp2_2X")
        Catch ex As Exception
            _breCpControl = CreateObject("BreCpX1.BreCpX")

            ' Now check if the license file exists and if so try to use that...
            '
            ' First, try the Windows system directory...
            '
            licenseFilePath = Environment.SystemDirectory & "\njcdata"

            ' ...if not there, try the program files directory...
            '
            If File.Exists(licenseFilePath & "\BreCp.lic") = False Then
                licenseFilePath = Path.GetDirectoryName(GetBreDataPath(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "BreCp.lic"))
                ' ...if not there, try the Windows work directory...
                '
                If File.Exists(licenseFilePath & "\BreCp.lic") = False Then
                    licenseFilePath = Path.GetDirectoryName(GetBreDataPath("\MSPROGWD", "BreCp.lic"))
                End If
            End If

            ' Set the datapath property to point to the license file location (set to the All Users application data path by default)...
            '
            _breCpControl.datapath = licenseFilePath
        Finally
            ' Runs even if the licence search above throws; that exception then leaves the
            ' constructor after this call.
            Initialize_BreCp(developerCode)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the full path of the first match, or an empty string when none exists anywhere
    ''' under searchPath.
    ''' </summary>
    Private Function GetBreDataPath(ByVal searchPath As String, ByVal licenseFile As String) As String
        Dim licenseFilePath As String
        Dim sub_directory As String

        ' licenseFile is used as a search pattern. Files in a folder are checked before any
        ' subfolder, and the first match found depth first wins. Exceptions from unreadable
        ' folders are not caught here.
        Dim files() As String = Directory.GetFiles(searchPath, licenseFile)

        For Each licenseFilePath In files
            Return licenseFilePath
        Next

        ' No files found so we will recurse further into the search path looking for the license file...
        '
        For Each sub_directory In Directory.GetDirectories(searchPath)
            licenseFilePath = GetBreDataPath(sub_directory, licenseFile)

            ' If we found a license file, then return the path...
            '
            If licenseFilePath <> "" Then
                Return licenseFilePath
            End If
        Next

        ' We recursed down all the sub-directories returning whatever we found, but if we didn't find anything then return nothing.
        '
        Return ""
    End Function

    Private Sub Initialize_BreVe(ByVal developerCode As String)
        ' Assumed licensed from the start. Only the end-user branch below can clear it, and
        ' only when authorize still does not return 255 after the registration service has
        ' run.
        _isLicensed = True

        With _breVeControl
            ' Only set the licensing if the BREVe (or the BREVe2X flavour) DLL is unlicensed...
            '
            If .AccessMode = 0 Then
                ' Now test whether running under BREVE2 application or under BRE end-user product (i.e. BVe2X.dll assembly only)...
                '
                If TypeName(_breVeControl) = "IBVe2X" Then
                    ' BREVE2.DLL detected so set the AuthorizeMode to 3 (Developer - has no timeout) as back-up...
                    '
                    .AuthorizeMode = 3
                    ' The password depends on the key this same object reports, so
                    ' getDeveloperKey must be read from the component that receives the
                    ' password.
                    .setDeveloperPassword(DeveloperPassword(developerCode, .getDeveloperKey))
                    .authorize()

                    ' Sets bit 128 of AccessMode. This runs after authorisation, so the
                    ' AccessMode = 0 test above has already been made.
                    Initialize_BreOSDatabase(True)
                Else
                    ' Shell waits for the registration service to exit, with no timeout, so
                    ' the retest sees its outcome. If the executable is missing, Shell throws
                    ' and construction fails.
                    .setapplication("<APP-ID>", "Multibeam")

                    ' Test for license which should exist in COMMON_APPDATA directory...
                    '
                    If .authorize <> 255 Then
                        ' Two-lines added to BREE product to try and force the BReEService.exe to run
                        ' and re-license the dll.
                        '
                        Shell(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\NJC Wind\BREVe\2\BRegService.exe Multibeam", AppWinStyle.NormalFocus, True)

                        ' Retest the license to make sure the Multibeam interface is licensed...
                        '
                        _isLicensed = (.authorize = 255)
                    End If
                End If

                ' If more than one licensing interface is implemented, for example Multibeam and Temple, then you will need a .setapplication
                ' statement for each licensing interface with the authorize statement.  'Multibeam' licensing interface is tested first and 
                ' only if this fails will the 'Temple' licensing interface be tested.
            End If

            ' Make sure we set the AutoWizard property to true - default BREVe setting is false and this forces the Exposure Wizard to be active...
            '
            .AutoWizard = True

            ' Make sure that a default operating wind speed is assigned for the Windows product so HULC3 etc is not forced on the user by default.
            ' We do not yet have access to the most up-to-date wind speed map images and therefore default to giving HULC controls as default 
            ' (a .AutoSite statement set to true will force a site wind speed to be entered and the resulting ABSOLUTE operating wind speed will be 
            ' dependent on the map that is shipped).  The default site wind speed of 1 mps (1 metre per sec) will set the operating wind 
            ' speed to match the metre per second wind speed contoured by the embedded map.
            '
            .AutoSite = True
            .Tick = 0

            ' Ensure we suppress the wind speed warning messages...
            '
            .SiteAltWarn = False
        End With
    End Sub

    Private Sub Initialize_BreCp(ByVal developerCode As String)
        With _breCpControl
            ' Only set the licensing if the BRECP (or the BRECP2X flavour) DLL is unlicensed...
            '
            If Not .licensed Then
                ' Now test whether running under BREVE2 application or under BRE end-user product (i.e. BVe2X.dll assembly only)...
                '
                If TypeName(_breCpControl) = "IBreCpX" Then
                    ' BREVE2.DLL detected so set the AuthorizeMode to 3 (Developer - has no timeout) as back-up...
                    '
                    .AuthorizeMode = 3
                    .setDeveloperPassword(DeveloperPassword(developerCode, .getDeveloperKey))
                    .Authorize()
                Else
                    .Authorize("<BRECP-AUTHORIZATION-KEY>")
                End If
            End If

            ' Make sure the CP 'Method' is working in the code compliant mode...
            '
            .Method = BreCpX1.TxtCpMethod.CpStandard

            ' Ensure the BreCp AutoBreadth is set to TRUE...
            '
            .AutoBreadth = True

            ' The following property suppresses some of the inbuilt BREVE user warning
            ' messages. Useful where BREVE is used to quick-size system, not riveting and 
            ' where the user knows what he/she is doing...
            '
            .Reporting = 0
        End With
    End Sub

    ''' <summary>
    ''' Derives a 16-character password from the developer code and the key the component
    ''' reports. Any change to the arithmetic changes what setDeveloperPassword receives.
    ''' </summary>
    Private Function DeveloperPassword(ByVal developerCode As String, ByVal developerKey As Integer) As String
        Dim n As Integer
        Dim d(15) As Integer

        ' Reads exactly the first 16 characters of developerCode; a shorter code makes Asc
        ' throw an ArgumentException.
        For n = 0 To 15
            d(n) = Asc(Mid(developerCode, n + 1, 1))
        Next

        ' Each step feeds the updated key into the next lower index, so the loop must run from
        ' 15 down to 0. Reversing it changes every character.
        For n = 15 To 0 Step -1
            ' MUST be integer divide...
            '
            d(n) = d(n) Xor (developerKey \ 256)
            ' The * and Mod operators bind before +, so this is (d(n) * developerKey) Mod
            ' 65000 + d(n). Worked example: with key 1000, 1000 \ 256 = 3 and 65 Xor 3 = 66,
            ' so the new key is 66000 Mod 65000 + 66 = 1066. With / instead of \, 3.90625
            ' would round to 4 before the Xor.
            developerKey = d(n) * developerKey Mod 65000 + d(n)
        Next

        DeveloperPassword = ""
        For n = 0 To 15
            DeveloperPassword = DeveloperPassword & Chr(d(n))
        Next
    End Function

    ''' <summary>
    ''' Initializes the mapping of site names to Lat / Long locations to the Data Path specified in the property before any attempts are
    ''' made by the calculation to lookup a data point
    ''' </summary>
    ''' <param name="useOrdnanceSurveyDatabases">- determines whether the embedded or the Ordnance Survey databases are used</param>
    ''' <remarks>None</remarks>
    Private Sub Initialize_BreOSDatabase(ByVal useOrdnanceSurveyDatabases As Boolean)
        Dim bIsOrdnanceSurveyLocationData As Boolean

        With _breVeControl
            ' Only bit 128 of AccessMode is read and changed here; Or and Xor leave the other
            ' bits as they are.
            bIsOrdnanceSurveyLocationData = ((.AccessMode And 128) = 128)

            ' Does the required access mode match the stored access mode...
            ' NOTE: You may want to use the code below to use the OS database for 
            ' AC lookup and the embedded data for wind speed etc...
            '
            If useOrdnanceSurveyDatabases <> bIsOrdnanceSurveyLocationData Then
                If useOrdnanceSurveyDatabases = True Then
                    .AccessMode = .AccessMode Or 128
                Else
                    ' Xor clears bit 128 only because the mismatch test above guarantees the
                    ' bit is set here. Without that test, Xor would toggle it on instead.
                    .AccessMode = .AccessMode Xor 128
                End If
            End If
        End With
    End Sub

#End Region
End Class
