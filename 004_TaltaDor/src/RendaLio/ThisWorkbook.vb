' Runs the workbook's lifecycle events: on open it reads product and licence details, builds the
' hidden settings store and the per-sheet objects, and applies display preferences; on close,
' window switches, printing and saving it adjusts toolbars, the formula bar and sheet content.
' Settings live as named string variables in m_hidden, which DoStartup and GetWavelengthSettings
' read into m_losstesting.oSettings and which BeforeSave, SetWavelengthSettings and ApplyKitsPrefs
' write back. Saving is split in two: BeforeSave clears the product ID cell K2 and replaces the
' logos, then a worker thread polls workbook.Saved and raises SigClass.AfterSave, whose handler
' restores both. Workbook_Open must run first, since the other routines use m_hidden, m_tester and
' the sheet objects it creates.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Threading

Namespace RendaLio
''' <summary>
''' All state is module-level and shared by every event handler, so a field set in one handler is
''' what every later handler sees.
''' </summary>
Module ThisWorkbook


    ' Workbook Events
    Friend Sub Workbook_Activate()

        ' Re-activates whichever sheet is already active when the workbook gains focus; any
        ' failure is reported through GerrorMessenger with (0, 3) instead of propagating to Excel.
        Try
            General.Application.ActiveSheet.Activate()
        Catch ex As Exception
            GerrorMessenger(0, 3)
        End Try
    End Sub

    ''' <summary>
    ''' Setting the ByRef Cancel to True stops Excel from closing. Outside development the prompt
    ''' appears only when m_LT_Data_Changed or m_HC_Data_Changed is set; any answer but Yes keeps
    ''' the workbook open and leaves the toolbars and formula bar as they are.
    ''' </summary>
    Friend Sub Workbook_BeforeClose(ByRef Cancel As Boolean)

        Dim cbAddin As CommandBar

        Try
            If Not IsDevelopment() Then
                If m_LT_Data_Changed Or m_HC_Data_Changed Then
                    If MsgBox(locRM.GetString("WorkbookClose1"), MsgBoxStyle.YesNo, locRM.GetString("WorkbookClose2") & General.m_ProgName) <> MsgBoxResult.Yes Then
                        Cancel = True 'cancel close
                        Exit Sub
                    End If
                End If
                ' Marking the workbook as saved stops Excel from raising its own save prompt, so
                ' once the user agrees to close, unsaved changes are discarded; in development
                ' this is skipped and Excel's normal prompt applies.
                workbook.Saved = True
            End If

            'remove sollemex cmd bar
            cbAddin = CType(General.Application.CommandBars.Item(TOOLBAR_NAME), CommandBar)
            ' The inner Try covers only Delete, so a bar that cannot be deleted is ignored and the
            ' formula bar below is still restored.
            Try
                cbAddin.Delete()
            Catch ex As Exception
            End Try

            ' Turned back on because DoStartup and Workbook_WindowActivate may have hidden it from
            ' the stored preference.
            General.Application.DisplayFormulaBar = True

        Catch ex As Exception
            GerrorMessenger(0, 4)
        End Try

    End Sub

    ''' <summary>
    ''' BeforeSave runs synchronously before Excel writes the file; the thread started next outlives
    ''' this handler and is what eventually triggers AfterSave.
    ''' </summary>
    Friend Sub Workbook_BeforeSave(ByVal SaveAsUI As Boolean, ByVal Cancel As Boolean)
        BeforeSave()
        Dim tSave As System.Threading.Thread
        tSave = New System.Threading.Thread(AddressOf WaitForSaved)
        tSave.Start()
    End Sub
    ''' <summary>
    ''' Waits five seconds, then checks workbook.Saved up to five times, five seconds apart. When
    ''' Saved is seen, i is set to 1 so the Next step takes it to 0 and the loop ends: a save seen
    ''' on the first check returns after 10 seconds, and one never seen returns after 30.
    ''' </summary>
    Private Sub WaitForSaved()
        Thread.Sleep(5000)
        Dim i As Integer
        For i = 5 To 1 Step -1
            Try
                If workbook.Saved Then
                    i = 1
                    Debug.WriteLine(" Finished Waiting ")
                Else
                    Debug.WriteLine("Waiting on Save")
                End If
                Thread.Sleep(5000)
            Catch ex As System.Runtime.InteropServices.COMException
                Debug.WriteLine(ex.Message)
                Thread.Sleep(5000)
            End Try
        Next
        If i <= 0 Then Debug.WriteLine("TaltaDor Too many tries")
        ' RaiseEvent is synchronous, so the AfterSave handler runs on this worker thread, not on
        ' the thread that handled BeforeSave.
        Sig.start()
        ' Ends the worker thread after the AfterSave handler has returned.
        Threading.Thread.CurrentThread.Abort()
    End Sub
    ''' <summary>
    ''' Lets other code read and set m_IsSaving; within this module only Workbook_Open assigns it,
    ''' to False.
    ''' </summary>
    Property IsSaving() As Boolean
        Get
            Return m_IsSaving
        End Get
        Set(ByVal value As Boolean)
            m_IsSaving = value
        End Set
    End Property

    ''' <summary>
    ''' Strips per-install content before Excel writes the file: K2 is emptied and the four logo
    ''' images are replaced, then the current loss-testing options and per-wavelength limits are
    ''' copied into the hidden sheet so they are saved with the workbook. AfterSave reverses the
    ''' first two steps.
    ''' </summary>
    Public Sub BeforeSave()

        'clear variables on Loss testing sheet
        workbook.Sheets("Loss Testing").Protect(, , False, True, True)
        workbook.Sheets("Loss Testing").Range("K2").Value = ""
        workbook.Sheets("Loss Testing").Protect(, , True, True, True)

        Dim oPic As stdole.IPictureDisp
        Try
            ' Whatever LoadImage returns for this argument is assigned to all four logo images; if
            ' Run throws, oPic is still Nothing when those assignments run.
            oPic = DirectCast(General.Application.Run("LoadImage", ""), stdole.IPictureDisp)
        Catch Ex As Exception

        End Try
        Try
            ' The Meter Reading picture is captured in m_oPic before the assignments below
            ' overwrite it.
            m_oPic = workbook.Sheets("Meter Reading").Image1.Picture
        Catch Ex As Exception
            Debug.WriteLine("m_opic" & Ex.Message)
        End Try
        workbook.Sheets("Data Logging").Image1.Picture = oPic
        workbook.Sheets("Label Printing").Image1.Picture = oPic
        workbook.Sheets("Loss Testing").imgLogo.Picture = oPic
        workbook.Sheets("Meter Reading").Image1.Picture = oPic

        'clear object variable
        oPic = Nothing

        'Save variables to hidden sheet
        With m_losstesting.oSettings
            m_hidden.SetVariable("Fibre Test Directions", .TestDirections)
            m_hidden.SetVariable("Fibre Test Wavelengths", .TestWavelengths)
            m_hidden.SetVariable("Meter Has Ref From", .RefLoc)
            m_hidden.SetVariable("Connected Meter From", .ConnectedMeter)
            ' Booleans are stored as text; keep each key's True/TRUE spelling matched with the
            ' comparison DoStartup uses to read it back.
            m_hidden.SetVariable("Auto Use Meter Reading", CStr(IIf(.UseLossReading, "True", "False")))
            m_hidden.SetVariable("Auto Use Meter Ref", CStr(IIf(.UseReference, "True", "False")))
            m_hidden.SetVariable("Meter Use", CStr(IIf(.UseORLReading, "True", "False")))
            m_hidden.SetVariable("View Formula Area", CStr(IIf(.ShowFormulaSec, "TRUE", "FALSE")))
            m_hidden.SetVariable("View Cable Area", CStr(IIf(.ShowCableDetails, "TRUE", "FALSE")))
            m_hidden.SetVariable("View Project Area", CStr(IIf(.ShowProjectEx, "TRUE", "FALSE")))
            m_hidden.SetVariable("Enable Hold Form", CStr(IIf(.EnableRemoteHold, "True", "False")))
            ' Stored inverted: DataAreaLocked True is saved as Allow Manual Entry FALSE, and
            ' DoStartup reverses it on load.
            m_hidden.SetVariable("Allow Manual Entry", CStr(IIf(.DataAreaLocked, "FALSE", "TRUE")))
        End With

        Try
            ' The two wavelengths are passed as text and pick the key set SetWavelengthSettings
            ' writes; a NullReferenceException here is ignored so the save still proceeds.
            SetWavelengthSettings(CStr(m_losstesting.GetWavelength(1)), CStr(m_losstesting.GetWavelength(2)))
        Catch ex As NullReferenceException
        End Try
    End Sub
    ''' <summary>
    ''' Runs via Handles Sig.AfterSave, on the WaitForSaved thread. Restores K2 to m_PID and, when
    ''' m_AppDirectory is non-empty, reloads the logo from the Custom subfolder named by m_LogoFile
    ''' into the same four images BeforeSave replaced.
    ''' </summary>
    Public Sub AfterSave() Handles Sig.AfterSave
        Debug.WriteLine(Threading.Thread.CurrentThread.Name)
        'clear variables on Loss testing sheet
        workbook.Sheets("Loss Testing").Protect(, , False, True, True)
        workbook.Sheets("Loss Testing").Range("K2").Value = m_PID
        workbook.Sheets("Loss Testing").Protect(, , True, True, True)

        Dim oPic As stdole.IPictureDisp

        ' With no application directory the logos stay as BeforeSave left them; the path is built
        ' by direct concatenation, so m_AppDirectory must end with a separator for the Custom
        ' subfolder to resolve.
        If m_AppDirectory <> "" Then
            Try
                oPic = DirectCast(General.Application.Run("LoadImage", m_AppDirectory & "Custom\" & General.m_LogoFile), stdole.IPictureDisp)
            Catch Ex As Exception
            End Try

            workbook.Sheets("Data Logging").Image1.Picture = oPic
            workbook.Sheets("Label Printing").Image1.Picture = oPic
            workbook.Sheets("Loss Testing").imgLogo.Picture = oPic
            workbook.Sheets("Meter Reading").Image1.Picture = oPic
        End If
        'clear object variable
        oPic = Nothing
    End Sub
    ''' <summary>
    ''' Startup sequence; each step depends on the one before, ending with the About form and the
    ''' product ID check on K2.
    ''' </summary>
    Friend Sub Workbook_Open()

        Dim oPic As stdole.IPictureDisp
        Dim strPID As String
        Dim strLicense As String
        Dim strRelease As String
        Dim IsDemoOnly As Boolean

        Try
            ' Clears the change flags so BeforeClose prompts only for edits made after opening.
            General.m_LT_Data_Changed = False
            General.m_HC_Data_Changed = False
            General.m_Close_From_Timer = False

            'New Tester
            Try
                ' This first Tester is built without the hidden sheet and is used only to read
                ' product ID, licence, release and app directory and to set up toolbars, then
                ' released; the full Tester is built further down once m_hidden exists.
                General.m_tester = New Tester()

                If General.m_tester Is Nothing Then Debug.Assert(False)

                ' The Boolean result is not acted on; strPID and the other outputs are used
                ' whatever it returns.
                If Not General.m_tester.GetProductID(strPID, strLicense, strRelease, m_AppDirectory, IsDemoOnly) Then

                End If

                m_ReleaseVersion = locRM.GetString("ReleaseType") & strRelease
                m_LicenseNo = strLicense
                ' Reads m_AppDirectory, so it has to follow GetProductID, which fills it.
                m_tbMan.GetOemCaption(m_AppDirectory)

                ' Called before AddSollemexBars, so what it records is the toolbar state from
                ' before this module's bars are added.
                m_tbMan.SaveCurrentToolbars()

                m_tbMan.AddSollemexBars(False, True)

                General.m_tester = Nothing

            Catch ex As Exception
                General.m_tester = Nothing
            End Try

            'get hidden sheet
            Try
                ' Without the hidden settings sheet nothing else can be configured, so a
                ' COMException here ends Open silently, leaving the full Tester and the sheet
                ' objects unset.
                m_hidden = New Hidden()
            Catch ex As System.Runtime.InteropServices.COMException
                Exit Sub
            End Try

            'now create the tester!
            General.m_tester = New Tester(m_hidden)
            If General.m_tester Is Nothing Then Debug.Assert(False)


            'Assign local names to each sheet
            workbook.Sheets("Meter Reading").Name = locRM.GetString("SheetName1")
            workbook.Sheets("Loss Testing").Name = locRM.GetString("SheetName2")
            workbook.Sheets("Data Logging").Name = locRM.GetString("SheetName3")
            workbook.Sheets("Label Printing").Name = locRM.GetString("SheetName4")

            'ensure that the hidden sheet is actually hidden
            If workbook.Sheets("Hidden").Visible Then
                workbook.Sheets("Hidden").Visible = False
            End If

            'enter the KITS-only startup routine
            DoStartup()

            'show the about form
            Try
                ' Theming is enabled only while the About form is created and shown.
                ' StartupConnect is set True so the first Workbook_WindowActivate skips AutoStart,
                ' which DoStartup has already run on the Meter Reading sheet.
                Using en As New EnableThemingInScope(True)

                    Dim frmA As New WelsaNix2000.frmAbout()
                    General.m_tester.StartupConnect = True
                    ' Reset to 0 here; if it is -1 once the form has been shown, the check below
                    ' closes the workbook.
                    m_StartupState = 0
                    frmA.StartUp = True
                    frmA.SplashFile = General.m_SplashFile
                    frmA.ProgName = General.m_ProgName
                    frmA.AppDirectory = m_AppDirectory
                    frmA.LicenseNo = m_LicenseNo
                    frmA.ReleaseVersion = m_ReleaseVersion
                    frmA.StartupPort = m_StartupPort
                    frmA.Show()
                End Using
            Catch
            End Try

            'make sure the workbook is saved before carrying on
            workbook.Saved = True

            ' Close(False) discards changes, so nothing from this startup is written to the file.
            If m_StartupState = -1 Then
                CType(General.Application.ActiveWorkbook, Excel.Workbook).Close(False)
            End If

            'set the saving property so we don't try and save when registering protected cells.
            m_IsSaving = False

            'set the colour of the imteractive cells
            workbook.Colors(40) = RGB(255, 234, 213)
            ' K2 holds the product ID; when the file's value differs from this installation's
            ' strPID it is replaced and the logo reloaded from the Custom folder, as AfterSave
            ' does.
            If workbook.Sheets("Loss Testing").Range("K2").Value <> strPID Then
                'clear the PID on open - always - if not then user can steal license of licensed copy
                workbook.Sheets("Loss Testing").Protect(, , False, True, True)
                workbook.Sheets("Loss Testing").Range("K2").Value = strPID
                workbook.Sheets("Loss Testing").Protect(, , True, True, True)
                If m_AppDirectory <> "" Then
                    Dim strF As String = m_AppDirectory & "Custom\" & General.m_LogoFile

                    ' set the logo
                    Try
                        oPic = DirectCast(General.Application.Run("LoadImage", strF), stdole.IPictureDisp)
                    Catch ex As Exception
                    End Try
                    workbook.Sheets("Data Logging").Image1.Picture = oPic
                    workbook.Sheets("Label Printing").Image1.Picture = oPic
                    workbook.Sheets("Loss Testing").imgLogo.Picture = oPic
                    workbook.Sheets("Meter Reading").Image1.Picture = oPic

                    'clear object variable
                    oPic = Nothing
                End If
            End If
        Catch ex As Exception
            GerrorMessenger(0, 5)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the five sheet objects, then applies stored display preferences and loss-testing
    ''' options from m_hidden. It needs m_hidden and m_tester to exist, since DataDump takes
    ''' m_tester.Meter; Workbook_Open creates both before calling it. Any failure is reported
    ''' through GerrorMessenger and ends startup, leaving later objects unset.
    ''' </summary>
    Public Sub DoStartup()

        Try

            m_meterreading = New MeterReading()
            m_datadump = New DataDump(m_tester.Meter)
            m_labelprinting = New LabelPrinting()
            m_datalogging = New DataLogging()
            m_losstesting = New LossTesting()

            'see whether to hide all the excel toolbars and then set the KITs menu if required
            If m_hidden.GetVariable("Hide Excel Bars") = "True" Then
                ' Kept in m_HideExcelBars so WindowActivate and WindowDeactivate can re-hide or
                ' restore toolbars without re-reading the sheet.
                m_HideExcelBars = True
            Else
                m_HideExcelBars = False
            End If
            If m_HideExcelBars Then m_tbMan.HideAllToolbars()

            'hide formula bar if required
            General.Application.DisplayFormulaBar = IIf(m_hidden.GetVariable("Hide Excel Formular Bar") = "True", False, True)

            'hide work book tabs if requested
            General.Application.ActiveWindow.DisplayWorkbookTabs = IIf(m_hidden.GetVariable("Sheet Tabs") = "True", True, False)

            'set user options on loss-testing object
            With m_losstesting.oSettings
                ' Val turns non-numeric text into 0, so each numeric option falls back to 0 when
                ' its setting holds no number.
                .TestDirections = Val(m_hidden.GetVariable("Fibre Test Directions"))
                .TestWavelengths = Val(m_hidden.GetVariable("Fibre Test Wavelengths"))
                .RefLoc = Val(m_hidden.GetVariable("Meter Has Ref From"))
                .ConnectedMeter = Val(m_hidden.GetVariable("Connected Meter From"))
                .UseLossReading = IIf(m_hidden.GetVariable("Auto Use Meter Reading") = "True", True, False)
                .UseReference = IIf(m_hidden.GetVariable("Auto Use Meter Ref") = "True", True, False)
                .UseORLReading = IIf(m_hidden.GetVariable("Meter Use") = "True", True, False)
                .ShowFormulaSec = IIf(m_hidden.GetVariable("View Formula Area") = "TRUE", True, False)
                .ShowCableDetails = IIf(m_hidden.GetVariable("View Cable Area") = "TRUE", True, False)
                .ShowProjectEx = IIf(m_hidden.GetVariable("View Project Area") = "TRUE", True, False)
                ' Inverted mapping: Allow Manual Entry TRUE gives DataAreaLocked False; any other
                ' value locks the data area.
                .DataAreaLocked = IIf(m_hidden.GetVariable("Allow Manual Entry") = "TRUE", False, True)
                ' Set True on every startup regardless of the stored Enable Hold Form value.
                .EnableRemoteHold = True
            End With

            m_AutoConnect = True

            'make sure we start on the meter readings page
            workbook.Sheets("Meter Reading").Activate()
            Try
                ' Late-bound call to AutoStart on the active sheet; a sheet without that member
                ' throws, and the exception is ignored.
                General.workbook.ActiveSheet.AutoStart()
            Catch ex As Exception

            End Try

        Catch ex As Exception

            GerrorMessenger(0, 6)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Loads per-wavelength limits from the hidden sheet into Wavelength1 and Wavelength2. The key
    ''' suffix comes from the wavelength: 850 or 1300 selects MM, anything else SM, so Lambda1
    ''' "1300" reads "Fibre Attenuation 1300 MM" and "1550" reads "Fibre Attenuation 1550 SM". The
    ''' Pass/Fail Formula key has no suffix, so MM and SM share it at the same wavelength.
    ''' </summary>
    Friend Sub GetWavelengthSettings(ByVal Lambda1 As String, ByVal Lambda2 As String)

        Dim scalar As String
        Dim wavelength1, wavelength2 As String

        ' With Option Strict Off the text is compared with the numeric cases as a number, so
        ' "1300" matches 1300.
        Select Case Lambda1
            Case 850, 1300
                scalar = "MM"
            Case Else
                scalar = "SM"
        End Select

        wavelength1 = Lambda1

        With m_losstesting.oSettings.Wavelength1
            .PassFailFormula = m_hidden.GetVariable("Pass/Fail Formula " & wavelength1)
            .SimpleLimit = m_hidden.GetVariable("Simple Limit " & wavelength1 & " " & scalar)
            ' Both limits read the same key, so they always load equal.
            .SimpleLimitR = m_hidden.GetVariable("Simple Limit " & wavelength1 & " " & scalar)
            .FA = m_hidden.GetVariable("Fibre Attenuation " & wavelength1 & " " & scalar)
            .SL = m_hidden.GetVariable("Splice Loss " & wavelength1 & " " & scalar)
            .CL = m_hidden.GetVariable("Connector Loss " & wavelength1 & " " & scalar)
            .CR = m_hidden.GetVariable("Coupler Ratio " & wavelength1 & " " & scalar)
            .UA = m_hidden.GetVariable("Uncertainty Allowance " & wavelength1 & " " & scalar)
            .OL = m_hidden.GetVariable("ORL Loss " & wavelength1 & " " & scalar)
        End With

        Select Case Lambda2
            Case 850, 1300
                scalar = "MM"
            Case Else
                scalar = "SM"
        End Select

        wavelength2 = Lambda2

        ' Same key scheme as Wavelength1, with Lambda2's own MM/SM choice.
        With m_losstesting.oSettings.Wavelength2
            .PassFailFormula = m_hidden.GetVariable("Pass/Fail Formula " & wavelength2)
            .SimpleLimit = m_hidden.GetVariable("Simple Limit " & wavelength2 & " " & scalar)
            .SimpleLimitR = m_hidden.GetVariable("Simple Limit " & wavelength2 & " " & scalar)
            .FA = m_hidden.GetVariable("Fibre Attenuation " & wavelength2 & " " & scalar)
            .SL = m_hidden.GetVariable("Splice Loss " & wavelength2 & " " & scalar)
            .CL = m_hidden.GetVariable("Connector Loss " & wavelength2 & " " & scalar)
            .CR = m_hidden.GetVariable("Coupler Ratio " & wavelength2 & " " & scalar)
            .UA = m_hidden.GetVariable("Uncertainty Allowance " & wavelength2 & " " & scalar)
            .OL = m_hidden.GetVariable("ORL Loss " & wavelength2 & " " & scalar)
        End With

    End Sub

    ''' <summary>
    ''' Inverse of GetWavelengthSettings: writes each Wavelength1 and Wavelength2 field to the key
    ''' it is read from. Keys are per wavelength, so stored settings for wavelengths not passed in
    ''' stay untouched.
    ''' </summary>
    Friend Sub SetWavelengthSettings(ByVal Lambda1 As String, ByVal Lambda2 As String)

        Dim scalar As String
        Dim wavelength1, wavelength2 As String

        Select Case Lambda1
            Case 850, 1300
                scalar = "MM"
            Case Else
                scalar = "SM"
        End Select

        wavelength1 = Lambda1

        With m_losstesting.oSettings.Wavelength1
            m_hidden.SetVariable("Pass/Fail Formula " & wavelength1, .PassFailFormula)
            m_hidden.SetVariable("Simple Limit " & wavelength1 & " " & scalar, .SimpleLimit)
            ' Same key as the line above, so the stored Simple Limit ends as SimpleLimitR's value.
            m_hidden.SetVariable("Simple Limit " & wavelength1 & " " & scalar, .SimpleLimitR)
            m_hidden.SetVariable("Fibre Attenuation " & wavelength1 & " " & scalar, .FA)
            m_hidden.SetVariable("Splice Loss " & wavelength1 & " " & scalar, .SL)
            m_hidden.SetVariable("Connector Loss " & wavelength1 & " " & scalar, .CL)
            m_hidden.SetVariable("Coupler Ratio " & wavelength1 & " " & scalar, .CR)
            m_hidden.SetVariable("Uncertainty Allowance " & wavelength1 & " " & scalar, .UA)
            m_hidden.SetVariable("ORL Loss " & wavelength1 & " " & scalar, .OL)
        End With

        Select Case Lambda2
            Case 850, 1300
                scalar = "MM"
            Case Else
                scalar = "SM"
        End Select

        wavelength2 = Lambda2

        With m_losstesting.oSettings.Wavelength2
            m_hidden.SetVariable("Pass/Fail Formula " & wavelength2, .PassFailFormula)
            m_hidden.SetVariable("Simple Limit " & wavelength2 & " " & scalar, .SimpleLimit)
            m_hidden.SetVariable("Simple Limit " & wavelength2 & " " & scalar, .SimpleLimitR)
            m_hidden.SetVariable("Fibre Attenuation " & wavelength2 & " " & scalar, .FA)
            m_hidden.SetVariable("Splice Loss " & wavelength2 & " " & scalar, .SL)
            m_hidden.SetVariable("Connector Loss " & wavelength2 & " " & scalar, .CL)
            m_hidden.SetVariable("Coupler Ratio " & wavelength2 & " " & scalar, .CR)
            m_hidden.SetVariable("Uncertainty Allowance " & wavelength2 & " " & scalar, .UA)
            m_hidden.SetVariable("ORL Loss " & wavelength2 & " " & scalar, .OL)
        End With

    End Sub
    ''' <summary>
    ''' Re-applies this workbook's toolbar, formula bar and tab settings each time one of its
    ''' windows is activated, reversing what WindowDeactivate restored.
    ''' </summary>
    Friend Sub Workbook_WindowActivate(ByVal Wn As Excel.Window)
        Try

            'remove and add addin menu as required
            m_tbMan.AddSollemexBars(False, True)

            'see whether to hide all the excel toolbars and then set the KITs menu
            If m_HideExcelBars Then m_tbMan.HideAllToolbars()

            'hide the formula bar if required
            Try
                ' Each display setting has its own Try so a failure on one does not skip the next.
                General.Application.DisplayFormulaBar = IIf(m_hidden.GetVariable("Hide Excel Formular Bar") = "True", False, True)
            Catch ex As Exception
            End Try

            'hide work book tabs if requested
            Try
                General.Application.ActiveWindow.DisplayWorkbookTabs = IIf(m_hidden.GetVariable("Sheet Tabs") = "True", True, False)
            Catch ex As Exception
            End Try

            ' StartupConnect is True only on the first activation after Workbook_Open; that
            ' activation clears it and skips AutoStart because DoStartup already ran it. Every
            ' later activation calls AutoStart on the active sheet.
            If m_tester.StartupConnect = True Then
                m_tester.StartupConnect = False
            Else
                Try
                    General.Application.ActiveSheet.AutoStart()
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            Debug.WriteLine("TaltaDor.workbook Wn Act " & ex.Message)
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns Excel to the user's toolbars when this workbook's window loses focus: toolbars are
    ''' restored only if they were hidden, while this module's bars are removed each time.
    ''' </summary>
    Friend Sub Workbook_WindowDeactivate(ByVal Wn As Excel.Window)

        Try
            'restore toolbars as they were if everything is deactivated
            If m_HideExcelBars Then
                m_tbMan.RestoreToolbars()
            End If
            m_tbMan.RemoveSollemexBars()

        Catch ex As Exception
            GerrorMessenger(0, 8)
        End Try

    End Sub

    ''' <summary>
    ''' Only the Loss Testing sheet, matched by its English name, gets print preparation, with a
    ''' localized warning text passed in.
    ''' </summary>
    Friend Sub Workbook_BeforePrint(ByVal Cancel As Boolean)

        Try
            'update the print layout of sheets when printing
            If General.Application.ActiveSheet Is Nothing Then Exit Sub
            If General.Application.ActiveSheet.Name = "Loss Testing" Then
                m_losstesting.BeforePrint(locRM.GetString("PrintWarning"))
            End If

        Catch ex As Exception
            System.Diagnostics.Debug.Assert(False, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Lets the user pick an .xlt template, starting in the Templates folder, and opens it.
    ''' </summary>
    Public Sub DoOpenTemplate()

        Dim fn As Object

        Try
            ForceDriveDirectory(m_AppDirectory & "\Templates")
            fn = CType(General.Application.GetOpenFilename(locRM.GetString("OpenTemplate1") & " (*.xlt),*.xlt", 0, locRM.GetString("OpenTemplate2")), Object)
            ' GetOpenFilename returns the Boolean False on cancel and the chosen path as text
            ' otherwise, so the type is checked before the value.
            If VarType(fn) = vbBoolean Then
                If fn = False Then
                    Exit Sub
                End If
            End If

            ' The tenth argument of Workbooks.Open, AddToMru, is True, so the template joins the
            ' recent files list; this workbook's auto-close macros run afterwards.
            CType(General.Application, Excel.Application).Workbooks.Open(CStr(fn), , , , , , , , , True)
            'auto run to update addin
            CType(General.workbook, Excel.Workbook).RunAutoMacros(Excel.XlRunAutoMacro.xlAutoClose)

        Catch ex As Exception
            GerrorMessenger(0, 10)
        End Try

    End Sub

    ''' <summary>
    ''' Writes m_Prefs to the hidden sheet. Toggles are first reset to "False" and then set to
    ''' "True" only for enabled options, so each key ends with one value whatever it held before.
    ''' </summary>
    Public Sub ApplyKitsPrefs()
        With m_Prefs
            m_hidden.SetVariable("RS232 Port", .SerialPort)
            ' The speed comes from m_MeterSpeed, not from m_Prefs.
            m_hidden.SetVariable("RS232 Speed", m_MeterSpeed)
            m_hidden.SetVariable("Hide Excel Bars", "False")
            m_hidden.SetVariable("Sollemex Menu", "False")
            m_hidden.SetVariable("Sheet Switch Buttons", "False")
            m_hidden.SetVariable("Sheet Tabs", "False")
            m_hidden.SetVariable("Hide Excel Formular Bar", "False")
            ' Reset here, then rewritten from AllowManualEntry further down, so the later write
            ' decides the stored value.
            m_hidden.SetVariable("Allow Manual Entry", "False")
            If .HideExcelBars Then m_hidden.SetVariable("Hide Excel Bars", "True")
            If .HideFormularBar Then m_hidden.SetVariable("Hide Excel Formular Bar", "True")
            If .DisplaySheetTabs Then m_hidden.SetVariable("Sheet Tabs", "True")
            m_hidden.SetVariable("View Formula Area", CStr(IIf(.ShowFormulaSection, "TRUE", "FALSE")))
            m_hidden.SetVariable("Print Formula Area", CStr(IIf(.PrintFormulaSection, "TRUE", "FALSE")))
            m_hidden.SetVariable("View Cable Area", CStr(IIf(.ShowFormulaSection, "TRUE", "FALSE")))
            m_hidden.SetVariable("Print Cable Area", CStr(IIf(.PrintFormulaSection, "TRUE", "FALSE")))
            m_hidden.SetVariable("View Project Area", CStr(IIf(.ShowExtendedProject, "TRUE", "FALSE")))
            m_hidden.SetVariable("Print Project Area", CStr(IIf(.PrintExtendedProject, "TRUE", "FALSE")))
            m_hidden.SetVariable("Auto Test Receive Wait", .AutotestWait)
            m_hidden.SetVariable("Allow Manual Entry", CStr(IIf(.AllowManualEntry, "TRUE", "FALSE")))
            m_hidden.SetVariable("Show Latest Logging", CStr(IIf(.CheckShowBottomLogArea, "TRUE", "FALSE")))
            m_hidden.SetVariable("Manual Entry Password", .ManualEntryPassword)
        End With
    End Sub

    ''' <summary>
    ''' Fills m_Prefs from the hidden sheet and a port speed scan, shows the preferences form, then
    ''' writes m_Prefs back through ApplyKitsPrefs and re-applies toolbars, formula bar and tabs.
    ''' </summary>
    Public Sub SetupKits()

        Dim form As New WelsaNix2000.frmKitsPrefs(General.Application)
        With m_Prefs
            ' Stored port number minus one: a stored "3" loads as 2, and non-numeric text as -1.
            .SerialPort = Val(m_hidden.GetVariable("RS232 Port")) - 1
            ' These three flags are only ever set True here; a stored "False" leaves whatever
            ' m_Prefs already held.
            If m_hidden.GetVariable("Hide Excel Bars") = "True" Then .HideExcelBars = True
            If m_hidden.GetVariable("Hide Excel Formular Bar") = "True" Then .HideFormularBar = True
            If m_hidden.GetVariable("Sheet Tabs") = "True" Then .DisplaySheetTabs = True
            .ManualEntryPassword = m_hidden.GetVariable("Manual Entry Password")
            .AutotestWait = m_hidden.GetVariable("Auto Test Receive Wait")
            .PrintFormulaSection = m_hidden.GetVariable("Print Formula Area") = "TRUE"
            .ShowFormulaSection = m_hidden.GetVariable("View Formula Area") = "TRUE"
            .PrintExtendedProject = m_hidden.GetVariable("Print Project Area") = "TRUE"
            .ShowExtendedProject = m_hidden.GetVariable("View Project Area") = "TRUE"
            .AllowManualEntry = m_hidden.GetVariable("Allow Manual Entry") = "TRUE"
            .CheckShowBottomLogArea = m_hidden.GetVariable("Show Latest Logging") = "TRUE"
            Try
                ' Speeds are tried from slowest to fastest and each success overwrites SpeedScan,
                ' so the fastest responding rate wins: if 9600 and 19200 succeed but 38400 fails,
                ' SpeedScan is 19200. A failed or throwing probe leaves the earlier value.
                If m_tester.FindConnectPort(9600L) Then .SpeedScan = 9600
            Catch ex As Exception
            End Try
            Try
                If m_tester.FindConnectPort(19200L) Then .SpeedScan = 19200
            Catch ex As Exception

            End Try
            Try
                If m_tester.FindConnectPort(38400L) Then .SpeedScan = 38400
            Catch ex As Exception

            End Try
        End With

        ' ApplyKitsPrefs below reads m_Prefs after Show returns and the toolbar choice is taken
        ' from it.
        form.oSettings = m_Prefs
        form.Show()

        'diaplay toolbars based on selection
        If m_Prefs.HideExcelBars Then
            m_tbMan.HideAllToolbars()
        Else
            m_tbMan.RestoreToolbars()
        End If

        ApplyKitsPrefs()

        form.Dispose()

        'hide formula bar if required
        General.Application.DisplayFormulaBar = IIf(m_hidden.GetVariable("Hide Excel Formular Bar") = "True", False, True)

        'hide workbook tabs if requested
        General.Application.ActiveWindow.DisplayWorkbookTabs = IIf(m_hidden.GetVariable("Sheet Tabs") = "True", True, False)

        ' Only when Loss Testing is the active sheet is the manual-entry lock applied at once and
        ' the sheet recalculated.
        If General.workbook.ActiveSheet.Name = "Loss Testing" Then
            m_losstesting.oSettings.DataAreaLocked = IIf(m_hidden.GetVariable("Allow Manual Entry") = "TRUE", False, True)
            m_losstesting.Calculate()
        End If

    End Sub

    ''' <summary>
    ''' Calls UpdateFromFile before reading; the other label getters read without refreshing.
    ''' </summary>
    Public Function GetLabelPaperFormat() As String
        m_hidden.UpdateFromFile()
        GetLabelPaperFormat = m_hidden.GetVariable("Label Paper Format")
    End Function

    ''' <summary>
    ''' The key is built by appending the argument: paper format "A4" reads "Label Layout A4".
    ''' </summary>
    Public Function GetLabelLayout(ByVal strPaperFormat As String) As String
        GetLabelLayout = m_hidden.GetVariable("Label Layout " & strPaperFormat)
    End Function

    Public Function GetLabelFormat(ByVal strName As String) As Object

        GetLabelFormat = m_hidden.GetVariable("Label Format " & strName)

    End Function

    ''' <summary>
    ''' The layout is changed only when the dialog was not cancelled.
    ''' </summary>
    Public Sub LabelSetupOptions()

        Dim formLS As New frmLabelSetup(m_hidden)
        formLS.CurrentLayout = CStr(m_labelprinting.CurrentLayout)
        formLS.Show()

        If Not formLS.Canceled Then
            m_labelprinting.CurrentLayout = formLS.CurrentLayout
        End If

        formLS = Nothing

    End Sub

    ''' <summary>
    ''' Prints one label per fibre. The paper format comes from the Label Format Loss Type setting,
    ''' BeforePrepareLabels turns it into the label format passed to GetLabelData, and fibres are
    ''' numbered from 1; a fibre count of 0 or non-numeric text adds no labels.
    ''' </summary>
    Public Sub PrintAsLabels()
        Dim i As Integer
        Dim strLabelFormat As String
        Dim currentData As LossTestingPrintData
        Dim strPaperFormat As String
        Dim FibreCount As Integer

        strPaperFormat = m_hidden.GetVariable("Label Format Loss Type")

        strLabelFormat = m_labelprinting.BeforePrepareLabels(strPaperFormat)

        FibreCount = Val(m_losstesting.GetFibreCount())
        For i = 1 To FibreCount
            currentData = m_losstesting.GetLabelData(i, strLabelFormat)
            With currentData
                m_labelprinting.AddLabel(.FI, .Lambda1, .Lambda2, .Loss1, .Loss2, .strPassFail, .strTestDate)
            End With
            currentData = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Each section prints only if its hidden-sheet flag equals TRUE.
    ''' </summary>
    Public Sub PrintAsReport()

        Dim printFormulas As Boolean
        Dim printCableDetails As Boolean
        Dim printProject As Boolean

        printFormulas = IIf(m_hidden.GetVariable("Print Formula Area") = "TRUE", True, False)
        printCableDetails = IIf(m_hidden.GetVariable("Print Cable Area") = "TRUE", True, False)
        printProject = IIf(m_hidden.GetVariable("Print Project Area") = "TRUE", True, False)

        m_losstesting.PrintAsReport(printFormulas, printCableDetails, printProject)
    End Sub

    Public Function GetShowLatestLogging() As String
        Return m_hidden.GetVariable("Show Latest Logging")
    End Function

    ''' <summary>
    ''' Copies the five sheets of Wb into a new workbook in the same Excel instance by whole-sheet
    ''' copy and paste, then deletes the command bar named TOOLBAR_NAME from that instance. Returns
    ''' True on success; on any exception it asserts and returns False, the Boolean default.
    ''' </summary>
    Public Function Workbook_Convert(ByVal Wb As Excel.Workbook) As Boolean

        Dim cbAddin As CommandBar
        Dim strWorkbookNameBefore As String
        Dim strWorkbookNameAfter As String
        Dim strSheetFocus As String
        Dim workTab As Excel.Worksheet
        Dim tempAppl As Excel.Application
        Try
            'save workbook name before convert and Appl
            tempAppl = Wb.Application
            strWorkbookNameBefore = Wb.Name
            strSheetFocus = CStr(Wb.ActiveSheet.Name)

            'add new workbook to currently running instance of excel
            tempAppl.Workbooks.Add()

            'save the work book name that was added
            strWorkbookNameAfter = CType(tempAppl.ActiveWorkbook, Excel.Workbook).Name

            'back to sheet1 of new workbook
            tempAppl.Windows(strWorkbookNameAfter).Activate()

            '1st Sheet convert
            tempAppl.Sheets(1).name = "Loss Testing"
            ' Sheets 1 to 3 of the new workbook are renamed rather than added, so this relies on a
            ' new workbook starting with at least three sheets.
            tempAppl.Sheets("Loss Testing").Select()
            Wb.Sheets("Loss Testing").Cells.Copy()
            tempAppl.ActiveSheet.Paste()
            tempAppl.Range("A1").Select()

            '2nd Sheet convert - Data logging
            tempAppl.Sheets(2).name = "Data Logging"
            tempAppl.Sheets("Data Logging").select()
            Wb.Sheets("Data Logging").cells.copy()
            tempAppl.ActiveSheet.Paste()
            tempAppl.Range("A1").Select()

            '3rd Sheet convert - Label Setup
            tempAppl.Sheets(3).name = "Label Printing"
            tempAppl.Sheets("Label Printing").select()
            Wb.Sheets("Label Printing").cells.copy()
            tempAppl.ActiveSheet.Paste()
            tempAppl.Range("A1").Select()

            '4th Sheet convert - Meter Reading
            workTab = tempAppl.Sheets.Add
            ' Sheets.Add inserts a sheet before the active one and returns it, so Meter Reading
            ' and Meter Dump are created and then filled through ActiveSheet.
            workTab.Name = "Meter Reading"
            tempAppl.Sheets("Meter Reading").select()
            Wb.Sheets("Meter Reading").cells.copy()
            tempAppl.ActiveSheet.Paste()
            tempAppl.Range("A1").Select()

            '5th Sheet convert - Meter Dump
            workTab = tempAppl.Sheets.Add
            workTab.Name = "Meter Dump"
            tempAppl.Sheets("Meter Dump").select()
            Wb.Sheets("Meter Dump").cells.copy()
            tempAppl.ActiveSheet.Paste()
            tempAppl.Range("A1").Select()

            'View none
            tempAppl.CutCopyMode = False

            ' CutCopyMode was cleared above to end the copy; the bar is then removed from the
            ' Excel instance that holds the new workbook.
            cbAddin = CType(tempAppl.CommandBars.Item(TOOLBAR_NAME), CommandBar)
            Try
                cbAddin.Delete()
            Catch ex As Exception
            End Try

            tempAppl = Nothing
            Return True

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes a control event to the sheet object named by SheetName; names are joined forms such
    ''' as "LossTesting", not sheet captions, and an unmatched name does nothing.
    ''' </summary>
    Public Sub Dispatch(ByVal SheetName As String, ByVal CtrlName As String)

        Select Case SheetName
            Case "LabelPrinting"
                m_labelprinting.Dispatch(CtrlName)
            Case "DataLogging"
                m_datalogging.Dispatch(CtrlName)
            Case "LossTesting"
                m_losstesting.Dispatch(CtrlName)
            Case "DataDump"
                m_datadump.Dispatch(CtrlName)
            Case "MeterReading"
                m_meterreading.Dispatch(CtrlName)
        End Select

    End Sub

    ' ************************************************
    ' FUNCTION: Finalize
    ' PURPOSE: Release all object references held by this module
    ' ARGUMENTS: None
    ' RETURNS: None
    ' ************************************************
    Public Sub Finalize()

        ' A Sub in a module runs only when called, so these references are released only when
        ' something calls it explicitly.
        m_Prefs = Nothing
        m_hidden = Nothing
        m_meterreading = Nothing
        m_datadump = Nothing
        m_labelprinting = Nothing
        m_datalogging = Nothing
        m_losstesting = Nothing
        m_tbMan = Nothing
        m_app = Nothing
        m_wbk = Nothing
        Sig = Nothing
        locRM = Nothing

    End Sub

    ''' <summary>
    ''' Shared by Workbook_Open, the window events and SetupKits to add, hide, restore and remove
    ''' toolbars.
    ''' </summary>
    Dim m_tbMan As ToolbarManager
    Dim m_app As Excel.Application
    Dim m_wbk As Excel.Workbook
    ''' <summary>
    ''' Settings store read and written by most routines here; created once in Workbook_Open.
    ''' </summary>
    Dim m_hidden As Hidden
    Dim m_meterreading As MeterReading
    Dim m_datadump As DataDump
    Dim m_labelprinting As LabelPrinting
    Dim m_datalogging As DataLogging
    Dim m_losstesting As LossTesting
    Dim m_Prefs As WelsaNix2000.PreferenceSettings
    ''' <summary>
    ''' Holds the Meter Reading picture captured in BeforeSave.
    ''' </summary>
    Dim m_oPic As stdole.IPictureDisp
    ''' <summary>
    ''' WithEvents lets AfterSave's Handles clause receive the event raised from WaitForSaved.
    ''' </summary>
    Private WithEvents Sig As SigClass
    Private locRM As ResourceManager

    ''' <summary>
    ''' Creates the resource manager, toolbar manager, preferences object and signal object in that
    ''' order; a failure is swallowed, leaving the later ones Nothing.
    ''' </summary>
    Sub New()
        Try

            locRM = New ResourceManager()
            m_tbMan = New ToolbarManager()
            m_Prefs = New WelsaNix2000.PreferenceSettings()
            Sig = New SigClass()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Wraps AfterSave as an event so the worker thread in WaitForSaved reaches the AfterSave
    ''' handler through Sig.
    ''' </summary>
    Public Class SigClass ' Signaling Class for Event
        'An event thet is fired when save is completed
        Public Event AfterSave()

        'Raises the AfterSave event
        Sub start()
            RaiseEvent AfterSave()
        End Sub

    End Class

    Public m_MeterPort As Integer
    Public m_MeterSpeed As Long
    Public m_PortSelected As Boolean
    Public m_PreviousConnectFail As Boolean
    ''' <summary>
    ''' Filled by GetProductID during Workbook_Open; paths are formed by appending directly to it,
    ''' as with the Custom subfolder.
    ''' </summary>
    Public m_AppDirectory As String
    Public m_ReleaseVersion As String
    Public m_LicenseNo As String
    Public m_HideExcelBars As Boolean
    Public m_AutoConnect As Boolean
    ''' <summary>
    ''' Set to 0 before the About form is shown; -1 afterwards makes Workbook_Open close the
    ''' workbook.
    ''' </summary>
    Public m_StartupState As Integer
    Public m_StartupPort As Integer
    Private m_IsSaving As Boolean
End Module
End Namespace
