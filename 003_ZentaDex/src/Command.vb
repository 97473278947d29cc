Imports System.Globalization
Imports System.ComponentModel
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Windows.Media.Imaging
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Microsoft.VisualBasic

''' <summary>
''' Starts and stops the add-in: OnStartup checks the host build, resolves the install and data
''' folders, settles a licence level in authlevel, attaches event handlers, and builds a ribbon tab
''' whose buttons are enabled by authlevel thresholds; OnShutdown closes visible modeless windows
''' and saves split-button choices. The paths, flags and level fixed during start-up live in shared
''' fields and stay available after it returns. Every button must exist, and zentadexTab must hold
''' its final name, before saved choices are restored. Paired show, wake and kill methods keep at
''' most one instance of each modeless window, each with its own request handler and ExternalEvent.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class Command
    Implements IExternalApplication

    Public Shared catsInitialised As Boolean = False
    ''' <summary>
    ''' Declared with no initial value, so it stays Nothing until something assigns it.
    ''' </summary>
    Public Shared myCats As IList(Of myCatClass)
    ''' <summary>
    ''' One shared transaction slot. The class attribute selects manual transaction mode, so any
    ''' transaction held here must be started and committed explicitly by whoever uses it.
    ''' </summary>
    Public Shared myTrans As Autodesk.Revit.DB.Transaction
    Public Shared UserInfo As String


    ''' <summary>
    ''' The tab name can change during start-up, for the debug build or the reduced tab. Every later
    ''' lookup by tab name uses the value left after OnStartup.
    ''' </summary>
    Public Shared zentadexTab As String = "ZentaDex"
    Public Shared majorMenuChange As Boolean = False

    Public Shared revitUserName As String
    ''' <summary>
    ''' Windows logon name, read from the environment near the start of OnStartup, before the
    ''' licence loop runs.
    ''' </summary>
    Public Shared userName As String
    ''' <summary>
    ''' Licence level settled in OnStartup. It is -2 when unlicensed, when only a request exists, or
    ''' when the licence decodes to 0. The values -20, 0 and -1 hide the tool panels, buttons need
    ''' levels 1 to 4, and 6, or 10 with isMelrolin, selects the reduced tab.
    ''' </summary>
    Public Shared authlevel As Integer
    ''' <summary>
    ''' Host name used as the prefix of the borrow file name, which gives each machine its own file
    ''' in the data folder.
    ''' </summary>
    Public Shared computerName As String
    ''' <summary>
    ''' Full path of the one licence file found, or the text "False". OnStartup's tests compare
    ''' against that text, not against an empty string.
    ''' </summary>
    Public Shared licenseFile As String

    ''' <summary>
    ''' Follows the same convention as licenseFile, but for the request file: a full path, or the
    ''' text "False" when none or more than one was found.
    ''' </summary>
    Public Shared requestFile As String
    ''' <summary>
    ''' Per-machine borrow file in the data folder, built in OnStartup from arData and computerName.
    ''' </summary>
    Public Shared borrowFile As String
    Public Shared borrowLockFile As String

    ''' <summary>
    ''' Empty text until OnStartup sets it from arInstall. The reduced tab later swaps in a
    ''' different help file.
    ''' </summary>
    Public Shared arHelpFile As String = ""
    Public Shared TRUHelpFile As String = ""
    Public Shared arInstall As String = ""
    ''' <summary>
    ''' Families folder under arInstall, set during start-up once the install folder is known.
    ''' </summary>
    Public Shared arFamilies As String = ""
    ''' <summary>
    ''' AssIconOld builds its image paths from this folder, with mid\ and small\ subfolders beneath
    ''' it.
    ''' </summary>
    Public Shared arIcons As String = ""
    ''' <summary>
    ''' Data folder, always arInstall plus "data\" after start-up. The licence, request, borrow,
    ''' debug, flag and spreadsheet files are all looked up here.
    ''' </summary>
    Public Shared arData As String = ""
    ''' <summary>
    ''' The temp and log folders both default to the system temp path, which is read once when the
    ''' class is first used.
    ''' </summary>
    Public Shared artemp As String = Path.GetTempPath
    ''' <summary>
    ''' Defaults to the user's Documents folder. OnStartup calls getSetSaveToPath only after the
    ''' data folder is known.
    ''' </summary>
    Public Shared arSaveTo As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Public Shared arLogfolder As String = Path.GetTempPath
    ''' <summary>
    ''' Shared parameter file kept in the data folder, set in OnStartup after arData.
    ''' </summary>
    Public Shared arSharedParsFile As String = ""
    Public Shared userSharedParsFile As String = ""
    ''' <summary>
    ''' Path of the out-of-hours flag file. Only its presence at start-up is tested, and that
    ''' decides whether the idling handler is attached.
    ''' </summary>
    Public Shared outOfHoursAutomationFile As String = ""
    Public Shared RevitVersion As String = "23"

    ''' <summary>
    ''' Prefix for command class names and embedded resource names. It must equal the namespace plus
    ''' a dot, or buttons and icons are not found.
    ''' </summary>
    Public Shared arVer As String = "ZentaDex."

    Public Const tmpLPar As String = "TempLPar_ZentaDex"
    ''' <summary>
    ''' Nothing by default. OnShutdown hands back a network licence only when this holds a non-empty
    ''' path.
    ''' </summary>
    Public Shared netLicenseFolder As String
    Public Shared licenseExpiry As Date
    Public Shared dllVersion As String

    Public Shared registryStore As String = "ZentaDex"

    Public Shared ExcelSuffix As String = "unset"
    ''' <summary>
    ''' Sheet read from the userAddins spreadsheet, as rows by columns. It stays Nothing when the
    ''' file is absent or authlevel is 6.
    ''' </summary>
    Public Shared userAddins(,) As String

    Public Shared activeCmd As String = ""
    Public Shared skipViewRename As Boolean = True
    Public Shared viewRenameEnabled As Boolean = False
    Public Shared lastViewName As String = ""
    ''' <summary>
    ''' Turns on the debug-only buttons: Import Export Settings, Split Schedules and Pick a point,
    ''' in addition to the test tab when the path test sets it.
    ''' </summary>
    Public Shared debugAr As Boolean = False
    Public Shared debugVerbose As Boolean = False
    Public Shared suspendUpdater As Boolean = False
    Public Shared returnViews As ViewSheets = Nothing
    Public Shared returnViewSet As ViewSet = Nothing
    Public Shared dialogId As String = Nothing
    Public Shared noGoodView As Boolean = False
    ''' <summary>
    ''' Captured once, when the class is first used.
    ''' </summary>
    Public Shared defaultLocale As CultureInfo = CultureInfo.CurrentCulture
    Public Shared changeProtect As Boolean = False
    Public Shared familyMonitored As Boolean = False
    Public Shared revisionMonitored As Boolean = False
    Public Shared deletionMonitored As Boolean = False
    Public Shared trapAddedElements As Boolean = False
    Public Shared trapAddedElementUPID As UpdaterId = Nothing
    ''' <summary>
    ''' Stays Nothing until element trapping fills it.
    ''' </summary>
    Public Shared trappedElementIDs As List(Of ElementId) = Nothing
    Public Shared batchMode As Boolean = False
    ''' <summary>
    ''' Set only by the presence of data\melrolinvp.inf at start-up. It makes a pending request
    ''' fatal, lets level 10 use the reduced tab, and relabels Help and About.
    ''' </summary>
    Public Shared isMelrolin As Boolean = False

    ''' <summary>
    ''' Returns Failed only from the licence stage, before any handler or ribbon item exists; every
    ''' path through proceed ends in Succeeded. The stages must keep their order: paths before
    ''' licensing, licensing before handlers, and all buttons before the menu restore.
    ''' </summary>
    Overloads Function OnStartup(
      ByVal application As UIControlledApplication) _
        As Result Implements IExternalApplication.OnStartup

        ' The host objects are stored first, because helpers used during start-up reach the host
        ' through them, such as the shared parameter lookup below.
        MYactiveControlledApp.app = application.ControlledApplication
        MYactiveControlledUIApp.uiapp = application
        Dim tmpAppB1 As String = application.ControlledApplication.VersionBuild
        Dim ArBuildInts() As String
        Dim MinArBuildInts() As String
        Dim i2 As Integer

        Try
            ' The first three dot-separated parts are compared as numbers, and the first part that
            ' differs decides.
            ' A build with fewer than three parts throws inside the Try and start-up carries on.
            ' The warning dialog never stops loading either.
            ArBuildInts = tmpAppB1.Split(CType(".", Char))
            MinArBuildInts = "23.0.1.318".Split(CType(".", Char))
            For i2 = 0 To 2
                ' Val reads leading digits and returns 0 for text with none, so an empty or
                ' non-numeric part compares as 0 rather than throwing. Only a missing part, an
                ' index past the end of the split result, raises the exception the Try swallows.
                If Val(MinArBuildInts(i2)) < Val(ArBuildInts(i2)) Then Exit For
                If Val(MinArBuildInts(i2)) > Val(ArBuildInts(i2)) Then

                    Dim notMinVersion As New revitVersionform("2023", tmpAppB1.ToString())
                    ' ShowDialog is skipped if the form was already disposed while being
                    ' constructed.
                    If Not notMinVersion.IsDisposed Then
                        notMinVersion.ShowDialog()
                    End If
                    ' Exit For after the dialog stops the loop, so at most one warning appears and
                    ' no later part is compared.
                    Exit For

                End If
            Next
        Catch ex As Exception
        End Try

        userName = Environment.UserName

        ' The host name is used to build the per-machine borrow file name.
        computerName = IPGlobalProperties.GetIPGlobalProperties().HostName
        ' Full path of this loaded DLL. Every PushButtonData below except btDBlink names it as the
        ' assembly to load, and arInstall and both debug tests are derived from it.
        Dim FullPathName As String = Assembly.GetExecutingAssembly().Location
        ' The log line joins the DLL path and its file version with a colon. It is written before
        ' arInstall or arData has been set.
        writelog("Executing DLL: " & FullPathName & ":" & getFileVersion(FullPathName), "")

        ' Any path containing "debug" in any case switches to the fixed install folder and debug
        ' mode. The tab rename further down only matches "Debug" with that capital, so the two
        ' tests can disagree.
        If FullPathName.ToLower.Contains("debug") Then
            arInstall = "c:\Program files\solrino\"
            debugAr = True
        Else
            ' arData and the help and family paths append names straight onto this value, so it
            ' must end with a folder separator for them to land inside the install folder.
            arInstall = Utils.getFileNameOrPath(FullPathName, True, False)
        End If

        ' Both updater objects are built from the active add-in id before the licence outcome is
        ' known, so they are created even on the paths that later return Failed.
        Dim instDD As DeletionUpdater = New DeletionUpdater(application.ActiveAddInId)
        Dim instCT As ChangeProtectUpdater = New ChangeProtectUpdater(application.ActiveAddInId)
        Dim pushTestTab As RibbonPanel
        Dim pushTestButton1 As PushButtonData
        Dim pushTestButton2 As PushButtonData
        Dim pushTestButton3 As PushButtonData

        ' Only the path test has run at this point. A debug.ini found later turns on debugAr for
        ' the debug-only ribbon buttons, but never creates this test tab.
        If debugAr Then
            application.CreateRibbonTab("AEC LABS")
            pushTestTab = application.CreateRibbonPanel("AEC LABS", "AEC LABS")
            Dim appPath As String = Assembly.GetExecutingAssembly().Location
            ' Each PushButtonData here names a class in this DLL by arVer plus a dotted class
            ' path. Only Register carries an AvailabilityClassName, which the host asks whether
            ' that button may be used.
            pushTestButton1 = New PushButtonData("RegisterDockableWindow", "RegisterDockableWindow", FullPathName, arVer & "DockableDialog.RegisterDockableWindow")
            pushTestButton1.Text = "Register"
            pushTestButton1.AvailabilityClassName = arVer & "DockableDialog.AvailabilityNoOpenDocument"


            ' Show and Hide set no availability class, so the host applies its default rule for
            ' when they are enabled. Their Text replaces the longer name given to the constructor.
            pushTestButton2 = New PushButtonData("Show DockableWindow", "Show DockableWindow", FullPathName, arVer & "DockableDialog.ShowDockableWindow")
            pushTestButton2.Text = "Show"

            pushTestButton3 = New PushButtonData("Hide DockableWindow", "Hide DockableWindow", FullPathName, arVer & "DockableDialog.HideDockableWindow")
            pushTestButton3.Text = "Hide"

            pushTestTab.AddItem(pushTestButton1)
            pushTestTab.AddItem(pushTestButton2)
            pushTestTab.AddItem(pushTestButton3)

        End If

        ' arData, and every path built from it, depends on the arInstall chosen above, so this
        ' must stay after the debug check.
        arData = arInstall & "data\"
        ' Only the presence of melrolinvp.inf is tested; its contents are not read. The flag is
        ' set before the licence loop, where it decides whether a pending request is fatal.
        If File.Exists(arData & "melrolinvp.inf") Then
            isMelrolin = True
        End If
        ' debug.ini is read before the ribbon is built, so it also shows the debug-only
        ' import/export buttons and the pick-a-point Help button.
        If File.Exists(arData & "debug.ini") Then
            debugAr = True
            writelog("Debugging Enabled by debug.ini file in data folder.", "")
        End If

        ' These paths follow arInstall, so in debug mode they all point into the fixed install
        ' folder rather than beside the DLL.
        arFamilies = arInstall & "families\"
        arHelpFile = arInstall & "help\zentadex2013.chm"
        TRUHelpFile = arInstall & "help\trustruct2015.chm"
        ' The borrow file name is prefixed by the host name, e.g. host PC01 gives
        ' data\PC01borrow.xml, so each machine keeps its own file.
        borrowFile = arData & computerName & "borrow.xml"
        ' Only the path is set here. Whether the file exists is tested once, when handlers are
        ' attached, and that decides if the idling handler runs at all.
        outOfHoursAutomationFile = arData & "autoOutofHours.txt"

        getSetSaveToPath(False)


        arSharedParsFile = arData & "ZentaDexSharedParameters.txt"
        ' Captures the host's shared parameter file as it stands at start-up, not as later
        ' changed.
        userSharedParsFile = MYactiveControlledApp.app.SharedParametersFilename

        Dim firstUse = True

        ' The loop has no natural exit, since Loop Until (1 = 0) is never true. It leaves only by
        ' Return, by GoTo proceed or invalidLicense, or by Exit Do when a licence or request file
        ' could not be deleted. Continue Do and the pass after a successful delete both read the
        ' data folder again.
        Do
            ' firstUse is True only on the first pass, so copying a licence from an older install
            ' is offered at most once. Later passes, and every request-file lookup, search the
            ' data folder only.
            licenseFile = getLicenseFile("license", firstUse)
            ' Cleared straight after the first lookup, so every later pass, including passes after
            ' registration or after deleting bad files, searches only the data folder and shows no
            ' copy prompt.
            firstUse = False
            requestFile = getLicenseFile("request", False)
            ' getLicenseFile reports both no file and more than one file as the text "False", so
            ' this branch cannot tell the two cases apart. In the multiple-file case its own
            ' message has already been shown by the time control gets here.
            If licenseFile = "False" Then
                If requestFile = "False" Then
                    ' With neither a licence nor a request, the registration dialog runs. If it
                    ' leaves licenseFile set, the loop restarts to find and verify the new file.
                    ' If it leaves "False", authlevel becomes -2 and the loop comes round again,
                    ' so the dialog shows again. Only a False result from askForDetails ends
                    ' start-up here.
                    If Register.askForDetails(licenseFile) Then
                        If licenseFile <> "False" Then
                            Continue Do
                        Else
                            authlevel = -2
                        End If
                    Else
                        'fail safe
                        Return Autodesk.Revit.UI.Result.Failed
                    End If
                Else
                    ' A pending request without a licence starts with authlevel -2, so every
                    ' level-gated button is disabled. When isMelrolin is set, start-up fails
                    ' instead.
                    authlevel = -2
                    If Not isMelrolin Then
                        GoTo proceed
                    Else
                        Return Autodesk.Revit.UI.Result.Failed
                    End If
                End If
            Else
                ' verifyLicenseFile must succeed before decodeAuth is read. A decoded level of 0
                ' becomes -2, so the panels stay visible (they are hidden only for -20, 0 and -1)
                ' while every gated button is disabled.
                If VerifyLicense.verifyLicenseFile(licenseFile) Then
                    authlevel = VerifyLicense.decodeAuth()
                    ' The level is logged before 0 is mapped to -2, so a log line reading 0
                    ' identifies a licence that decoded to level 0.
                    writelog("Auth Level is " & authlevel.ToString, "")
                    ' Any level other than 0 goes through unchanged, including negative codes such
                    ' as -1 or -20, which later hide the tool panels while Help stays visible.
                    If authlevel <> 0 Then
                        GoTo proceed
                    Else
                        authlevel = -2
                        GoTo proceed
                    End If
                Else
                    ' On an invalid licence the user may delete both files. If both deletes
                    ' succeed, the loop restarts with no files, which leads into registration. If
                    ' either fails, Exit Do reaches the Explorer call below and start-up fails.
                    ' Answering No fails through invalidLicense.
                    If (MsgBoxResult.Yes = MsgBox("Your license????.xml file is invalid. If you have copied an installation from another computer" &
                                                  "the files 'request????.xml' and 'license????.xml' will not work for you." & myRepeat(vbCrLf, 2) &
                                                  "Should I delete these files?", MsgBoxStyle.YesNo)) Then
                        ' del becomes True when either delete failed; that ends the loop.
                        Dim del As Object
                        del = False
                        ' fileDelete reports success as True. The licence path is deleted first
                        ' and then the request path, and the second delete is tried even if the
                        ' first one failed.
                        If Not fileDelete(licenseFile) Then
                            MsgBox("Unable to delete '" & licenseFile & "'. You will need to delete it manually.")
                            ' Each failed delete shows its own message, so both messages can
                            ' appear before the loop ends. When both deletes succeed, del stays
                            ' False and the Do loop starts another pass.
                            del = True
                        End If
                        If Not fileDelete(requestFile) Then
                            MsgBox("Unable to delete '" & requestFile & "'. You will need to delete it manually.")
                            del = True
                        End If
                        ' CBool turns the Object back into a Boolean for the test.
                        If CBool(del) Then
                            Exit Do
                        End If
                    Else
                        ' Answering No jumps straight to invalidLicense, which skips the Exit Do
                        ' path, so Explorer is not opened for a licence the user chose to keep.
                        GoTo invalidLicense
                    End If
                End If
            End If
        Loop Until (1 = 0)
        ' Reached only through Exit Do after a failed delete. Explorer opens at the licence file
        ' so it can be removed by hand, and the add-in does not load.
        ArExplorerSelFile(licenseFile)
        ' Failed here stops the add-in before any handler, tab or button is created, so the host
        ' runs without the tab.
        Return Autodesk.Revit.UI.Result.Failed
' Entered only by the GoTo in the invalid-licence branch. The Exit Do path above has already
' returned, so the two failures never run into each other.
invalidLicense:
        ' The message is shown in a dialog and written to the log with the same text, and start-up
        ' then fails.
        MsgBox("License file is invalid. Contact info@addinsupport.example")
        writelog("License file is invalid. Contact info@addinsupport.example", "")
        Return Autodesk.Revit.UI.Result.Failed

' From here authlevel is always set: either the decoded level, or -2 when unlicensed or only a
' request exists. Every failing path above returns before any handler or ribbon item is created.
proceed:

        ' applyZentaDexSettings fills tcSettings through its argument. The text is logged only
        ' when the call reports True, and the result does not affect start-up.
        Dim tcSettings As String = ""
        If registryExpImpForm.applyZentaDexSettings(tcSettings) Then
            writelog(tcSettings, "")
        End If
        ' Document and UI handlers are attached only after a licence outcome has been reached.
        AddHandler application.ControlledApplication.DocumentOpening, AddressOf Application_DocumentOpening.AppDocOpening
        ' Document events come from ControlledApplication, while the dialog, view and idling
        ' events below come from the UI-level application object.
        AddHandler application.ControlledApplication.DocumentClosing, AddressOf Application_DocumentClosing.AppDocClosing
        AddHandler application.ControlledApplication.DocumentSynchronizingWithCentral, AddressOf Application_DocumentSyncing.AppDocSyncing
        AddHandler application.ControlledApplication.DocumentSynchronizedWithCentral, AddressOf Application_DocumentSynced.AppDocSynced
        AddHandler application.ControlledApplication.FailuresProcessing, AddressOf Application_FailuresProcessing.checkWarnings
        ' DialogBoxShowing is raised for host dialogs and message boxes, so its handler can
        ' inspect or answer them before they appear.
        AddHandler application.DialogBoxShowing, AddressOf Application_DialogShowing.docshowing
        ' ViewActivating is raised before a view becomes active, so its handler sees each change
        ' of view ahead of the switch.
        AddHandler application.ViewActivating, AddressOf Application_ViewActivating.AppViewActivating
        ' The idling handler is attached only if autoOutofHours.txt exists at start-up. Creating
        ' that file later needs a restart of the host.
        If File.Exists(outOfHoursAutomationFile) Then
            ' Idling is raised repeatedly while the host has no work, so once attached this
            ' handler is called often for the rest of the session.
            AddHandler application.Idling, AddressOf Application_Idling.idling
        End If
        If FullPathName.Contains("Debug") Then
            ' The renamed tab applies only when the path holds "Debug" with a capital D. The
            ' reduced-tab test just below sets zentadexTab again and takes precedence.
            zentadexTab = "ZentaDex 2023 - DEBUG VERSION"
        End If

        'delineate what ribbon panels we have

        'RIBBON panelID list
        '0	 Find
        '1	 Views
        '2	 Visibility
        '3	 Create
        '4	 Numbers
        '5	 Import / Export
        '6   Files
        '7   Utils
        '8   Monitor
        '9   Help

        Dim panelCount As Integer = 27
        ' Upper bounds are inclusive, so this is 10 rows (panel ids 0 to 9 as listed above) by 28
        ' columns. Column 0 switches a whole panel; columns 1 to 27 switch button slots within it.
        Dim ribpans(9, panelCount) As String
        Dim c1 As Integer
        ' c1max is 9 and c2max is 27, both read from the array, so the fill loops follow any
        ' change to its dimensions.
        Dim c1max As Integer = ribpans.GetUpperBound(0)
        Dim c2 As Integer
        ' Slot indexes read below go up to 27, for Override CropBox Outline in the Views row. A
        ' new slot beyond that needs panelCount raised first, or the ribpans read throws an index
        ' error.
        Dim c2max As Integer = ribpans.GetUpperBound(1)

        For c1 = 0 To c1max
            For c2 = 0 To c2max
                ' Every entry is "1", which converts to True in the If tests below, so all panels
                ' and slots are on. Several slots gate more than one button: Views slot 1 gates
                ' both Make Section and Align Elev, and Utils slot 4 gates three group buttons.
                ' Switching one of these off removes all of them.
                ribpans(c1, c2) = CStr(1)
            Next
        Next

        ' In the full layout each variable is assigned only when column 0 of its row is on, and
        ' the split-button code for that row runs under the same test. The reduced layout assigns
        ' only ribpan0 and ribpan9.
        Dim ribpan0 As RibbonPanel
        Dim ribpan1 As RibbonPanel
        Dim ribpan2 As RibbonPanel
        Dim ribpan3 As RibbonPanel
        Dim ribpan4 As RibbonPanel
        Dim ribpan5 As RibbonPanel
        Dim ribpan6 As RibbonPanel
        Dim ribpan7 As RibbonPanel
        Dim ribpan8 As RibbonPanel
        Dim ribpan9 As RibbonPanel

        ' DB Link is looked for in the 32-bit program folder first, then the 64-bit one. If
        ' neither has the file, its two buttons are never built, and the Cleanup block skips them
        ' through revitDBLinkPresent.
        Dim revitDBLinkPath As String
        ' Starts True and is cleared only when neither program folder holds the DLL.
        ' revitDBLinkPath then becomes empty text.
        Dim revitDBLinkPresent As Boolean = True
        revitDBLinkPath = "C:\Program Files (x86)\Autodesk\Revit DB Link 2023\RevitDBLink.dll"
        If Not File.Exists(revitDBLinkPath) Then
            If File.Exists("C:\Program Files\Autodesk\Revit DB Link 2023\RevitDBLink.dll") Then
                revitDBLinkPath = "C:\Program Files\Autodesk\Revit DB Link 2023\RevitDBLink.dll"
            Else
                revitDBLinkPath = ""
                revitDBLinkPresent = False
            End If
        End If
        ' Level 6, or level 10 when isMelrolin is set, gets a reduced tab with one tool panel plus
        ' Help. The same test later picks the reduced button set, so the two tests must change
        ' together.
        If (authlevel = 6) Or (isMelrolin And authlevel = 10) Then
            zentadexTab = "ZentaDex-MelrolinVP"
            ' The tab is created under the reduced name. Menu save and restore both look up
            ' zentadexTab, so they find this tab rather than the full one.
            application.CreateRibbonTab(zentadexTab)
            'open ribbon tab for visibility
            ribpan0 = application.CreateRibbonPanel(zentadexTab, "ZentaDex - MelrolinVP")
            ' Only ribpan0 and ribpan9 are created here, so ribpan1 to ribpan8 stay Nothing on the
            ' reduced tab.
            ribpan9 = application.CreateRibbonPanel(zentadexTab, "Help")
            ' The help path is replaced after the general one was set from arInstall, so anything
            ' reading arHelpFile after start-up gets the reduced help file.
            arHelpFile = arInstall & "help\zentadexMelrolinVP.chm"
            Dim rc As windowUtils.myWindowRect
            ' windowLocation fills rc with the edges of the window it matches for "revit". The
            ' centring below reads Left, Right, Top and Bottom from it.
            windowUtils.windowLocation("revit", rc)
            Dim logoForm As New melrolinLogoForm(5)
            ' Centres the logo form on the host window. For example, a window from (0,0) to
            ' (1920,1080) and a 400x300 form give the point (760,390).
            Dim ptx As System.Drawing.Point = New System.Drawing.Point(CInt((rc.Left + rc.Right) / 2 - logoForm.Width / 2), CInt((rc.Top + rc.Bottom) / 2 - logoForm.Height / 2))
            logoForm.Location = ptx
            ' The same centred point is stored in the form class's shared myLoc field as well as
            ' on this instance.
            melrolinLogoForm.myLoc = ptx
            ' ShowDialog blocks OnStartup until the logo form closes, so no buttons are built
            ' until then.
            logoForm.ShowDialog()
        Else
            ' If the host throws InvalidOperationException, the catch creates every panel with the
            ' single-argument overload, which places them on the host's default add-ins tab. Menu
            ' state save and restore read zentadexTab only.
            Try
                'create a ribbon tab for ZentaDex
                application.CreateRibbonTab(zentadexTab)

                ' ribpans holds strings, which If converts to Boolean. "1" is True, "0" would be
                ' False, and text that is neither a number nor True or False would throw an
                ' InvalidCastException here.
                If ribpans(0, 0) Then
                    ribpan0 = application.CreateRibbonPanel(zentadexTab, "Find")
                End If

                If ribpans(1, 0) Then
                    ribpan1 = application.CreateRibbonPanel(zentadexTab, "Views")
                End If
                If ribpans(2, 0) Then
                    ribpan2 = application.CreateRibbonPanel(zentadexTab, "Visibility")
                End If

                If ribpans(3, 0) Then
                    ribpan3 = application.CreateRibbonPanel(zentadexTab, "Create")
                End If
                If ribpans(4, 0) Then
                    ribpan4 = application.CreateRibbonPanel(zentadexTab, "Numbers")
                End If
                If ribpans(5, 0) Then
                    ribpan5 = application.CreateRibbonPanel(zentadexTab, "Import / Export")
                End If
                If ribpans(6, 0) Then
                    ribpan6 = application.CreateRibbonPanel(zentadexTab, "Files")
                End If
                If ribpans(7, 0) Then
                    ribpan7 = application.CreateRibbonPanel(zentadexTab, "Utils")
                End If
                If ribpans(8, 0) Then
                    ribpan8 = application.CreateRibbonPanel(zentadexTab, "Monitor")
                End If
                If ribpans(9, 0) Then
                    ribpan9 = application.CreateRibbonPanel(zentadexTab, "Help")
                End If

            Catch ex As Autodesk.Revit.Exceptions.InvalidOperationException
                'must fall back to the main ribbon
                If ribpans(0, 0) Then
                    ' The fallback keeps the same panel order and titles, so the ribpan variables
                    ' still line up with their ribpans rows even without the named tab.
                    ribpan0 = application.CreateRibbonPanel("Find")
                End If

                If ribpans(1, 0) Then
                    ribpan1 = application.CreateRibbonPanel("Views")
                End If
                If ribpans(2, 0) Then
                    ribpan2 = application.CreateRibbonPanel("Visibility")
                End If

                If ribpans(3, 0) Then
                    ribpan3 = application.CreateRibbonPanel("Create")
                End If
                If ribpans(4, 0) Then
                    ribpan4 = application.CreateRibbonPanel("Numbers")
                End If
                If ribpans(5, 0) Then
                    ribpan5 = application.CreateRibbonPanel("Import / Export")
                End If
                If ribpans(6, 0) Then
                    ribpan6 = application.CreateRibbonPanel("Files")
                End If
                If ribpans(7, 0) Then
                    ribpan7 = application.CreateRibbonPanel("Utils")
                End If
                If ribpans(8, 0) Then
                    ribpan8 = application.CreateRibbonPanel("Monitor")
                End If
                If ribpans(9, 0) Then
                    ribpan9 = application.CreateRibbonPanel("Help")
                End If
            End Try
            ' Hides the tool panels only for levels -20, 0 and -1; the Help panel stays visible.
            ' -2 is not in this list, so those users see the panels with their gated buttons
            ' disabled.
            If (authlevel = -20) Or (authlevel = 0) Or (authlevel = -1) Then
                ribpan0.Visible = False
                ribpan0.Visible = False
                ribpan1.Visible = False
                ribpan2.Visible = False
                ribpan3.Visible = False
                ribpan4.Visible = False
                ribpan5.Visible = False
                ribpan6.Visible = False
                ribpan7.Visible = False
                ribpan8.Visible = False
            End If
        End If

        ' Each PushButtonData names its command class as arVer plus the class name, e.g.
        ' "ZentaDex.modalFindForm". The first argument, here "BMyFind", is the internal name that
        ' split-button state is saved under.
        Dim btyF1 As New PushButtonData("BMyFind",
                                      "ARFind",
                                      FullPathName, arVer & "modalFindForm" '(Command name)
            )
        ' AssIcon sets both icon sizes from embedded resources named after "Find". It appends a
        ' tag chosen from the internal name "BMyFind", which contains no level marker, so the
        ' tooltip gets "(Usr)".
        AssIcon(btyF1, "Find", "Find Views, Families, etc")

        Dim btyF10 As New PushButtonData("BMyFavs",
                                      "ARFavs",
                                      FullPathName, arVer & "myFavourites" '(Command name)
            )
        AssIcon(btyF10, "Favourites", "Access your favourite views, wall types, families, etc.")

        Dim btyOD1 As PushButtonData
        btyOD1 = New PushButtonData("mfodB6",
                                    "Find Family",
                                    FullPathName, arVer & "modalfindfamForm"
            )
        AssIcon(btyOD1, "findonDisk", "Search for families on disk")

        Dim btyFY1 As New PushButtonData("mpbfiv",
                                      "Find Item Views",
                                      FullPathName, arVer & "findItemViews" '(Command name)
            )
        AssIcon(btyFY1, "Find", "Find views an Item has been used in")

        Dim bty0 As New PushButtonData("BModeQS",
                                      "Quick Select",
                                      FullPathName, arVer & "modalQSForm" '(Command name)
            )
        AssIcon(bty0, "Find", "Filter Items")


        Dim bty1 As PushButtonData
        bty1 = New PushButtonData("mvi3B3",
                                  "Isolate 3d",
                                  FullPathName, arVer & "Isolate3d"
            )
        AssIcon(bty1, "isolate3d", "Isolate items in a 3d section box view")
        Dim bty2 As PushButtonData
        bty2 = New PushButtonData("mvi23D",
                                  "View to 3D",
                                  FullPathName, arVer & "viewTo3d"
            )
        AssIcon(bty2, "isolate3d", "Go to 3D of current view")

        Dim bty2b As PushButtonData
        bty2b = New PushButtonData("mgsb3",
                                  "Grow Section Box",
                                  FullPathName, arVer & "growSectBox"
            )
        AssIcon(bty2b, "isolate3d", "Grow 3d section box view")
        Dim bty2c As PushButtonData
        bty2c = New PushButtonData("mssb3",
                                  "Shrink Section Box",
                                  FullPathName, arVer & "shrinkSectBox"
            )
        AssIcon(bty2c, "isolate3d", "Shrink 3d section box view")

        Dim bty3 As PushButtonData
        bty3 = New PushButtonData("mvmsB4",
                                 "Make Section",
                                 FullPathName, arVer & "makeSect"
            )
        AssIcon(bty3, "section", "Create a section view based on picking a face")
        Dim bty3b As PushButtonData
        bty3b = New PushButtonData("mAElev",
                                 "Align Elev",
                                 FullPathName, arVer & "alignElev"
            )
        AssIcon(bty3b, "section", "Align/Rotate an elevation to a wall")

        Dim bPar4 As PushButtonData
        bPar4 = New PushButtonData("mnARSchedL3",
                                       "AR Legend",
                                       FullPathName, arVer & "ARSchedule"
            )
        AssIcon(bPar4, "schedule", "AR Legend Creator. Create architectural door and window schedules")
        Dim bPar4b As PushButtonData
        bPar4b = New PushButtonData("mvmscwL3",
                                       "AR Curtain Wall Legend",
                                       FullPathName, arVer & "ARCWSchedule"
            )
        AssIcon(bPar4b, "schedule", "Create Curtain Wall views")

        Dim btViCop As New PushButtonData("mvi3B6",
                                   "Isolate 3d/ View Name Settings",
                                   FullPathName, arVer & "iso3dSettings"
            )

        AssIcon(btViCop, "isolate3d", "Set options for isolating items in 3d and New View Naming options")

        Dim btVirename As New PushButtonData("mvpB1",
                           "Par View Name",
                           FullPathName, arVer & "viewtest"
            )
        AssIcon(btVirename, "section", "Do a parameterised view name")
        Dim btVigoto1 As PushButtonData
        btVigoto1 = New PushButtonData("mgtsL1",
                           "Go to Sheet",
                           FullPathName, arVer & "goToSheet"
            )
        AssIcon(btVigoto1, "sheets", "Go to this views sheet")

        Dim btDimElev1b As PushButtonData
        btDimElev1b = New PushButtonData("mElevsL1",
                                         "Place Views",
                                         FullPathName, arVer & "placeElevsNew"
            )
        AssIcon(btDimElev1b, "schedule", "Place Views on Sheets")

        Dim bVship1g As PushButtonData
        bVship1g = New PushButtonData("mSheetManL3",
                                      "Sheet Viewport Manager",
                                      FullPathName, arVer & "copyLegend"
            )
        AssIcon(bVship1g, "sheets", "Sheet Viewport Manager. Align views, manage legends, duplicate sheets")

        Dim bVshipcpRev1 As PushButtonData
        bVshipcpRev1 = New PushButtonData("mcpRevL3",
                                       "Update Revisions",
                                       FullPathName, arVer & "revisions"
            )
        AssIcon(bVshipcpRev1, "revisions", "Increment Sheet Revisions")

        Dim btVImportTemp0 As New PushButtonData("BVFiltersL3",
                                                 "View Filter Manager",
                               FullPathName, arVer & "viewFilterManager")
        AssIcon(btVImportTemp0, "importviews", "Manage View Filters")
        Dim btVImportTemp1 As New PushButtonData("BVViewTempCompL3",
                                                 "View Template Comparer",
                              FullPathName, arVer & "viewTemplateComparer")
        AssIcon(btVImportTemp1, "importviews", "View Template Comparer")

        Dim btDimElev3 As PushButtonData
        btDimElev3 = New PushButtonData("mnfrB2",
                                       "Update Reference",
                                       FullPathName, arVer & "fixRef"
            )
        AssIcon(btDimElev3, "UpdateReference", "Set the sheet that first calls out a view")

        Dim btDimElev3c As PushButtonData
        btDimElev3c = New PushButtonData("mnRCallL3",
                                       "Create Callouts",
                                       FullPathName, arVer & "refcallouts"
            )
        AssIcon(btDimElev3c, "UpdateReference", "Create callout references for views dependent on this view")

        Dim btLeveliso As New PushButtonData("mLevelIsolatorL1",
                                       "Level Isolator",
                                       FullPathName, arVer & "levelisolator")
        AssIcon(btLeveliso, "level", "Isolate items relying on specific levels")

        Dim btDimWorksets1 As PushButtonData
        btDimWorksets1 = New PushButtonData("mWorksetsL1",
                                       "Workset Isolator",
                                       FullPathName, arVer & "worksetViewCreator"
            )
        AssIcon(btDimWorksets1, "workset", "Create 3D views that isolate your worksets")

        Dim btCopMonEl As New PushButtonData("mCopyMonL1",
                                    "Copy Monitored Elements",
                                    FullPathName, arVer & "copyMonitoredElements")
        AssIcon(btCopMonEl, "copymonitor", "Temporarily isolate Copy Monitored Elements of current view")
        Dim btOverridden As New PushButtonData("mOverride",
                                    "Overridden Elements",
                                    FullPathName, arVer & "getOverriddenElements")
        AssIcon(btOverridden, "override", "Temporarily isolate Overridden Elements of current view")
        Dim btDimParView As PushButtonData
        btDimParView = New PushButtonData("mParViewL3",
                                       "Parameter View Creator",
                                       FullPathName, arVer & "parameterViewCreator"
            )
        AssIcon(btDimParView, "isolate3d", "Create 3D views that isolate items based on a Parameter and the values it can take")

        Dim btVplabels As PushButtonData
        btVplabels = New PushButtonData("mParViewColL1", "Parameter Value Colouriser", FullPathName, arVer & "parameterValueColoriser")
        AssIcon(btVplabels, "colourise", "Use filters to highlight items of a particular parameter and the values it can take")

        Dim btInplaceFams As New PushButtonData("mInPlaceFamL1",
                                                "InPlace Families",
                                                FullPathName,
                                                arVer & "inplacefamViewCreator")

        AssIcon(btInplaceFams, "isolate3d", "Create a 3D views that isolates all InPlace Families in a project")


        Dim btDispl3d As PushButtonData
        btDispl3d = New PushButtonData("mX3d", "Displace 3D", FullPathName, arVer & "explode3D")
        AssIcon(btDispl3d, "explode3d", "Displace items vertically, based on associated level, in the current 3D view")

        Dim btViDupDet0 As PushButtonData
        btViDupDet0 = New PushButtonData("mdupdet",
                                     "Duplicate View Details",
                                     FullPathName, arVer & "dupviewspec"
            )

        AssIcon(btViDupDet0, "dupdet", "Copy selected view specific items, details, fills, text, etc. to another view")
        Dim btVidupcrop As PushButtonData
        btVidupcrop = New PushButtonData("mdupcrop",
                                     "Duplicate View Cropping",
                                     FullPathName, arVer & "dupCrop"
            )

        AssIcon(btVidupcrop, "dupdet", "Copy cropping to other views")
        Dim bVpCbOutl2 As PushButtonData
        bVpCbOutl2 = New PushButtonData("mvpout",
                                     "Override CropBox Outline",
                                     FullPathName, arVer & "viewportOutline"
            )
        AssIcon(bVpCbOutl2, "copyoutline", "Override CropBox outline line weight / graphics")

        ' tt holds the tooltip for the next two import buttons and is overwritten between them.
        Dim tt As String


        ' Row c1 is visibility set 0 to 9, and column 1 holds its label.
        Dim tvis(9, 300) As String
        ' The call may leave tvis holding registry labels or leave it as Nothing, and the next
        ' test covers the second case.
        visibilityForm.GetRegString2array(tvis)
        ' If the registry read leaves tvis as Nothing, it is rebuilt with only a label column, so
        ' the loop below can still fill all ten entries.
        If tvis Is Nothing Then
            ' ReDim without Preserve leaves every element Nothing, and String.IsNullOrWhiteSpace
            ' treats Nothing as blank, so all ten labels then take the fallback text.
            ReDim tvis(9, 1)
        End If
        For c1 = 0 To 9
            ' A blank label falls back to "Visibility n", e.g. set 3 shows as "Visibility 3".
            ' Buttons mv0 to mv9 run classes v0 to v9 in the same order.
            If String.IsNullOrWhiteSpace(tvis(c1, 1)) Then
                tvis(c1, 1) = "Visibility " & c1.ToString
            End If
        Next

        ' Setup Visibility runs the class named Visibility. The ten set buttons that follow all
        ' share the arEye icon.
        Dim btSetupvis As New PushButtonData("mvSet",
                                                 "Setup Visibility",
                                                 FullPathName,
                                                 arVer & "Visibility")
        AssIcon(btSetupvis, "visibility", "Setup visibility")

        ' The button's text and tooltip both come from the label, so a registry label such as
        ' "Site Plan" shows as that caption. mv0 runs v0 whatever its label says.
        Dim btVis0 As New PushButtonData("mv0",
                             tvis(0, 1),
                             FullPathName,
                             arVer & "v0")
        AssIcon(btVis0, "arEye", tvis(0, 1))
        Dim btVis1 As New PushButtonData("mv1",
                             tvis(1, 1),
                             FullPathName,
                             arVer & "v1")
        AssIcon(btVis1, "arEye", tvis(1, 1))
        Dim btVis2 As New PushButtonData("mv2",
                             tvis(2, 1),
                             FullPathName,
                             arVer & "v2")
        AssIcon(btVis2, "arEye", tvis(2, 1))
        Dim btVis3 As New PushButtonData("mv3",
                             tvis(3, 1),
                             FullPathName,
                             arVer & "v3")
        AssIcon(btVis3, "arEye", tvis(3, 1))
        Dim btVis4 As New PushButtonData("mv4",
                             tvis(4, 1),
                             FullPathName,
                             arVer & "v4")
        AssIcon(btVis4, "arEye", tvis(4, 1))
        Dim btVis5 As New PushButtonData("mv5",
                             tvis(5, 1),
                             FullPathName,
                             arVer & "v5")
        AssIcon(btVis5, "arEye", tvis(5, 1))
        Dim btVis6 As New PushButtonData("mv6",
                             tvis(6, 1),
                             FullPathName,
                             arVer & "v6")
        AssIcon(btVis6, "arEye", tvis(6, 1))
        Dim btVis7 As New PushButtonData("mv7",
                             tvis(7, 1),
                             FullPathName,
                             arVer & "v7")
        AssIcon(btVis7, "arEye", tvis(7, 1))
        Dim btVis8 As New PushButtonData("mv8",
                             tvis(8, 1),
                             FullPathName,
                             arVer & "v8")
        AssIcon(btVis8, "arEye", tvis(8, 1))
        Dim btVis9 As New PushButtonData("mv9",
                             tvis(9, 1),
                             FullPathName,
                             arVer & "v9")
        AssIcon(btVis9, "arEye", tvis(9, 1))


        Dim btDimMatNote As PushButtonData
        btDimMatNote = New PushButtonData("mnmB1",
                                           "Material Note",
                                           FullPathName, arVer & "MatLegend"
            )
        AssIcon(btDimMatNote, "ArMaterials", "Add a material note to your current view")

        Dim btWallLeg As PushButtonData
        btWallLeg = New PushButtonData("mnwB1",
                           "Wall Note",
                           FullPathName, arVer & "WallLegend"
            )
        AssIcon(btWallLeg, "ArWalls", "Add a walls note to your current view")
        Dim btWallPaint0 As PushButtonData
        btWallPaint0 = New PushButtonData("mwpID",
                           "Wall Paint ID",
                           FullPathName, arVer & "wallPaintIdentify"
            )
        AssIcon(btWallPaint0, "WallPaint", "Identify the base material or paint used on a wall")

        Dim btWallPaint1 As PushButtonData
        btWallPaint1 = New PushButtonData("mnpB1",
                           "Tag Wall Paint",
                           FullPathName, arVer & "wallPaint"
            )
        AssIcon(btWallPaint1, "WallPaint", "Tag your wall finishes in plan")
        Dim btAssignBases2 As New PushButtonData("mpnpB1",
                   "Pick and Paint",
                   FullPathName,
                   arVer & "pickAndPaint")

        AssIcon(btAssignBases2, "WallPaint", "Pick an existing painted surface and apply it to another surface")

        Dim bwf As New PushButtonData("mWallFinL1",
           "Wall Finishes Tape",
           FullPathName,
           arVer & "wallFinishesTape")

        AssIcon(bwf, "WallPaint", "Apply Wall Finishes Tape to Rooms in plan views")

        Dim btWallPaint2 As PushButtonData
        btWallPaint2 = New PushButtonData("mnpF1",
           "Assign Room Finishes",
           FullPathName, arVer & "wallFinishes"
           )
        AssIcon(btWallPaint2, "WallPaint", "Scan walls and assign the finish materials to room parameters")


        Dim btDimDoors1 As PushButtonData
        btDimDoors1 = New PushButtonData("BDoorsMirr",
                                        "Door Mirrored",
                                        FullPathName, arVer & "doorMirror")
        AssIcon(btDimDoors1, "ddadoor", "Set parameters to show if a door is mirrored and the room it opens into")

        Dim btDimDoors2 As PushButtonData
        btDimDoors2 = New PushButtonData("BDoors",
                                        "DDA Doors",
                                        FullPathName, arVer & "dda" '(Command name)
            )

        AssIcon(btDimDoors2, "ddadoor", "Check Design for Disabled Access (DDA) doors")

        Dim btDimWinOr As PushButtonData
        btDimWinOr = New PushButtonData("BWinOri",
                                        "Wall/Window Orientation",
                                        FullPathName, arVer & "windowDirection"
            )
        AssIcon(btDimWinOr, "window", "Set parameter to indicate wall/window orientation in compass notation")


        Dim btTextCase As PushButtonData
        btTextCase = New PushButtonData("BTextCase",
                                        "Text Case",
                                        FullPathName, arVer & "Text"
            )
        AssIcon(btTextCase, "changecase", "Do find and replace, upper/lower, text operations within your project")
        Dim bdimsp As PushButtonData
        bdimsp = New PushButtonData("mSetupPointsL3",
                                     "Concrete Setout Points",
                                     FullPathName, arVer & "setupPoints"
            )
        AssIcon(bdimsp, "location", "Mark Concrete Setout Points")
        Dim btParWal0 As PushButtonData
        btParWal0 = New PushButtonData("mFireWallL1",
                                    "Parameter Wall Tape",
                                    FullPathName, arVer & "firewall"
            )
        AssIcon(btParWal0, "firewall", "Tape walls based on a parameter and its values")

        Dim tocp As New PushButtonData("mtextOnCurveL1",
                                    "Curve Text/3D Tag Spaces",
                                    FullPathName, arVer & "textOnCurve")
        AssIcon(tocp, "textoncurve", "Place text along a curve / Tag Spaces with 3D Model Text")

        Dim btDimAlongCrosWalls As New PushButtonData("mlnBnd",
                        "Line Boundaries",
                        FullPathName, arVer & "linesToBoundaries"
            )
        AssIcon(btDimAlongCrosWalls, "roommass", "Convert lines to room / area boundaries")

        Dim bmass As PushButtonData
        bmass = New PushButtonData("mrmMass",
                        "Room Masses",
                        FullPathName, arVer & "roomMasses"
            )
        AssIcon(bmass, "roommass", "Create 3D Room Masses")
        Dim bfloor As PushButtonData
        bfloor = New PushButtonData("mrmFloor",
                       "Room Floors",
                       FullPathName, arVer & "roomFloors"
           )
        AssIcon(bfloor, "roommass", "Create Floors for Rooms")
        Dim bmassArea As PushButtonData
        bmassArea = New PushButtonData("marMass",
                        "Area Masses",
                        FullPathName, arVer & "areaMasses"
            )
        AssIcon(bmassArea, "areamass", "Create 3D Area Masses")
        Dim bmisccats As PushButtonData
        bmisccats = New PushButtonData("tagView",
                               "Tag View",
                               FullPathName, arVer & "tagView"
            )
        AssIcon(bmisccats, "tagview", "Tag multiple categories of items in your current view")
        Dim bSite As New PushButtonData("site",
                                           "Site Utils",
                                           FullPathName, arVer & "site"
            )
        AssIcon(bSite, "site", "Site Tools; Map topography to a floor, or match a floor to topography")
        Dim btRenumRm As PushButtonData
        btRenumRm = New PushButtonData("mrNumRmL1",
                           "Renumber Rooms",
                                FullPathName, arVer & "distRenumRooms"
            )

        AssIcon(btRenumRm, "renumroom", "Renumber Rooms by picking")

        Dim btBatRenumRm As PushButtonData
        btBatRenumRm = New PushButtonData("mrBatNumRmL1",
                   "Batch Renumber Rooms",
                        FullPathName, arVer & "distRenumRoomsBatch"
            )
        AssIcon(btBatRenumRm, "renumroom", "Batch Increment / Decrement Room numbers")

        Dim btRenumElevs As New PushButtonData("mrNumElevL1",
                                               "Renumber Elevations",
                                                FullPathName, arVer & "distRenumDoorWinaElev"
            )
        AssIcon(btRenumElevs, "renumelev", "Rename Elevations to reference room numbers")

        Dim btDrNos As New PushButtonData("mrNumDrL1",
                                          "Renumber Doors",
                                          FullPathName, arVer & "distRenumDoorWinaDoor"
            )
        AssIcon(btDrNos, "renumdrs", "Renumber Doors to reference room numbers")

        Dim btWinNos As New PushButtonData("mrNumWinL1",
                                          "Renumber Windows",
                                          FullPathName, arVer & "distRenumDoorWinaWindows"
            )
        AssIcon(btWinNos, "renumwins", "Renumber Windows to reference room numbers")

        Dim btDstNumAll As PushButtonData
        btDstNumAll = New PushButtonData("mrNumAllL1",
                                   "Renumber Anything",
                                        FullPathName, arVer & "distRenumberEverything"
            )

        AssIcon(btDstNumAll, "renumbera", "Renumber Anything by picking")

        Dim btBatRenumAll As New PushButtonData("mrBatNumAllL1",
                   "Batch Renumber Anything",
                        FullPathName, arVer & "distRenumAllBatch"
            )

        AssIcon(btBatRenumAll, "renumbera", "Batch Increment/Decrement any parameter")

        Dim brmsize As PushButtonData
        brmsize = New PushButtonData("mnrmSize",
                                     "Room Sizes",
                                     FullPathName, arVer & "roomSizes")
        AssIcon(brmsize, "rmsize", "Assign marketing room sizes")

        Dim brmheight As PushButtonData
        brmheight = New PushButtonData("mrmHeight",
                                       "Room Heights",
                                       FullPathName, arVer & "roomHeights")
        AssIcon(brmheight, "rmheight", "Assign actual room heights to Revit 'Room' objects")
        Dim bdimAcrossWalls As PushButtonData
        bdimAcrossWalls = New PushButtonData("truDimAcross",
                                                        "Dim Across Walls",
                                                        FullPathName, arVer & "dimsCrossingWalls"
            )
        AssIcon(bdimAcrossWalls, "dim", "Dimension all parallel walls between two points")

        Dim bdimAlongWalls As PushButtonData
        bdimAlongWalls = New PushButtonData("truDimAlong",
                                                        "Dim Along Walls",
                                                        FullPathName, arVer & "dimsAlongWall"
            )
        AssIcon(bdimAlongWalls, "multidim", "Dimension openings and crossing walls along a series of parallel Walls")

        Dim bdimComb As PushButtonData
        bdimComb = New PushButtonData("dimComb",
                                                 "Combine Dimensions",
                                                 FullPathName, arVer & "dimsCombine"
            )
        AssIcon(bdimComb, "combinedim", "Combine two or more dimensions in a Dimension Series")

        Dim bdimJomb As PushButtonData
        bdimJomb = New PushButtonData("dimJomb",
                            "Join Dimensions",
                            FullPathName, arVer & "dimsJoin"
            )
        AssIcon(bdimJomb, "joindim", "Join two dimensions into a single Dimension Series")

        Dim bdimOffset As PushButtonData
        bdimOffset = New PushButtonData("truDimOffSet",
                                                        "Dimension Text Offset",
                                                        FullPathName, arVer & "dimTextFit"
            )
        AssIcon(bdimOffset, "dimoffset", "Offset tight dimension text")

        Dim bdimSet As PushButtonData
        bdimSet = New PushButtonData("truDimSet",
                                                "Dim Settings",
                                                FullPathName, arVer & "dimSettings"
            )
        AssIcon(bdimSet, "multidimsettings", "Dimension Settings for the Dimension Across and Along commands")

        Dim objectImportExport3 As PushButtonData
        tt = "Import / Export Object Styles"
        objectImportExport3 = New PushButtonData("mimCatL3",
                                                 "Category Import/Export",
                                                 FullPathName, arVer & "objectStyles"
            )
        AssIcon(objectImportExport3, "impobjstyles", tt)

        Dim objectImportExport18 As PushButtonData
        tt = "Import / Export Colour Fill Schemes"
        objectImportExport18 = New PushButtonData("mimColFillL3",
                                                 "Colour Fill Schemes",
                                                 FullPathName, arVer & "colourFillSchemes"
            )
        AssIcon(objectImportExport18, "impobjstyles", tt)

        Dim MaterialImportExport3 As New PushButtonData("mimB3L3",
                                                        "Material Import/Export",
                                                        FullPathName, arVer & "MatImportExport")

        AssIcon(MaterialImportExport3, "ArMaterials-Imp", "Import / Export Materials")

        Dim btLineImportExport3 As PushButtonData
        btLineImportExport3 = New PushButtonData("milB4L3",
                                                 "Line Patterns Import/Export",
                                                 FullPathName, arVer & "LinesImport"
            )
        AssIcon(btLineImportExport3, "LinesImport", "Import / Export Line Patterns")
        Dim btFillImportExport3 As PushButtonData
        btFillImportExport3 = New PushButtonData("milB4aL3",
                                                 "Fillpattern Import/Export",
                                                 FullPathName, arVer & "FillPatternsImport"
            )
        AssIcon(btFillImportExport3, "fillImport", "Import / Export Fill Patterns")
        Dim cbImportWallStyles As New PushButtonData("miwB2L3",
                "Walls Import/Export",
                FullPathName,
                arVer & "WallImport")
        AssIcon(cbImportWallStyles, "ArWallsImport", "Import / Export Walls")

        Dim DBImportRooms As New PushButtonData("BImportRL3",
                                                "Rooms Import/Export",
                                                FullPathName,
                                                arVer & "AddRooms")

        AssIcon(DBImportRooms, "importrooms", "Import/Export Rooms")
        Dim btDBImportSheets As New PushButtonData("BImportSL3",
                                                        "Sheets Import/Export",
                                                        FullPathName,
                                                        arVer & "AddSheets")
        AssIcon(btDBImportSheets, "importSheets", "Import/Export Sheets")
        Dim btDBImportViews As New PushButtonData("BImportVL3",
                                                        "Views Import/Export",
                                                        FullPathName,
                                                        arVer & "AddViews")
        AssIcon(btDBImportViews, "importviews", "Import/Export Views")
        Dim btDBImportWS As New PushButtonData("BImportWL3",
                                               "Worksets Import/Export",
                                               FullPathName,
                                               arVer & "AddWorksets")

        AssIcon(btDBImportWS, "workset", "Import/Export Worksets")

        Dim btGenericExport As New PushButtonData("BImportAL3",
                                                  "Anything Import/Export",
                                                  FullPathName, arVer & "ImportExportAnything"
            )
        AssIcon(btGenericExport, "importanything", "Import/Export Anything")
        Dim btFormattedExport As New PushButtonData("BImportFL3",
                                                    "Formatted Import/Export",
                                                    FullPathName, arVer & "ImportExportFormatted"
            )
        AssIcon(btFormattedExport, "importanything", "Import/Export Formatted. Create a highly formatted Excel export")

        Dim btRoomData As PushButtonData
        btRoomData = New PushButtonData("BRoomDataL3",
                                                  "Room Data and Views",
                                                 FullPathName, arVer & "roomData")
        AssIcon(btRoomData, "processfiles", "Create room views and sheets as well as room data sheets")
        Dim btAreaCrop = New PushButtonData("BAreaCropL3",
                                                  "Area Crop",
                                                 FullPathName, arVer & "areaCrops")
        AssIcon(btAreaCrop, "processfiles", "Create dependent plans using areas to define crop")
        Dim btScopeBoxViews As New PushButtonData("BScopeBoxViewsL3",
                                                  "ScopeBox Views",
                                                 FullPathName, arVer & "zoneViews")
        AssIcon(btScopeBoxViews, "processfiles", "Create views based on project scope boxes and levels")

        Dim btDDAextraFams As New PushButtonData("BExtraFam",
                                                 "Ghost Families",
                                                 FullPathName, arVer & "extraFams")

        AssIcon(btDDAextraFams, "ghostfam", "Assign 'Ghost Families' to rooms in a project to reduce actual family placement")
        Dim btIESettingL3 As PushButtonData
        btIESettingL3 = New PushButtonData("BIESettingL3", "Import Export Settings",
                                           FullPathName, arVer & "importExportSettings")

        ' Its tooltip becomes "Imp Exp Settings (Ldr)", because BIESettingL3 contains L3 and the
        ' text holds no tag yet.
        AssIcon(btIESettingL3, "importanything", "Imp Exp Settings")
        Dim expSched1 As New PushButtonData("BExportSchedL1",
                                            "Export Schedules",
                                            FullPathName,
                                            arVer & "scheduleExport")

        AssIcon(expSched1, "exportsched", "Export Schedules to text or Excel files")
        Dim splitSched1 As New PushButtonData("BSchedSplitL1",
                                            "Split Schedules",
                                            FullPathName,
                                            arVer & "schedulesplit")

        AssIcon(splitSched1, "exportsched", "Split Schedules for Multi Page")

        Dim btImportExcel As PushButtonData
        btImportExcel = New PushButtonData("mimDrawExcelL3",
                                              "Import Excel Sheet",
                                              FullPathName, arVer & "drawExcel"
            )
        AssIcon(btImportExcel, "impobjstyles", "Import Excel sheet")
        Dim btImportProcfiles As New PushButtonData("BProcfilesL4",
                                                        "Head of the Family",
                                                        FullPathName,
                                                        arVer & "ProcessFiles")
        AssIcon(btImportProcfiles, "processfiles", "Batch process family file parameters, materials, preview icon, etc.")

        Dim btFileChange As New PushButtonData("BFileCaseL3",
                                               "Change File Names",
                                               FullPathName, arVer & "FileCase")
        AssIcon(btFileChange, "changecase", "Files: Change the case or modify the names of files on disk")

        Dim btrefTextbat As PushButtonData
        btrefTextbat = New PushButtonData("BRepCaseL3",
                                               "Replace Text",
                                               FullPathName, arVer & "batchText"
            )
        AssIcon(btrefTextbat, "reptext", "Replace text in a project")

        Dim toPDFPrint As New PushButtonData("mfppB5",
                                    "Named Print PDF",
                                    FullPathName, arVer & "ViewPrinter"
            )
        AssIcon(toPDFPrint, "printpdf", "Print mulitple views to name formatted PDF")

        Dim toCSVimpExp As New PushButtonData("mfImpExp",
                                              "Named Export to File",
                                              FullPathName, arVer & "ImportExport"
            )
        AssIcon(toCSVimpExp, "ExportFile", "Export multiple views to various file types")

        Dim bbtyIef0 As PushButtonData
        bbtyIef0 = New PushButtonData("mfFamLoadL3",
                                      "Reload/Save Families",
                                      FullPathName, arVer & "FamilyReloader"
            )
        AssIcon(bbtyIef0, "reloadfam", "Reload/Save/Synchronise families to/from disk")

        Dim bbtyIef0L3 As PushButtonData
        bbtyIef0L3 = New PushButtonData("mfFamReLoadL3",
                                      "Batch Reload Families",
                                      FullPathName, arVer & "reloadFamiliesClass"
            )
        AssIcon(bbtyIef0L3, "reloadfam", "Batch Reload families from disk")

        Dim btListChgLayers As New PushButtonData("miB1L3",
              "Manage Imports",
              FullPathName,
              arVer & "modalListImportsForm")
        AssIcon(btListChgLayers, "imports", "Manage imported files (DWG, Sat, etc.) within the project")

        Dim btGridsLevs As New PushButtonData("pbGrids",
                                                   "Grid/Level Manager",
                                                   FullPathName,
                                                   arVer & "gridsAndLevels")

        AssIcon(btGridsLevs, "grid", "Grids and Levels Manager")

        Dim btupdtRef As New PushButtonData("miUpdRefL3",
                                                "Update File References",
                                                FullPathName,
                                                arVer & "updateReferences")

        AssIcon(btupdtRef, "imports", "Reload Revit and DWG links from a new location")

        Dim btforeBack As New PushButtonData("miFBL3",
                                            "Order Imports",
                                            FullPathName,
                                            arVer & "foreback")

        AssIcon(btforeBack, "imports", "Foreground / Background all Imports in View or Project")

        Dim btVersion As New PushButtonData("miRFVL3",
        "File Version/Updater",
                                              FullPathName,
                                              arVer & "revitFileVersion")

        AssIcon(btVersion, "filescanner", "Scan File Version or Update Revit Files on disk")

        Dim btNWCexport As New PushButtonData("miNWCEL3",
                                               "NWC Export",
                                               FullPathName,
                                               arVer & "NWCExport")

        AssIcon(btNWCexport, "imports", "Export NWC file")

        Dim bbtyIefM25 As PushButtonData
        bbtyIefM25 = New PushButtonData("ParAssL1",
                                      "Associate Parameters",
                                      FullPathName, arVer & "ParametersMapper"
            )
        AssIcon(bbtyIefM25, "parLink", "Associate nested Family Parameters")

        Dim bbtyIefM27 As PushButtonData
        bbtyIefM27 = New PushButtonData("ParRenL4",
                                        "Parameter Manager",
                                        FullPathName, arVer & "parameterRenamer"
            )
        AssIcon(bbtyIefM27, "parLink", "Manage parameters in your project. List project and family parameters. Embed parameters in families. Export parameters")

        Dim btSphare As New PushButtonData("BUpdateSPL4",
                                           "Sync Shared Parameters",
                                                   FullPathName,
                                                   arVer & "renameSharedPar")
        AssIcon(btSphare, "parLink", "Sync Shared Parameter Names with Shared Parameter File")

        Dim bbtyIefM29 As PushButtonData
        bbtyIefM29 = New PushButtonData("ParKeyL3",
                                      "Key Parameter Cloner",
                                      FullPathName, arVer & "keyParamMapper"
            )
        AssIcon(bbtyIefM29, "parLink", "Clone Key Parameters to families to allow scheduling")

        Dim bbtyIefC30 As PushButtonData
        bbtyIefC30 = New PushButtonData("FamCat",
                                      "Family Types Catalog",
                                      FullPathName, arVer & "catalogFile"
            )
        AssIcon(bbtyIefC30, "famcattypes", "Create a Family Types Catalog for the current family")

        Dim btTestNWC As PushButtonData
        btTestNWC = New PushButtonData("BTestNWCL3",
                                        "NavisWorks Review",
                                        FullPathName, arVer & "nwcReview"
            )
        AssIcon(btTestNWC, "nwcReview", "Identify, Create Views, and Sheets, of items listed in a NavisWorks HTML Clash report")

        Dim bbtyOut31 As PushButtonData
        bbtyOut31 = New PushButtonData("BOutofHoursL3",
                                        "OutofHours",
                                        FullPathName, arVer & "outofhours"
            )
        AssIcon(bbtyOut31, "clock", "Create scripts to process files 'Out of hours'. Export, Audit, Backup, Compress, Update Families and Parameters, etc.")

        Dim btcrcheckout As PushButtonData
        btcrcheckout = New PushButtonData("BOpenSharedL2",
                                        "Workset File Open",
                                        FullPathName, arVer & "sharedFileOpen"
            )
        AssIcon(btcrcheckout, "Worksets", "Open a selection of worksets using 'master' sets")

        Dim btKeyNoteL1 As New PushButtonData("mKeyNoteL1",
                                           "Keynote Finder",
                                                   FullPathName,
                                                   arVer & "keynote")

        AssIcon(btKeyNoteL1, "keynote", "Find keynotes quickly and easily in your keynote document")

        Dim btDelUnusedItems As PushButtonData
        btDelUnusedItems = New PushButtonData("mcpB1L3",
                                        "View Cleanup/ Revision Deleter",
                                        FullPathName, arVer & "cleanup"
            )
        AssIcon(btDelUnusedItems, "cleanup", "Delete Views / Sheets from project. Delete revision clouds")

        Dim btDelEmptyRefPlanes As PushButtonData
        btDelEmptyRefPlanes = New PushButtonData("mRefC1L3",
                                        "Reference Plane Cleanup",
                                        FullPathName, arVer & "refPlaneCleanup"
            )
        AssIcon(btDelEmptyRefPlanes, "cleanup", "Delete redundant reference planes")

        Dim btBadTextCleanup As PushButtonData
        btBadTextCleanup = New PushButtonData("mClTx1L3",
                                              "Text Cleanup",
                                              FullPathName, arVer & "cleanupBadText"
            )
        AssIcon(btBadTextCleanup, "cleanup", "Scan text for what should be a tagged item")

        Dim btDesOpts As New PushButtonData("mDesOptL3",
                                            "List Override Design Options",
                                            FullPathName,
                                            arVer & "modaldesoptsForm")

        AssIcon(btDesOpts, "DesOptions", "List and override design options in views")

        Dim btGroupUngroup As New PushButtonData("mGroupManL3",
                                           "Group Ungrouper",
                                                   FullPathName,
                                                   arVer & "groupCleanup")

        AssIcon(btGroupUngroup, "sheets", "Ungroup multiple groups. See how often they have been used")

        Dim btSaveGrps As New PushButtonData("mGrpsProcL3",
                                            "AR Save Groups",
                                            FullPathName, arVer & "grpsProc")

        AssIcon(btSaveGrps, "sheets", "Save Groups")

        Dim btDelNewORoldLev As New PushButtonData("mReloadGrpsProcL3",
                                                   "AR Reload Groups",
                                                   FullPathName, arVer & "reloadgrpsProc")
        AssIcon(btDelNewORoldLev, "sheets", "Reload Groups")

        Dim btDelLev As New PushButtonData("mDelLevelL3",
                                           "Level Deleter",
                                                FullPathName,
                                                arVer & "deleteLevel")

        AssIcon(btDelLev, "dellevel", "Delete an unwanted level without deleting the associated items")

        Dim btDBlink As PushButtonData
        Dim btDBlinkauto As PushButtonData
        ' btDBlink runs a command class from the external DB Link assembly found above, not from
        ' this one.
        If revitDBLinkPresent Then

            ' AssIcon still loads its images from this DLL's embedded resources, so the DB Link
            ' button shows this add-in's dblink icon even though it runs code from the other
            ' assembly.
            btDBlink = New PushButtonData("mDBLinkL1",
                                          "DBLink",
                                          revitDBLinkPath,
                                          "Revit.Addon.RevitDBLink.CS.Command")
            AssIcon(btDBlink, "dblink", "DBLink")


            btDBlinkauto = New PushButtonData("mDBLinkAL1",
                                              "DB-Link Auto",
                                              FullPathName,
                                              arVer & "dblinkAuto")

            AssIcon(btDBlinkauto, "dblink", "DB-Link Auto")
        End If
        Dim bbtyIefKw3 As New PushButtonData("mHlthChkL3",
            "Health Check",
            FullPathName,
            arVer & "healthCheck"
        )

        AssIcon(bbtyIefKw3, "health", "Check the health of your project")

        Dim bbtyIefKw3a As New PushButtonData("mMultiHlthChkL3",
           "Multi Health Check",
           FullPathName,
           arVer & "healthCheckMulti"
        )

        AssIcon(bbtyIefKw3a, "health", "Check the health of multiple projects")


        Dim bbtyIefKw3b As New PushButtonData("mHlthChkSL3",
           "Health Check Settings",
           FullPathName,
           arVer & "healthCheckSettings"
        )

        AssIcon(bbtyIefKw3b, "health", "Change the settings used for Health Check")


        Dim bbtyIefKw4 As New PushButtonData("mCheckPerfL3",
            "Check Performance",
            FullPathName,
            arVer & "checkperformance"
        )

        AssIcon(bbtyIefKw4, "health", "Identify performance issues in your model")

        Dim bbtyIefKw5 As New PushButtonData("mAutoPrgL3",
            "Auto Purge",
            FullPathName,
            arVer & "autopurge"
        )

        AssIcon(bbtyIefKw5, "purgeall", "Auto Purge your document")

        Dim bbtyIefKw7 As New PushButtonData("mFindFar",
            "Find Distant Objects",
            FullPathName,
            arVer & "findfarobjects"
        )

        AssIcon(bbtyIefKw7, "purgeall", "Find far off objects")

        Dim fampar_rev As PushButtonData
        fampar_rev = New PushButtonData("miParamsL2",
                                                  "Revision Monitor",
                                                 FullPathName, arVer & "revisionMonitor"
            )

        AssIcon(fampar_rev, "revMonitor", "Enable revision monitoring")

        Dim fampar_revremove As PushButtonData
        fampar_revremove = New PushButtonData("miRevRemoveL2",
                                                  "Remove Rev Marker",
                                                 FullPathName, arVer & "RemoveRevisionMarker"
            )

        AssIcon(fampar_revremove, "revRemove", "Remove an item from showing as revised (by ZentaDex)")

        Dim btProtect As PushButtonData
        btProtect = New PushButtonData("miProtectL2",
                                          "Deletion Protect",
                                          FullPathName, arVer & "deleteProtect"
            )
        AssIcon(btProtect, "lock", "Protect elements from accidental deletion")


        Dim btChangeProtect As PushButtonData
        btChangeProtect = New PushButtonData("miChangeProtectL2",
                                          "Change Protect",
                                          FullPathName, arVer & "changeProtect"
            )
        AssIcon(btChangeProtect, "lock", "Protect elements from being changed")

        Dim bbtyA57 As PushButtonData
        bbtyA57 = New PushButtonData("BHelpL0",
                                      "Help ZentaDex",
                                      FullPathName, arVer & "Help"
            )
        AssIcon(bbtyA57, "zentadex", "Provide Help on ZentaDex - 'A'lan 'R'owe Utils")

        Dim btLicense_ As PushButtonData
        btLicense_ = New PushButtonData("BLicenseL0",
                                            "Register Software",
                                            FullPathName, arVer & "Register"
            )
        AssIcon(btLicense_, "lock", "Register ZentaDex")

        Dim btChkVer_ As PushButtonData
        btChkVer_ = New PushButtonData("BchkVerL0",
                                           "Check for Updates",
                                           FullPathName, arVer & "checkZentaDexVersion"
            )
        AssIcon(btChkVer_, "arUpdate", "Check for Updates to ZentaDex")

        Dim btTTRet_ As PushButtonData
        btTTRet_ = New PushButtonData("BttAnalyseL0",
                                           "Time Tracker Analyse",
                                           FullPathName, arVer & "startAnalyse"
            )
        AssIcon(btTTRet_, "timetracker", "Analyse Time Tracker data")

        Dim btParDel_ As PushButtonData
        btParDel_ = New PushButtonData("ParDelL0",
                                          "ZentaDex Parameter Deleter",
                                          FullPathName, arVer & "parDeleter"
            )
        AssIcon(btParDel_, "parLink", "Delete ZentaDex project Parameters")

        Dim btwsAbout As PushButtonData
        btwsAbout = New PushButtonData("wsAbout",
                                          "Element Owner Info",
                                          FullPathName, arVer & "wsOwnedBy"
            )
        AssIcon(btwsAbout, "Find", "Workset Element Owner Info")

        Dim btTest_ As PushButtonData
        btTest_ = New PushButtonData("BTestL0",
                                           "ModelessID",
                                           FullPathName, arVer & "modelessID"
            )
        AssIcon(btTest_, "about", "ModelessID")

        Dim btShortCuts_ As PushButtonData
        btShortCuts_ = New PushButtonData("BShortCut",
                                           "ShortCuts",
                                           FullPathName, arVer & "shortCuts"
            )
        AssIcon(btShortCuts_, "shortcuts", "Manage Revit Short Cuts")

        Dim btMenuControl As PushButtonData
        btMenuControl = New PushButtonData("BMenuControl",
                                           "Menu Control",
                                           FullPathName, arVer & "menuControl"
            )
        AssIcon(btMenuControl, "shortcuts", "Hide ZentaDex Menu Items")

        Dim btFormsReset_ As PushButtonData
        btFormsReset_ = New PushButtonData("BForemReset",
                                           "Dialog Reset",
                                           FullPathName, arVer & "formsReset"
            )
        AssIcon(btFormsReset_, "sheets", "Reset dialog boxes to their default locations and settings")

        Dim btShowUps_ As PushButtonData
        btShowUps_ = New PushButtonData("BUpdaters",
                                           "Active Updaters",
                                           FullPathName, arVer & "showtriggersupdaters"
            )
        AssIcon(btShowUps_, "about", "Show active updaters")

        Dim bbtyA6_ As PushButtonData
        bbtyA6_ = New PushButtonData("BOpenLogL0",
                                          "Open Log File",
                                          FullPathName, arVer & "openlogfile"
            )
        AssIcon(bbtyA6_, "openfile", "Open Log File")

        Dim bbtyA2_ As PushButtonData
        bbtyA2_ = New PushButtonData("BAboutL0",
                                          "About ZentaDex",
                                          FullPathName, arVer & "about"
            )
        AssIcon(bbtyA2_, "about", "About ZentaDex and Network license management")

        Dim btPickAPnt As PushButtonData
        btPickAPnt = New PushButtonData("BPickPnt",
                                          "Pick a point",
                                          FullPathName, arVer & "pickapointclass"
            )
        AssIcon(btPickAPnt, "Find", "Pick a point")


        ' i walks the rows of ribpans in panel-id order. Each panel block below is preceded by
        ' exactly one increment, so its row matches the panel it fills.
        Dim i As Integer = 0
        ' Reused for every button added below, so Enabled can be set on the live ribbon item right
        ' after AddPushButton. It always refers to the button added most recently.
        Dim sB1pushbutton As PushButton
        ' The reduced set reuses the button data built above, with no level checks on any of these
        ' buttons.
        If (authlevel = 6) Or (isMelrolin And authlevel = 10) Then
            ' These ten items go onto ribpan0 directly, not inside a split button. The only split
            ' button on the reduced tab is therefore Help's, and getsetCurrentZentaDexMenus finds
            ' nothing else to save there.
            ribpan0.AddItem(btGenericExport)
            ribpan0.AddItem(bty0)
            ribpan0.AddItem(btDstNumAll)
            ribpan0.AddItem(bfloor)
            ribpan0.AddItem(btDimWorksets1)
            ribpan0.AddItem(btDelEmptyRefPlanes)
            ribpan0.AddItem(btDelUnusedItems)
            ribpan0.AddItem(btVImportTemp0)
            ribpan0.AddItem(bVship1g)
            ribpan0.AddItem(bPar4)

        Else

            ' Enabled state follows an explicit authlevel threshold per button, from 1 to 4. The
            ' L0 to L4 in button names only sets the tooltip suffix and does not affect access.
            If ribpans(i, 0) Then

                ' The split button's own id "sB1" is not what gets saved. The menu state methods
                ' store the internal name of whichever push button it currently shows.
                Dim sB1 As New SplitButtonData("sB1", "Find")
                ' AddItem returns the created ribbon item, which is narrowed here to the split
                ' button it was given.
                Dim aB1 As SplitButton = ribpan0.AddItem(sB1)
                If ribpans(i, 1) Then

                    ' AddPushButton returns the created ribbon button, so Enabled is changed on
                    ' that item. Changing the PushButtonData afterwards would not reach it.
                    sB1pushbutton = aB1.AddPushButton(btyF1)
                    ' Thresholds compare with <, so a level passes every threshold up to itself.
                    ' Level 3 enables buttons needing 1, 2 or 3 but not those needing 4, and -2
                    ' disables them all.
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 2) Then

                    sB1pushbutton = aB1.AddPushButton(btyF10)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then

                    sB1pushbutton = aB1.AddPushButton(btyOD1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then

                    sB1pushbutton = aB1.AddPushButton(btyFY1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 5) Then

                    sB1pushbutton = aB1.AddPushButton(bty0)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
            End If

            i += 1
            ''Views
            If ribpans(i, 0) Then

                Dim sB2 As New SplitButtonData("sb2", "View")
                Dim aB2 As SplitButton = ribpan1.AddItem(sB2)

                If authlevel < 1 Then
                    sB1pushbutton.Enabled = False
                End If


                If ribpans(i, 1) Then

                    sB1pushbutton = aB2.AddPushButton(bty3)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 1) Then

                    sB1pushbutton = aB2.AddPushButton(bty3b)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 2) Then

                    sB1pushbutton = aB2.AddPushButton(bty1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then

                    sB1pushbutton = aB2.AddPushButton(bty2)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then

                    sB1pushbutton = aB2.AddPushButton(btViCop)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 5) Then

                    sB1pushbutton = aB2.AddPushButton(bty2b)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 6) Then

                    sB1pushbutton = aB2.AddPushButton(bty2c)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 7) Then

                    sB1pushbutton = aB2.AddPushButton(btVigoto1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Thresholds vary inside one split button, so a level 1 or 2 user sees this Sheet
                ' Viewport Manager item greyed among enabled neighbours.
                If ribpans(i, 8) Then
                    sB1pushbutton = aB2.AddPushButton(bVship1g)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 9) Then
                    sB1pushbutton = aB2.AddPushButton(bVshipcpRev1)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 10) Then

                    sB1pushbutton = aB2.AddPushButton(bPar4)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 11) Then
                    sB1pushbutton = aB2.AddPushButton(bPar4b)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 12) Then

                    sB1pushbutton = aB2.AddPushButton(btDimElev1b)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 13) Then
                    sB1pushbutton = aB2.AddPushButton(btVImportTemp0)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 14) Then
                    sB1pushbutton = aB2.AddPushButton(btVImportTemp1)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 16) Then
                    sB1pushbutton = aB2.AddPushButton(btDimElev3c)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 17) Then
                    sB1pushbutton = aB2.AddPushButton(btLeveliso)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 18) Then
                    sB1pushbutton = aB2.AddPushButton(btDimWorksets1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 19) Then
                    sB1pushbutton = aB2.AddPushButton(btOverridden)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 20) Then
                    sB1pushbutton = aB2.AddPushButton(btCopMonEl)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 21) Then
                    sB1pushbutton = aB2.AddPushButton(btDimParView)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 22) Then
                    sB1pushbutton = aB2.AddPushButton(btVplabels)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 23) Then
                    sB1pushbutton = aB2.AddPushButton(btInplaceFams)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 24) Then
                    sB1pushbutton = aB2.AddPushButton(btDispl3d)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 25) Then
                    sB1pushbutton = aB2.AddPushButton(btViDupDet0)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 26) Then
                    sB1pushbutton = aB2.AddPushButton(btVidupcrop)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 27) Then
                    sB1pushbutton = aB2.AddPushButton(bVpCbOutl2)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                ' Items added after AddSlideOut go into the panel's slide-out, so this settings
                ' button appears both inside the split button and in the slide-out.
                ribpan1.AddSlideOut()
                If ribpans(i, 4) Then
                    sB1pushbutton = ribpan1.AddItem(btViCop)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

            End If

            i += 1
            ''Visibility Set 0
            If ribpans(i, 0) Then

                Dim sB2p As New SplitButtonData("sb3v", "Visibility")
                Dim aB2p As SplitButton = ribpan2.AddItem(sB2p)

                ' Slot 1 gates Setup Visibility and slot n plus 2 gates visibility set n, so slot
                ' 5 controls btVis3 and slot 11 controls btVis9.
                If ribpans(i, 1) Then
                    sB1pushbutton = aB2p.AddPushButton(btSetupvis)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis0)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If


                If ribpans(i, 3) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis2)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 5) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis3)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis4)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 7) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis5)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 8) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis6)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 9) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis7)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 10) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis8)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 11) Then
                    sB1pushbutton = aB2p.AddPushButton(btVis9)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
            End If
            i += 1
            ''Notes

            If ribpans(i, 0) Then
                ' The panel is titled Create, but its split button is labelled Notes.
                ' setZentaDexMenuItem matches panels by the title given to CreateRibbonPanel.
                Dim sB2a As New SplitButtonData("sb3", "Notes")
                Dim ab2a As SplitButton = ribpan3.AddItem(sB2a)

                If ribpans(i, 1) Then
                    sB1pushbutton = ab2a.AddPushButton(btTextCase)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 2) Then
                    sB1pushbutton = ab2a.AddPushButton(btWallPaint0)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then
                    sB1pushbutton = ab2a.AddPushButton(btWallPaint1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = ab2a.AddPushButton(bwf)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 5) Then
                    sB1pushbutton = ab2a.AddPushButton(btAssignBases2)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 6) Then
                    sB1pushbutton = ab2a.AddPushButton(btWallPaint2)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 7) Then
                    sB1pushbutton = ab2a.AddPushButton(btWallLeg)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 8) Then
                    sB1pushbutton = ab2a.AddPushButton(btDimMatNote)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 9) Then
                    sB1pushbutton = ab2a.AddPushButton(btDimDoors1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 10) Then
                    sB1pushbutton = ab2a.AddPushButton(btDimWinOr)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 11) Then
                    sB1pushbutton = ab2a.AddPushButton(btDimDoors2)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 12) Then
                    sB1pushbutton = ab2a.AddPushButton(bdimsp)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 13) Then
                    sB1pushbutton = ab2a.AddPushButton(btParWal0)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 14) Then
                    sB1pushbutton = ab2a.AddPushButton(tocp)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 15) Then
                    sB1pushbutton = ab2a.AddPushButton(btDimAlongCrosWalls)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 16) Then
                    sB1pushbutton = ab2a.AddPushButton(bmass)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 17) Then
                    sB1pushbutton = ab2a.AddPushButton(bfloor)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If

                End If
                If ribpans(i, 18) Then
                    sB1pushbutton = ab2a.AddPushButton(bmassArea)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If

                End If
                If ribpans(i, 19) Then
                    sB1pushbutton = ab2a.AddPushButton(bmisccats)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 20) Then
                    sB1pushbutton = ab2a.AddPushButton(bSite)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
            End If

            i += 1
            ''Renum Set 0
            If ribpans(i, 0) Then

                ' sB2p and aB2p are declared inside each If block, so each panel reuses the names
                ' with a fresh, block-scoped variable.
                Dim sB2p As New SplitButtonData("sb3a", "Renumber")
                Dim aB2p As SplitButton = ribpan4.AddItem(sB2p)

                If ribpans(i, 1) Then
                    sB1pushbutton = aB2p.AddPushButton(btRenumRm)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(btBatRenumRm)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then
                    sB1pushbutton = aB2p.AddPushButton(btRenumElevs)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btDrNos)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                ' Renumber Windows needs level 3, while the room and door renumbering beside it
                ' needs only 1.
                If ribpans(i, 5) Then
                    sB1pushbutton = aB2p.AddPushButton(btWinNos)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(btDstNumAll)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 7) Then
                    sB1pushbutton = aB2p.AddPushButton(btBatRenumAll)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 8) Then
                    sB1pushbutton = aB2p.AddPushButton(brmsize)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 9) Then
                    sB1pushbutton = aB2p.AddPushButton(brmheight)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If


                If ribpans(i, 10) Then
                    sB1pushbutton = aB2p.AddPushButton(bdimAcrossWalls)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 11) Then
                    sB1pushbutton = aB2p.AddPushButton(bdimAlongWalls)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 12) Then
                    sB1pushbutton = aB2p.AddPushButton(bdimComb)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 13) Then
                    sB1pushbutton = aB2p.AddPushButton(bdimJomb)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 14) Then
                    sB1pushbutton = aB2p.AddPushButton(bdimOffset)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 15) Then
                    sB1pushbutton = aB2p.AddPushButton(bdimSet)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                ' As with the Views panel, Dim Settings appears both in the split button and in
                ' the slide-out.
                ribpan4.AddSlideOut()
                If ribpans(i, 15) Then
                    sB1pushbutton = ribpan4.AddItem(bdimSet)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
            End If

            i += 1
            ''Import Set 0
            If ribpans(i, 0) Then

                Dim sB2p As New SplitButtonData("sb4", "Import")
                Dim aB2p As SplitButton = ribpan5.AddItem(sB2p)


                If ribpans(i, 1) Then
                    sB1pushbutton = aB2p.AddPushButton(objectImportExport3)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(objectImportExport18)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Material Import/Export shares slot 2 with Colour Fill Schemes.
                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(MaterialImportExport3)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then
                    sB1pushbutton = aB2p.AddPushButton(btLineImportExport3)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btFillImportExport3)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 5) Then
                    sB1pushbutton = aB2p.AddPushButton(cbImportWallStyles)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(DBImportRooms)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 7) Then
                    sB1pushbutton = aB2p.AddPushButton(btDBImportSheets)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 8) Then
                    sB1pushbutton = aB2p.AddPushButton(btDBImportViews)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 9) Then
                    sB1pushbutton = aB2p.AddPushButton(btDBImportWS)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 10) Then
                    sB1pushbutton = aB2p.AddPushButton(btGenericExport)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 11) Then
                    sB1pushbutton = aB2p.AddPushButton(btFormattedExport)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                ' Debug-only button, shown when debugAr was set by the install path or by
                ' debug.ini.
                If debugAr Then
                    ' It shares slot 11 with Formatted Import/Export, so switching that slot off
                    ' removes both buttons when debugging.
                    If ribpans(i, 11) Then
                        sB1pushbutton = aB2p.AddPushButton(btIESettingL3)
                        If authlevel < 3 Then
                            sB1pushbutton.Enabled = False
                        End If
                    End If
                End If
                If ribpans(i, 12) Then
                    sB1pushbutton = aB2p.AddPushButton(btRoomData)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                ' Area Crop shares slot 12 with Room Data and Views.
                If ribpans(i, 12) Then
                    sB1pushbutton = aB2p.AddPushButton(btAreaCrop)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 13) Then
                    sB1pushbutton = aB2p.AddPushButton(btScopeBoxViews)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 14) Then
                    sB1pushbutton = aB2p.AddPushButton(btDDAextraFams)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 15) Then
                    sB1pushbutton = aB2p.AddPushButton(expSched1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Split Schedules shares slot 16 with Import Excel Sheet but is added only in
                ' debug mode.
                If debugAr Then
                    If ribpans(i, 16) Then
                        sB1pushbutton = aB2p.AddPushButton(splitSched1)
                        If authlevel < 1 Then
                            sB1pushbutton.Enabled = False
                        End If
                    End If
                End If


                If ribpans(i, 16) Then
                    sB1pushbutton = aB2p.AddPushButton(btImportExcel)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

            End If

            i += 1
            ''Files Set 0
            If ribpans(i, 0) Then

                Dim sB2p As New SplitButtonData("sb5", "Files")
                Dim aB2p As SplitButton = ribpan6.AddItem(sB2p)


                ' Head of the Family needs level 4, the highest threshold any button here uses.
                If ribpans(i, 1) Then
                    sB1pushbutton = aB2p.AddPushButton(btImportProcfiles)
                    If authlevel < 4 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIef0)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIef0L3)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefM25)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 5) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefM27)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Sync Shared Parameters shares slot 5 with Parameter Manager but needs level 4
                ' rather than 3.
                If ribpans(i, 5) Then
                    sB1pushbutton = aB2p.AddPushButton(btSphare)
                    If authlevel < 4 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefM29)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 7) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefC30)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If

                End If

                If ribpans(i, 8) Then
                    sB1pushbutton = aB2p.AddPushButton(btGridsLevs)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 9) Then
                    sB1pushbutton = aB2p.AddPushButton(btListChgLayers)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 10) Then
                    sB1pushbutton = aB2p.AddPushButton(btupdtRef)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 11) Then
                    sB1pushbutton = aB2p.AddPushButton(btforeBack)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 12) Then
                    sB1pushbutton = aB2p.AddPushButton(toPDFPrint)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 13) Then
                    sB1pushbutton = aB2p.AddPushButton(toCSVimpExp)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 14) Then
                    sB1pushbutton = aB2p.AddPushButton(btVersion)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 15) Then
                    sB1pushbutton = aB2p.AddPushButton(btTestNWC)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 16) Then
                    sB1pushbutton = aB2p.AddPushButton(btFileChange)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 17) Then
                    sB1pushbutton = aB2p.AddPushButton(btrefTextbat)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 18) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyOut31)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Workset File Open is gated at level 2, the same threshold the Monitor panel
                ' uses.
                If ribpans(i, 19) Then
                    sB1pushbutton = aB2p.AddPushButton(btcrcheckout)
                    If authlevel < 2 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 20) Then
                    sB1pushbutton = aB2p.AddPushButton(btKeyNoteL1)
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

            End If
            i += 1
            If ribpans(i, 0) Then

                ' The Utils panel's split button is labelled Cleanup. Slots 4 and 6 each gate
                ' several buttons in it.
                Dim sB2p As New SplitButtonData("sb6", "Cleanup")
                Dim aB2p As SplitButton = ribpan7.AddItem(sB2p)

                If ribpans(i, 1) Then
                    sB1pushbutton = aB2p.AddPushButton(btDelUnusedItems)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(btDelEmptyRefPlanes)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 3) Then
                    sB1pushbutton = aB2p.AddPushButton(btDesOpts)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btGroupUngroup)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btSaveGrps)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btDelNewORoldLev)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 5) Then
                    sB1pushbutton = aB2p.AddPushButton(btDelLev)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Slot 6 gates Check Performance, Auto Purge and Health Check here, and Health
                ' Check Settings in the slide-out after this block, four buttons in all.
                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefKw4)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefKw5)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 6) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefKw3)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                ' Multi Health Check needs level 4, one more than the single-project Health Check
                ' beside it.
                If ribpans(i, 7) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefKw3a)
                    If authlevel < 4 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                ' btDBlink and btDBlinkauto are only constructed when the DB Link file was found,
                ' so this guard must enclose both.
                If revitDBLinkPresent Then
                    If ribpans(i, 8) Then
                        sB1pushbutton = aB2p.AddPushButton(btDBlink)
                        If authlevel < 1 Then
                            sB1pushbutton.Enabled = False
                        End If
                    End If
                    If ribpans(i, 9) Then
                        sB1pushbutton = aB2p.AddPushButton(btDBlinkauto)
                        If authlevel < 1 Then
                            sB1pushbutton.Enabled = False
                        End If
                    End If
                End If
                If ribpans(i, 10) Then
                    sB1pushbutton = aB2p.AddPushButton(bbtyIefKw7)
                    If authlevel < 3 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If


            End If
            ' This slide-out and its Health Check Settings button are added outside the ribpans(i,
            ' 0) test, so they depend only on slot 6 of the Utils row.
            ribpan7.AddSlideOut()
            ' i has not advanced yet, so this test still reads the Utils row; the increment for
            ' Monitor comes after it.
            If ribpans(i, 6) Then
                sB1pushbutton = ribpan7.AddItem(bbtyIefKw3b)
                If authlevel < 3 Then
                    sB1pushbutton.Enabled = False
                End If

            End If

            i += 1
            If ribpans(i, 0) Then

                Dim sB2p As New SplitButtonData("sb7", "Monitor")
                Dim aB2p As SplitButton = ribpan8.AddItem(sB2p)

                ' All four Monitor buttons need level 2.
                If ribpans(i, 1) Then
                    sB1pushbutton = aB2p.AddPushButton(fampar_rev)
                    If authlevel < 2 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 2) Then
                    sB1pushbutton = aB2p.AddPushButton(fampar_revremove)
                    If authlevel < 2 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If

                If ribpans(i, 3) Then
                    sB1pushbutton = aB2p.AddPushButton(btProtect)
                    If authlevel < 2 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
                If ribpans(i, 4) Then
                    sB1pushbutton = aB2p.AddPushButton(btChangeProtect)
                    If authlevel < 2 Then
                        sB1pushbutton.Enabled = False
                    End If
                End If
            End If
        End If

        ' In the reduced path i is still 0 here, so Help reads row 1 of ribpans. In the full path
        ' it reaches row 9. With every entry "1" the result is the same.
        i += 1
        If ribpans(i, 0) Then

            ' No Help button gets an Enabled change here, so Register Software and the rest are
            ' added enabled even at -2, which keeps registration reachable without a licence.
            Dim sB2p As New SplitButtonData("sb8", "Help")
            Dim aB2p As SplitButton = ribpan9.AddItem(sB2p)
            ' The line breaks split the label over three rows on the large button.
            If isMelrolin Then
                ' The Text is changed on the PushButtonData before it is added just below, so the
                ' ribbon item is built with the new label.
                bbtyA57.Text = "Help" & vbCrLf & "ZentaDex" & vbCrLf & "MelrolinVP"
            End If

            If ribpans(i, 1) Then
                aB2p.AddPushButton(bbtyA57)
            End If
            If ribpans(i, 2) Then
                aB2p.AddPushButton(btLicense_)
            End If
            If ribpans(i, 3) Then
                aB2p.AddPushButton(btChkVer_)
            End If
            If ribpans(i, 4) Then
                ' Hidden for level 6 only; level 10 in the reduced path keeps these buttons.
                If authlevel <> 6 Then
                    aB2p.AddPushButton(btTTRet_)
                End If
            End If
            If ribpans(i, 5) Then
                aB2p.AddPushButton(btFormsReset_)
            End If
            If ribpans(i, 6) Then
                If authlevel <> 6 Then
                    aB2p.AddPushButton(btShortCuts_)
                End If
            End If
            If ribpans(i, 7) Then
                aB2p.AddPushButton(btMenuControl)
            End If

            ' Slot 8 gates both Parameter Deleter and Active Updaters.
            If ribpans(i, 8) Then
                aB2p.AddPushButton(btParDel_)
            End If

            If ribpans(i, 8) Then
                aB2p.AddPushButton(btShowUps_)
            End If

            ' Slot 9 gates three buttons: Open Log File, Element Owner Info and About.
            If ribpans(i, 9) Then
                aB2p.AddPushButton(bbtyA6_)
            End If
            ' The About label is changed here, before its button is added at the last slot 9 test.
            If isMelrolin Then
                bbtyA2_.Text = "About ZentaDex-MelrolinVP"
            End If

            If ribpans(i, 9) Then
                aB2p.AddPushButton(btwsAbout)
            End If

            If ribpans(i, 9) Then
                aB2p.AddPushButton(bbtyA2_)
            End If
            ' Pick a point has no slot test, so debugAr alone decides whether it appears.
            If debugAr Then
                aB2p.AddPushButton(btPickAPnt)
            End If

            'user addins
            If File.Exists(arData & excelFileName("userAddins")) AndAlso authlevel <> 6 Then
                ' The file is read only when it exists in arData and authlevel is not 6. Level 10
                ' under isMelrolin still gets user buttons.
                Dim ua As String = arData & excelFileName("userAddins")
                Dim st As Long = 0
                Dim en As Long = 0
                Dim auto As Boolean = False
                Dim startH As Integer = -1
                Dim txt As String = ""
                Dim sing As Boolean = False
                Dim rp As RibbonPanel
                Dim firstRow As Integer
                Dim sB2p1 As SplitButtonData
                Dim aB2p1 As SplitButton
                Dim btTestuserl0 As PushButtonData
                Dim mc As Boolean = False
                ' ExcelRead returns the sheet as a two-dimensional array. st, en, auto, startH,
                ' txt, sing and mc are handed in for it to use, and only the returned array is
                ' read afterwards.
                userAddins = ExcelRead(ua, st, en, auto, startH, txt, sing, mc, False, False, "Select Sheet")
                firstRow = 1
                ' If row 1, column 0 reads "menu" in any case, then row 1, column 1 names a new
                ' panel and split button, and buttons start at row 2. Otherwise buttons join the
                ' Help split button from row 1. Reading this cell needs the sheet to yield at
                ' least two rows.
                If userAddins(1, 0).ToLower = "menu" Then
                    Try
                        ' The panel title comes straight from the spreadsheet cell, so the text in
                        ' row 1, column 1 appears on the tab.
                        rp = application.CreateRibbonPanel(zentadexTab, userAddins(1, 1))

                    Catch ex As Autodesk.Revit.Exceptions.InvalidOperationException
                        ' If the tab refuses the panel, it goes on the default add-ins tab, as
                        ' with the main panels.
                        rp = application.CreateRibbonPanel(userAddins(1, 1))
                    End Try
                    firstRow += 1
                    ' The split button id "sbUserL-20" is fixed, and only row 1 is tested for
                    ' "menu", so each spreadsheet yields at most one user panel.
                    sB2p1 = New SplitButtonData("sbUserL-20", userAddins(1, 1))
                    aB2p1 = rp.AddItem(sB2p1)
                Else
                    ' Reusing the Help split button appends the user buttons after the built-in
                    ' Help items.
                    rp = ribpan9
                    sB2p1 = sB2p
                    aB2p1 = aB2p
                End If

                ' Columns used are 1 for button text, 3 for the icon file and 4 for the tooltip.
                ' The command class is chosen by row number, e.g. row 3 runs
                ' "ZentaDex.userAddin3", so inserting or deleting a row changes which class each
                ' later button runs.
                For uaRow As Integer = firstRow To userAddins.GetUpperBound(0)
                    ' Names start with "pbtempL-20", which contains none of L2, L3, L4 or L0.
                    ' userAssIcon therefore always tags these tooltips "(Usr)" unless the tooltip
                    ' already holds it.
                    btTestuserl0 = New PushButtonData("pbtempL-20" & uaRow.ToString(),
                                                      userAddins(uaRow, 1),
                                                      FullPathName, arVer & "userAddin" & uaRow.ToString
)

                    ' Column 3 is passed as the icon file path and column 4 as the tooltip, both
                    ' read as text from the sheet.
                    userAssIcon(btTestuserl0, userAddins(uaRow, 3), userAddins(uaRow, 4))
                    sB1pushbutton = aB2p1.AddPushButton(btTestuserl0)
                    ' User buttons are disabled below level 1, like the basic tools.
                    If authlevel < 1 Then
                        sB1pushbutton.Enabled = False
                    End If
                Next

            End If

        End If

        ' Restoring the last chosen split-button item must come after every button exists, since
        ' it matches items by name.
        getsetCurrentZentaDexMenus(False)
        ' These final calls run on the finished ribbon, after the saved split-button choices have
        ' been restored.
        networkLicensing.enableZentaDexMenus()
        menuControl.setMenuVisibilitybyTextFile()

        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Saves or restores which item each split button on the tab currently shows, under keys
    ''' "Menu0", "Menu1" and so on in panel order. The counter advances once per panel, so two split
    ''' buttons on one panel share a key. The result is always False.
    ''' </summary>
    Public Shared Function getsetCurrentZentaDexMenus(Optional saveValues As Boolean = False) As Boolean
        Dim revitRibbonPanels As List(Of RibbonPanel)
        Try
            ' If the tab's panels cannot be read, nothing is saved or restored.
            revitRibbonPanels = MYactiveControlledUIApp.uiapp.GetRibbonPanels(zentadexTab)
        Catch ex As Exception
            Return False
        End Try
        ' Example: with panels Find, Views and Visibility the keys are Menu0, Menu1 and Menu2. A
        ' panel holding no split button still advances the counter, so keys follow panel position,
        ' and adding or removing a panel shifts every later key.
        Dim counte1B2 As Integer = 0
        ' Declared outside both loops, so during a restore it carries its last value from one
        ' split button to the next until getSetStrVar fills it again.
        Dim tmpmenuname As String
        For Each revitRibbonPanel In revitRibbonPanels
            For Each itemm In revitRibbonPanel.GetItems()
                Dim sB2 As SplitButton = TryCast(itemm, SplitButton)
                If sB2 IsNot Nothing Then
                    Dim tmpB1txt As String
                    If saveValues Then
                        ' The saved value is the internal PushButtonData name, e.g. "BMyFind".
                        ' Renaming that name loses the stored choice.
                        tmpB1txt = sB2.CurrentButton.Name()
                        ' Write mode stores the name under section "Menus" with this panel's key.
                        getSetStrVar("Menus", tmpB1txt, "Menu" & counte1B2.ToString, True)
                    Else
                        ' Read mode asks getSetStrVar for the same section and key, which fills
                        ' tmpmenuname.
                        getSetStrVar("Menus", tmpmenuname, "Menu" & counte1B2.ToString, False)
                        ' Every item is compared and the loop never exits early, so if two items
                        ' shared a name the later one would end up current.
                        For Each itemp In sB2.GetItems()
                            ' A stored name that matches no item leaves the split button showing
                            ' its current item.
                            If itemp.Name = tmpmenuname Then
                                ' Setting CurrentButton changes which item the split button shows
                                ' and runs when its face is clicked.
                                sB2.CurrentButton = itemp
                            End If
                        Next
                    End If


                End If

            Next

            counte1B2 += 1
        Next
    End Function


    ''' <summary>
    ''' The panel name is matched case-insensitively. The first split item on that panel whose name
    ''' matches, also case-insensitively, becomes current and True is returned. False is returned if
    ''' the tab cannot be read or nothing matches.
    ''' </summary>
    Public Shared Function setZentaDexMenuItem(ribbonPanel As String, item As String) As Boolean

        'This is a global, and does not discriminate between the Find and Find Views of the same path
        Dim revitRibbonPanels As List(Of RibbonPanel)
        Try
            revitRibbonPanels = MYactiveControlledUIApp.uiapp.GetRibbonPanels(zentadexTab)
        Catch ex As Exception
            Return False
        End Try

        ' Panel names are the titles passed to CreateRibbonPanel, such as "Views" or "Import /
        ' Export", not the split button labels such as "View" or "Import".
        For Each revitRibbonPanel In revitRibbonPanels
            If revitRibbonPanel.Name.ToLower.Equals(ribbonPanel.ToLower) Then
                For Each itemm In revitRibbonPanel.GetItems()
                    Dim sB2 As SplitButton = TryCast(itemm, SplitButton)
                    If sB2 IsNot Nothing Then
                        For Each itemp In sB2.GetItems()
                            ' Item names are internal PushButtonData names, so a caller selects
                            ' Make Section with "mvmsB4" or "MVMSB4", not with its caption.
                            If itemp.Name.ToLower = item.ToLower Then
                                sB2.CurrentButton = itemp
                                ' Returning on the first match means later split buttons on the
                                ' same panel are never searched.
                                Return True
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the full path of the only file matching wild*.xml in arData. It returns the text
    ''' "False" when there is none or more than one. The Boolean False returns convert to that same
    ''' text, which is what OnStartup tests for.
    ''' </summary>
    Function getLicenseFile(wild As String, Optional tryAndCopy As Boolean = True) As String
        ' The pattern is the prefix plus *.xml, so "license" matches files such as license01.xml
        ' or licenseABC.xml in the data folder.
        Dim xmls As IO.FileInfo() = findfiles(arData, wild & "*.xml")
        If xmls.Count = 0 Then
            ' Only OnStartup's first licence lookup passes True. All other calls skip the search
            ' of older install folders.
            If tryAndCopy Then
                Dim candidateFolders As New List(Of String)
                ' Older install folders are tried from i = 20 down to 13, e.g. i = 20 gives
                ' c:\program files\zentadex2020\data and i = 13 gives zentadex2013\data. Folders
                ' that do not exist are skipped.
                For i = 20 To 13 Step -1
                    candidateFolders.Add("c:\program files\zentadex20" & i & "\data")
                Next
                ' fileList collects matches from every older folder that exists, so the newest
                ' file across all of them is offered, not the newest in the highest-numbered
                ' folder.
                Dim fileList As New List(Of System.IO.FileInfo)
                For Each candidateFolder In candidateFolders
                    ' Missing folders are skipped before findfiles is called, so only existing
                    ' install folders are scanned.
                    If Not Directory.Exists(candidateFolder) Then Continue For
                    xmls = findfiles(candidateFolder, wild & "*.xml")
                    If xmls IsNot Nothing Then
                        For Each xml As FileInfo In xmls
                            fileList.Add(xml)
                        Next
                    End If
                Next
                If fileList.Count > 0 Then
                    ' Files from every old folder are pooled, and fileList.First is taken as the
                    ' newest, so fileInfoDateComparer must sort newest first.
                    fileList.Sort(New fileInfoDateComparer())
                    Dim newestFile As System.IO.FileInfo
                    newestFile = fileList.First

                    ' The prompt repeats the tryAndCopy test already passed above and shows the
                    ' chosen file's full path, wrapped by myWrap.
                    If tryAndCopy AndAlso MsgBoxResult.Yes = MsgBox("You do not have a license file in the data folder for this version of ZentaDex." & myRepeat(vbCrLf, 2) &
                                                                    "Copy the newest license file from: " & vbCrLf & vbCrLf & myWrap(newestFile.FullName), MsgBoxStyle.YesNo) Then
                        ' The copy overwrites a same-named file in arData. If the user answers No,
                        ' the rescan finds nothing and "False" comes back through the n = 0
                        ' branch.
                        IO.File.Copy(newestFile.FullName, arData & newestFile.Name, True)
                    End If
                    xmls = findfiles(arData, wild & "*.xml")
                    If xmls IsNot Nothing Then
                        ' GoTo hasXML passes the rescan result to the shared count check, so a
                        ' successful copy returns its path through the single-match case.
                        GoTo hasXML
                    End If
                    Return False
                Else
                    Return "False"
                End If
            End If
        End If
hasXML:

        ' n counts the matches in arData at this point, whether they came from the first scan or
        ' from the rescan after copying.
        Dim n As Integer = xmls.Count

        ' With tryAndCopy False and no match, execution falls through to here and returns "False"
        ' the same way.
        If n = 0 Then
            Return False
        ElseIf n = 1 Then
            ' A single match returns its full path, such as the data folder plus license01.xml.
            Return xmls.First.FullName
        Else
            ' Two or more matches are refused rather than guessed. Explorer opens the folder so
            ' the extra files can be removed, and the caller treats it as no file.
            MsgBox("You have multiple " & wild & " files in " & arData & ". Multiple files are not supported.")
            ' ArExplorer opens the data folder itself, whereas the start-up failure path opens
            ' Explorer at the licence file.
            ArExplorer(arData)
            Return "False"
        End If

    End Function

    ''' <summary>
    ''' Unlike GetEmbeddedBitmap, the name is not prefixed with arVer, so callers pass the full
    ''' resource name.
    ''' </summary>
    Public Function GetEmbeddedIcon(strName As String) As System.Drawing.Icon
        Return New System.Drawing.Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strName))
    End Function

    ''' <summary>
    ''' Resource names are arVer plus the file name, e.g. "midFind.png" is looked up as
    ''' "ZentaDex.midFind.png". The lookup must match the embedded name exactly. A missing resource
    ''' is logged and Nothing is returned.
    ''' </summary>
    Public Shared Function GetEmbeddedBitmap(strName As String) As System.Drawing.Bitmap
        strName = arVer & strName
        ' The resource stream is opened twice, once for the Nothing test and once to build the
        ' Bitmap.
        If Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strName) Is Nothing Then
            writelog("Image not found " & strName, "")
            Return Nothing
        Else
            Return New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strName))
        End If
    End Function
    ''' <summary>
    ''' Each icon name needs both a "mid" and a "small" PNG resource, e.g. "Find" needs
    ''' ZentaDex.midFind.png and ZentaDex.smallFind.png. Any exception is swallowed. Because the
    ''' tooltip is set last, a failing image load leaves the button with no tooltip. The result is
    ''' always False and is not used.
    ''' </summary>
    Function AssIcon(pb As PushButtonData, icoName As String, toolT As String) As Boolean
        Try
            ' Example: icoName "ArMaterials-Imp" gives midArMaterials-Imp.png and
            ' smallArMaterials-Imp.png, which GetEmbeddedBitmap then prefixes with arVer.
            Dim icomid As String = "mid" & icoName & ".png"
            Dim icosmall As String = "small" & icoName & ".png"
            pb.LargeImage = bitmapToBitmapImage(GetEmbeddedBitmap(icomid))
            pb.Image = bitmapToBitmapImage(GetEmbeddedBitmap(icosmall))
            ' pb.Name is the first constructor argument, the internal name, not the caption shown
            ' on the ribbon.
            Dim bbname As String = pb.Name
            Dim pbtype As String = "(Usr)"
            ' The tests run in this order and the first match wins. For example, "mfFamLoadL3"
            ' gets "(Ldr)", while "mLevelIsolatorL1" gets "(Usr)" because L1 is not tested.
            If bbname.Contains("L2") Then
                pbtype = "(Wkshr)"
            ElseIf bbname.Contains("L3") Then
                pbtype = "(Ldr)"
            ElseIf bbname.Contains("L4") Then
                pbtype = "(Hotf)"
            ElseIf bbname.Contains("L0") Then
                pbtype = ""
            End If
            ' A suffix already present in the text is not repeated. For L0 names pbtype is empty
            ' and Contains("") is always True, so nothing is appended, e.g. the Register button
            ' keeps its plain tooltip.
            If Not toolT.Contains(pbtype) Then
                ' Example: "Import/Export Sheets" on BImportSL3 becomes "Import/Export Sheets
                ' (Ldr)", while a tooltip that already holds "(Ldr)" is left as it is.
                toolT &= " " & pbtype
            End If
            pb.ToolTip = toolT
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Uses the same tooltip rule as AssIcon, but the images come from a file path read from the
    ''' spreadsheet, loaded at 32 and 16 pixels. Failures are swallowed in the same way.
    ''' </summary>
    Function userAssIcon(pb As PushButtonData, icoName As String, toolT As String) As Boolean

        Try
            Dim tmp As String
            tmp = "mid" & icoName
            tmp = "small" & icoName
            ' icoName is the path from the sheet's icon column, and the same file is requested at
            ' 32 and 16 pixels for the large and small images.
            pb.LargeImage = getBitMapSourceFromFile(icoName, 32)
            pb.Image = getBitMapSourceFromFile(icoName, 16)
            Dim bbname As String = pb.Name
            Dim pbtype As String = "(Usr)"
            If bbname.Contains("L2") Then
                pbtype = "(Wkshr)"
            ElseIf bbname.Contains("L3") Then
                pbtype = "(Ldr)"
            ElseIf bbname.Contains("L4") Then
                pbtype = "(Hotf)"
            ElseIf bbname.Contains("L0") Then
                pbtype = ""
            End If
            If Not toolT.Contains(pbtype) Then
                toolT &= " " & pbtype
            End If
            pb.ToolTip = toolT
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Loads both images from PNG files under arIcons rather than from embedded resources; icoName
    ''' "Find" reads arIcons plus mid\Find.png and small\Find.png. The tooltip is set exactly as
    ''' given, with no level tag, and the result is False.
    ''' </summary>
    Function AssIconOld(pb As PushButtonData, icoName As String, toolT As String) As Boolean
        Try
            Dim icomid As String = arIcons & "mid\"
            Dim icosmall As String = arIcons & "small\"
            pb.LargeImage = New BitmapImage(New Uri(icomid & icoName & ".png"))
            pb.Image = New BitmapImage(New Uri(icosmall & icoName & ".png"))
            pb.ToolTip = toolT
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Only one of each modeless window exists at a time. The condition reads as "Nothing or
    ''' IsDisposed": in that case a new window is made, otherwise the open one is brought to the
    ''' front. The other show methods follow the same rule.
    ''' </summary>
    Public Shared Sub showform(uiapp As UIApplication)
        If (m_Myform Is Nothing OrElse (Not m_Myform.IsDisposed) = False) Then
            ' Create a handler for the ModelessForm class
            Dim handler_ As New RequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            ' Each new form gets a fresh handler and ExternalEvent pair. An ExternalEvent is how a
            ' modeless window has its handler run by the host, where API calls are allowed.
            m_Myform = New modelessIDForm(exEvent_, handler_)
            m_Myform.Show()
        Else
            ' An existing form that has not been disposed is brought forward instead of being
            ' rebuilt, so its current contents are kept.
            myBringToFront(m_Myform)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no form has been made yet.
    ''' </summary>
    Public Shared Sub WakeFormUp()
        If m_Myform IsNot Nothing Then
            m_Myform.WakeUp()
        End If
    End Sub

    Public Shared Sub showNWCform(uiapp As UIApplication)
        If (m_MyNWCform Is Nothing OrElse (Not m_MyNWCform.IsDisposed) = False) Then
            ' Create a handler for the ModelessForm class
            Dim handler_ As New nwcRequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            m_MyNWCform = New nwcform(exEvent_, handler_)
            m_MyNWCform.Show()
        Else
            myBringToFront(m_MyNWCform)
        End If
    End Sub

    Public Shared Sub WakeUpNWCForm()
        If m_MyNWCform IsNot Nothing Then
            m_MyNWCform.WakeUp()
        End If
    End Sub

    ''' <summary>
    ''' Close on a form shown with Show disposes it, so the next show call creates a fresh one.
    ''' </summary>
    Public Shared Sub killNWCForm()
        If m_MyNWCform IsNot Nothing Then
            m_MyNWCform.Close()
        End If
    End Sub

    Public Shared Sub showdesoptsform(uiapp As UIApplication)
        If (m_MyDesoptsForm Is Nothing OrElse (Not m_MyDesoptsForm.IsDisposed) = False) Then
            ' Create a handler for the ModelessForm class
            Dim handler_ As New desoptsRequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            m_MyDesoptsForm = New desOptsForm(exEvent_, handler_)
            m_MyDesoptsForm.Show()
        Else
            myBringToFront(m_MyDesoptsForm)
        End If
    End Sub

    Public Shared Sub WakeUpdesoptsform()
        If m_MyDesoptsForm IsNot Nothing Then
            m_MyDesoptsForm.WakeUp()
        End If
    End Sub

    Public Shared Sub showfindfamform(uiapp As UIApplication)
        If (m_MyFindfamForm Is Nothing OrElse (Not m_MyFindfamForm.IsDisposed) = False) Then
            ' Create a handler for the ModelessForm class
            Dim handler_ As New findfamRequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            m_MyFindfamForm = New findfamForm(exEvent_, handler_)
            m_MyFindfamForm.Show()
        Else
            myBringToFront(m_MyFindfamForm)
        End If
    End Sub

    Public Shared Sub WakeUpfindfamform()
        If m_MyFindfamForm IsNot Nothing Then
            m_MyFindfamForm.WakeUp()
        End If
    End Sub

    Public Shared Sub killFindfamform()
        If m_MyFindfamForm IsNot Nothing Then
            m_MyFindfamForm.Close()
        End If
    End Sub


    Public Shared Sub showQSform(uiapp As UIApplication)
        If (m_MyQSForm Is Nothing OrElse (Not m_MyQSForm.IsDisposed) = False) Then
            ' Create a handler for the ModelessForm class
            Dim handler_ As New QSRequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            m_MyQSForm = New modelessQuickSelectForm(exEvent_, handler_)
            m_MyQSForm.Show()
        Else
            myBringToFront(m_MyQSForm)
        End If
    End Sub

    Public Shared Sub WakeUpQSform()
        If m_MyQSForm IsNot Nothing Then
            m_MyQSForm.WakeUp()
        End If
    End Sub

    Public Shared Sub killQSform()
        If m_MyQSForm IsNot Nothing Then
            m_MyQSForm.Close()
        End If
    End Sub

    Public Shared Sub showlistimportsform(uiapp As UIApplication)
        ' The disposed test is written directly here and means the same as the double negation in
        ' the earlier show methods.
        If m_MyListImportsForm Is Nothing OrElse m_MyListImportsForm.IsDisposed = True Then
            Dim handler_ As New listimportsRequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            m_MyListImportsForm = New ImportsForm(exEvent_, handler_)
            m_MyListImportsForm.Show()
        Else
            myBringToFront(m_MyListImportsForm)
        End If
    End Sub

    Public Shared Sub WakeUplistimportsform()
        If m_MyListImportsForm IsNot Nothing Then
            m_MyListImportsForm.WakeUp()
        End If
    End Sub

    Public Shared Sub killlistimportsform()
        If m_MyListImportsForm IsNot Nothing Then
            m_MyListImportsForm.Close()
        End If
    End Sub


    ''' <summary>
    ''' fill and selectMode reach only a newly built form. An open form with the same selectMode is
    ''' brought forward with its current contents, and fill is not applied.
    ''' </summary>
    Public Shared Sub showfindform(uiapp As UIApplication, Optional ByVal fill As String(,) = Nothing, Optional selectMode As Boolean = False)

        If m_MyFindForm Is Nothing OrElse m_MyFindForm.IsDisposed = True Then
            ' Create a handler for the ModelessForm class
            Dim handler_ As New findRequestHandler()

            ' Create an ExternalEvent for the request
            Dim exEvent_ As ExternalEvent = ExternalEvent.Create(handler_)
            m_MyFindForm = New FindForm(exEvent_, handler_, fill, selectMode)
            m_MyFindForm.Show()
        Else
            ' The open form is reused only for the same selectMode. Otherwise it is disposed and
            ' the call repeats once, which then creates a new form because the field is Nothing.
            If m_MyFindForm.selectModePub = selectMode Then
                myBringToFront(m_MyFindForm)
            Else
                ' Dispose is used rather than Close, and the field is set to Nothing first, so the
                ' recursive call takes the create branch and recurses only once.
                m_MyFindForm.Dispose()
                m_MyFindForm = Nothing
                showfindform(uiapp, fill, selectMode)
            End If

        End If
    End Sub
    Public Shared Sub WakeUpfindform()
        If m_MyFindForm IsNot Nothing Then
            m_MyFindForm.WakeUp()
        End If
    End Sub

    Public Shared Sub killFindform()
        If m_MyFindForm IsNot Nothing Then
            m_MyFindForm.Close()
        End If
    End Sub


    ''' <summary>
    ''' These shared fields hold at most one instance of each window per session. Commands and event
    ''' handlers reach the windows through this class.
    ''' </summary>
    Public Shared m_Myform As modelessIDForm = Nothing
    Public Shared m_MyNWCform As nwcform = Nothing
    Public Shared m_MyFindForm As FindForm = Nothing
    Public Shared m_MyQSForm As modelessQuickSelectForm = Nothing
    Public Shared m_MyFindfamForm As findfamForm = Nothing
    Public Shared m_MyListImportsForm As ImportsForm = Nothing
    Public Shared m_MyDesoptsForm As desOptsForm = Nothing

    ''' <summary>
    ''' Only windows that are currently visible among those listed here are closed.
    ''' </summary>
    Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        If m_Myform IsNot Nothing Then
            ' Only visible windows are closed; a form that was closed earlier is no longer visible
            ' and is skipped.
            If m_Myform.Visible = True Then
                m_Myform.Close()
            End If
        End If
        If m_MyNWCform IsNot Nothing Then
            If m_MyNWCform.Visible = True Then
                m_MyNWCform.Close()
            End If
        End If
        If m_MyFindForm IsNot Nothing Then
            If m_MyFindForm.Visible = True Then
                m_MyFindForm.Close()
            End If
        End If
        If m_MyFindfamForm IsNot Nothing Then
            If m_MyFindfamForm.Visible = True Then
                m_MyFindfamForm.Close()
            End If
        End If
        If m_MyQSForm IsNot Nothing Then
            If m_MyQSForm.Visible = True Then
                m_MyQSForm.Close()
            End If
        End If
        If m_MyListImportsForm IsNot Nothing Then
            If m_MyListImportsForm.Visible = True Then
                m_MyListImportsForm.Close()
            End If
        End If

        ' Split-button choices are saved while the ribbon still exists. A network licence is
        ' handed back only when a network licence folder was set.
        getsetCurrentZentaDexMenus(True)
        ' String.IsNullOrEmpty treats the default Nothing as empty, so a session that never set a
        ' network folder skips this call.
        If Not String.IsNullOrEmpty(netLicenseFolder) Then
            networkLicensing.getNetworkLicense(True, True)
        End If
        Return Result.Succeeded
    End Function

End Class
