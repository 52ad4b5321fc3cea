' Sets up the main form's menus and tool strips, then compares two loaded OTDR traces to find
' macrobend losses and writes them to a new Telcordia file. InitializeMenus fills in captions from
' localized resources, icons, tooltips, margins and drop-down contents, and restores saved choices
' from My.Settings. It then calls OTDR_DrawMenuBar and OTDR_DrawToolBar, so those run after every
' size set here. MacroBendAnalysis_Telcordia takes the first two loaded traces and puts the
' longer-wavelength one first. It loads three file objects and asks for an output name, then
' collects derived events and inserts them after their matching events in the output copy before
' saving it.
Imports Ionic.Zip
Imports System.IO
Imports ZedGraph
Imports Microsoft.VisualBasic.FileIO


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region " OTDR Software Inits "

    ''' <summary>
    ''' Captions mostly come from My.Resources, so they follow the active resource language; the
    ''' literal English strings further down do not change with it. All sizes and margins must be
    ''' set before the two redraw calls at the end.
    ''' </summary>
    Public Sub InitializeMenus()

        ' FromArgb(r, g, b) gives a fully opaque magenta. Assigning it as ImageTransparentColor
        ' makes pixels of exactly that colour in the toolbar icons draw as transparent.
        Dim MenuStripColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 255) ' start with 0xFF00FF off, then let images override as transparent
        ' The Padding arguments are left, top, right, bottom. This padding goes between the
        ' drop-down buttons, the left one only on the first button (TSB_Open), and the right one
        ' on the right-aligned connection status icon.
        Dim DefaultBetweenPadding As Padding = New Padding(5, 0, 5, 2)    'left, top, right, bottom
        Dim DefaultLeftPadding As Padding = New Padding(10, 0, 0, 2)
        Dim DefaultRightPadding As Padding = New Padding(5, 0, 5, 2)

        'Event Table Context Menu Items
        Button_AddEvent.Text = My.Resources.str_Add_Event
        Button_SetEventAsEOF.Text = My.Resources.str_Set_as_End
        Button_EventSetReceive.Text = My.Resources.str_Set_as_Receive_Fiber

        'Main Menu Strip -----------------------------------------------------------

        'File
        Menu_File.Text = My.Resources.str_File
        Menu_File_Open.Text = My.Resources.str_Open_Folder
        Menu_File_Print.Text = My.Resources.str_Print
        Menu_File_PrintPreview.Text = My.Resources.str_Print_Preview
        Menu_File_PrintBatch.Text = My.Resources.str_Print_Batch
        Menu_File_ExportCSV.Text = My.Resources.str_Export_CSV
        Menu_File_Exit.Text = My.Resources.str_Exit

        'Features
        Menu_Features_Bidirectional.Text = My.Resources.str_Bi__directional_Analysis
        Menu_Features_MacroBend.Text = My.Resources.str_Macrobend
        Menu_Features_FileTransfer.Text = My.Resources.str_File_Transfer
        Menu_Features_ReportLogo.Text = My.Resources.str_Set_Report_Logo
        Menu_Features_ClearReportLogo.Text = My.Resources.str_Clear_Report_Logo
        ' The simulator item is made visible unconditionally; its caption is not set here.
        Menu_Features_Simulator.Visible = True

        'Tools
        Menu_Tools.Text = My.Resources.str_Tools
        Menu_Tools_Download.Text = My.Resources.str_Download_Files
        Menu_Tools_SetDirectory.Text = My.Resources.str_Set_OTDR_File_Directory
        Menu_Tools_Connect.Text = My.Resources.str_Connect_to_Instrument

        'Help
        Menu_Help.Text = My.Resources.str_Help
        Menu_Help_7000AFirmwareUpdate.Text = My.Resources.str_Firmware_Upgrade
        Menu_Help_LoadResourceFiles.Text = My.Resources.str_Upload_Resource_Files
        Menu_Help_About.Text = My.Resources.str_About

        ' These two captions are hard-coded English rather than resource strings, so they stay the
        ' same in every language.
        Menu_Help_Tutorial.Text = "Show Dynamic Help Window"
        Menu_Help_Help.Text = "Manual"

        'Tool Strip ----------------------------------------------------------------
        TSB_Open.Margin = DefaultLeftPadding
        TSB_Open.Image = My.Resources.FolderOpen
        TSB_Open.ImageTransparentColor = MenuStripColor
        TSB_Open.ToolTipText = My.Resources.str_Select_File_Directory

        TSB_Print.Image = My.Resources.Printer
        TSB_Print.ImageTransparentColor = MenuStripColor
        TSB_Print.ToolTipText = My.Resources.str_Print_Report

        TSB_PrintPreview.Image = My.Resources.PrintPreviewIcon
        TSB_PrintPreview.ImageTransparentColor = MenuStripColor
        ' The print preview button gets an empty tooltip, unlike the buttons around it.
        TSB_PrintPreview.ToolTipText = ""


        TSB_Header.Image = My.Resources.HeaderIcon
        TSB_Header.ImageTransparentColor = MenuStripColor
        TSB_Header.ToolTipText = My.Resources.str_View_slash_Edit_Primary_Trace_Header

        TSB_Connect.Image = My.Resources.ConnectIcon
        TSB_Connect.ImageTransparentColor = MenuStripColor
        TSB_Connect.ToolTipText = My.Resources.str_Start_VI__Instrument_not_connected

        TSB_Download.Image = My.Resources.DownloadIcon
        TSB_Download.ImageTransparentColor = MenuStripColor

        TSB_DownloadLTS.Image = My.Resources.LTSMemDump
        ' Four-argument form with alpha 255; it is the same opaque magenta as MenuStripColor,
        ' written out explicitly.
        TSB_DownloadLTS.ImageTransparentColor = System.Drawing.Color.FromArgb(255, 255, 0, 255) ' VBMagenta 100% Alpha
        TSB_DownloadLTS.ToolTipText = "Download LTS-1500 Files"

        TSB_Upload.Image = My.Resources.UploadIcon
        TSB_Upload.ImageTransparentColor = MenuStripColor

        ' Margin is assigned twice here; the later Padding(2, 1, 0, 2) is the one that takes
        ' effect.
        TSB_IOR.Margin = DefaultBetweenPadding
        TSB_IOR.Text = "IOR"
        TSB_IOR.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        ' The index-of-refraction box is restored from the IORSave setting instead of starting
        ' blank.
        TSB_IOR_Box.Text = My.Settings.IORSave
        ' Adding a plain string creates a non-editable prompt item that sits above the edit box in
        ' the drop-down.
        TSB_IOR.DropDownItems.Add(My.Resources.str_Enter_New_Index_of_Refraction_)
        TSB_IOR.DropDownItems.Add(TSB_IOR_Box)
        TSB_IOR.ToolTipText = My.Resources.str_Set_Index_of_Refraction

        TSB_LossMode.Margin = DefaultBetweenPadding
        TSB_LossMode.Text = My.Resources.str_Loss_Mode
        TSB_LossMode.ToolTipText = My.Resources.str_Select_which_loss_measurement_mode_to_use
        TSB_LossMode_Hide.Text = My.Resources.str_2_Point
        TSB_LossMode_Splice.Text = My.Resources.str_Avg_Splice
        TSB_LossMode_LSA.Text = My.Resources.str_LSA_Splice
        TSB_LossMode.DropDownItems.Add(TSB_LossMode_Hide)
        TSB_LossMode.DropDownItems.Add(TSB_LossMode_Splice)
        TSB_LossMode.DropDownItems.Add(TSB_LossMode_LSA)

        ' "DbPerKm" and "2Point" both map to the 2 Point item. Any other value, including an empty
        ' setting, leaves all three loss-mode items unchecked. Or (not OrElse) evaluates both
        ' comparisons, which is harmless here.
        If My.Settings.LossMode = "DbPerKm" Or My.Settings.LossMode = "2Point" Then
            TSB_LossMode_Hide.CheckState = CheckState.Checked
        ElseIf My.Settings.LossMode = "Splice" Then
            TSB_LossMode_Splice.CheckState = CheckState.Checked
        ElseIf My.Settings.LossMode = "LSA" Then
            TSB_LossMode_LSA.CheckState = CheckState.Checked
        End If

        TSB_DBOffset.Margin = DefaultBetweenPadding
        TSB_DBOffset.Text = My.Resources.str_dB_Offset
        ' The dB offset always starts at "0" and is not read from settings, so an offset never
        ' carries over from a previous run.
        TSB_DBOffset_Box.Text = "0"
        TSB_DBOffset.DropDownItems.Add(My.Resources.str_Enter_dB_Offset_Applied_to_Primary_Trace)
        TSB_DBOffset.DropDownItems.Add(TSB_DBOffset_Box)
        TSB_DBOffset.ToolTipText = My.Resources.str_Enter_a_vertical_offset_to_apply_to_the_primary_trace

        TSB_Unit.Margin = DefaultBetweenPadding
        TSB_Unit.Text = My.Resources.str_Units
        TSB_Unit_Km.Text = My.Resources.str_Kilometers
        TSB_Unit_Kf.Text = My.Resources.str_Kilofeet
        TSB_Unit_Mi.Text = My.Resources.str_Miles
        TSB_Unit.DropDownItems.Add(TSB_Unit_Km)
        TSB_Unit.DropDownItems.Add(TSB_Unit_Kf)
        TSB_Unit.DropDownItems.Add(TSB_Unit_Mi)
        ' Kilometers is checked by default here regardless of any stored preference; the other two
        ' unit items start unchecked.
        TSB_Unit_Km.CheckState = CheckState.Checked
        TSB_Unit.ToolTipText = My.Resources.str_Select_whether_to_display_measurements_in_kilometers_or_kilofeet

        TSB_Zoom.Margin = DefaultBetweenPadding
        TSB_Zoom.Text = My.Resources.str_Zoom
        TSB_Zoom.ToolTipText = My.Resources.str_Select_an_instrument_matched_zoom_level

        ' None of the zoom levels is checked at this point.
        TSB_Zoom_1x.Text = "1x"
        TSB_Zoom_2x.Text = "2x"
        TSB_Zoom_4x.Text = "4x"
        TSB_Zoom_8x.Text = "8x"
        TSB_Zoom_16x.Text = "16x"
        TSB_Zoom.DropDownItems.Add(TSB_Zoom_1x)
        TSB_Zoom.DropDownItems.Add(TSB_Zoom_2x)
        TSB_Zoom.DropDownItems.Add(TSB_Zoom_4x)
        TSB_Zoom.DropDownItems.Add(TSB_Zoom_8x)
        TSB_Zoom.DropDownItems.Add(TSB_Zoom_16x)

        ' The connection status shows only its image, is pushed to the right end of the strip, and
        ' always starts in the disconnected state with a matching tooltip.
        TSB_ConnectionStatus.DisplayStyle = ToolStripItemDisplayStyle.Image
        TSB_ConnectionStatus.Image = My.Resources.Disconnected
        TSB_ConnectionStatus.ImageTransparentColor = MenuStripColor
        TSB_ConnectionStatus.Alignment = ToolStripItemAlignment.Right
        TSB_ConnectionStatus.Margin = DefaultRightPadding
        TSB_ConnectionStatus.ToolTipText = My.Resources.str_Disconnected

        ' First Zoom Textbox Strip

        ScaleLabel.TextAlign = ContentAlignment.MiddleRight
        ScaleLabel.Padding = New Padding(20, 1, 0, 2)
        ScaleLabel.Size = New System.Drawing.Size(108, 22)

        ' MaxLength 5 limits each scale, pass and span box to five typed characters, e.g. "-12.5"
        ' or "100.0".
        ScaleMinTextBox.MaxLength = 5
        ScaleMinTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        ScaleMinTextBox.BorderStyle = BorderStyle.FixedSingle
        ScaleMinTextBox.Size = New System.Drawing.Size(35, 25)

        ScaleMaxTextBox.MaxLength = 5
        ScaleMaxTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        ScaleMaxTextBox.BorderStyle = BorderStyle.FixedSingle
        ScaleMaxTextBox.Size = New System.Drawing.Size(35, 25)

        PassLabel.TextAlign = ContentAlignment.MiddleRight
        PassLabel.Padding = New Padding(20, 0, 0, 0)
        PassLabel.Size = New System.Drawing.Size(86, 22)

        PassMinTextBox.Size = New System.Drawing.Size(35, 25)
        PassMinTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        PassMinTextBox.BorderStyle = BorderStyle.FixedSingle
        PassMinTextBox.MaxLength = 5

        PassMaxTextBox.Size = New System.Drawing.Size(35, 25)
        PassMaxTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        PassMaxTextBox.BorderStyle = BorderStyle.FixedSingle
        PassMaxTextBox.MaxLength = 5

        SpanLabel.Size = New System.Drawing.Size(62, 22)
        SpanLabel.Padding = New Padding(20, 0, 0, 0)
        SpanLabel.TextAlign = ContentAlignment.MiddleRight

        SpanBeginTextBox.Size = New System.Drawing.Size(35, 25)
        SpanBeginTextBox.BorderStyle = BorderStyle.FixedSingle
        SpanBeginTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        SpanBeginTextBox.MaxLength = 5

        SpanEndTextBox.Size = New System.Drawing.Size(35, 25)
        SpanEndTextBox.BorderStyle = BorderStyle.FixedSingle
        SpanEndTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        SpanEndTextBox.MaxLength = 5

        ' The left margin of 20 separates the span boxes from the AutoSize and PowerTilt toggles
        ' that follow.
        Seperator.Margin = New Padding(20, 1, 0, 2)

        AutoSizeButton.Size = New System.Drawing.Size(62, 22)
        AutoSizeButton.DisplayStyle = ToolStripItemDisplayStyle.Text
        ' With CheckOnClick, each click flips the Checked state, so AutoSizeButton works as a
        ' toggle; PowerTilt below behaves the same way.
        AutoSizeButton.CheckOnClick = True

        PowerTilt.Size = New System.Drawing.Size(58, 22)
        PowerTilt.Margin = New Padding(2, 1, 0, 2)
        PowerTilt.DisplayStyle = ToolStripItemDisplayStyle.Text
        PowerTilt.CheckOnClick = True

        ' Second Tool Strip - TLS Tab
        TSB_TLS_SaveAsButton.Text = "Save Script As"
        ' Each TLS script button gets a 20-pixel left margin so the three read as separate
        ' actions.
        TSB_TLS_SaveAsButton.Margin = New System.Windows.Forms.Padding(20, 1, 0, 2)

        TSB_TLS_LoadButton.Text = "Load Script"
        TSB_TLS_LoadButton.Margin = New System.Windows.Forms.Padding(20, 1, 0, 2)

        TSB_TLS_ClearButton.Text = "Clear Script"
        TSB_TLS_ClearButton.Margin = New System.Windows.Forms.Padding(20, 1, 0, 2)


        ' Second Tool Strip - LTS-1500
        TSB_LTS_JumpToLabel.Margin = New Padding(15, 1, 0, 2)
        TSB_LTS_JumpToTextBox.BorderStyle = BorderStyle.FixedSingle
        TSB_LTS_JumpToTextBox.Width = 40
        ' MaxLength 4 allows file numbers up to 9999 to be typed; the box starts at "0".
        TSB_LTS_JumpToTextBox.MaxLength = 4
        TSB_LTS_JumpToTextBox.ToolTipText = "Enter a file number to jump to."
        TSB_LTS_JumpToTextBox.TextBoxTextAlign = HorizontalAlignment.Center
        TSB_LTS_JumpToTextBox.Text = "0"


        TSB_LTS_ShowWavelengthsLabel.Margin = New Padding(15, 1, 0, 2)

        ' All six wavelength filters start checked, so every wavelength is shown until the user
        ' clicks one off; each click toggles it.
        TSB_LTS_chk850.Text = "850nm"
        TSB_LTS_chk850.CheckOnClick = True
        TSB_LTS_chk850.Checked = True
        TSB_LTS_chk850.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_LTS_chk850.Margin = New Padding(5, 1, 0, 2)

        TSB_LTS_chk1300.Text = "1300nm"
        TSB_LTS_chk1300.CheckOnClick = True
        TSB_LTS_chk1300.Checked = True
        TSB_LTS_chk1300.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_LTS_chk1300.Margin = New Padding(5, 1, 0, 2)

        TSB_LTS_chk1310.Text = "1310nm"
        TSB_LTS_chk1310.CheckOnClick = True
        TSB_LTS_chk1310.Checked = True
        TSB_LTS_chk1310.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_LTS_chk1310.Margin = New Padding(5, 1, 0, 2)


        TSB_LTS_chk1490.Text = "1490nm"
        TSB_LTS_chk1490.CheckOnClick = True
        TSB_LTS_chk1490.Checked = True
        TSB_LTS_chk1490.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_LTS_chk1490.Margin = New Padding(5, 1, 0, 2)

        TSB_LTS_chk1550.Text = "1550nm"
        TSB_LTS_chk1550.CheckOnClick = True
        TSB_LTS_chk1550.Checked = True
        TSB_LTS_chk1550.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_LTS_chk1550.Margin = New Padding(5, 1, 0, 2)

        TSB_LTS_chk1625.Text = "1625nm"
        TSB_LTS_chk1625.CheckOnClick = True
        TSB_LTS_chk1625.Checked = True
        TSB_LTS_chk1625.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_LTS_chk1625.Margin = New Padding(5, 1, 0, 2)

        TSB_LTS_ViewLabel.Margin = New Padding(15, 1, 0, 2)

        ' The view button's caption starts as the absolute power view.
        TSB_LTS_ViewButton.Text = "Absolute (dBm)"


        'Second Toolbar
        OTDR_DrawMenuBar()      'Redraws the zoom textboxes and connection status to be the correct size.
        OTDR_DrawToolBar()      'Redraws some toolbar items

        ' The light blue back colour is set after the redraw calls, as the last step.
        Me.BackColor = Color.LightBlue
    End Sub

#End Region


#Region " Macrobend "

    ''' <summary>
    ''' Precondition: LoadedTraces must hold OTDR_Trace_Class entries at indexes 1 and 2. DirectCast
    ''' throws InvalidCastException if either holds another type. The output is written only if the
    ''' user confirms a save name.
    ''' </summary>
    Public Sub MacroBendAnalysis_Telcordia()

        ' The threshold is compared against EventLoss divided by 1000, so it is in the same
        ' unscaled loss unit.
        Dim MacroBendFailureThreshold As Double = My.Settings.PassFailThreshMacro
        ' A Microsoft.VisualBasic.Collection is 1-based, which is why the insertion loop below
        ' runs from 1 to Count.
        Dim MacrobendEvents As New Collection

        Dim OriginalFilePath As OTDR_Trace_Class = DirectCast(OTDR.Graph.LoadedTraces(1), OTDR_Trace_Class)
        Dim BendTestFilePath As OTDR_Trace_Class = DirectCast(OTDR.Graph.LoadedTraces(2), OTDR_Trace_Class)

        'check the wavelength of both files
        If OriginalFilePath.WavelengthInPicometers < BendTestFilePath.WavelengthInPicometers Then

            ' Swapping ensures the "original" trace is the longer-wavelength one. E.g. traces of
            ' 1310000 pm and 1550000 pm end with the 1550000 pm trace as OriginalFilePath and the
            ' 1310000 pm trace as BendTestFilePath.
            Dim temp As OTDR_Trace_Class = BendTestFilePath
            BendTestFilePath = OriginalFilePath
            OriginalFilePath = temp

        End If

        ' SorOut is a separate object built from the same path as Sor1, so it starts with the same
        ' events. It can receive insertions while Sor1 stays unchanged for the comparison.
        Dim Sor1 As New Telcordia_SR4731_File(OriginalFilePath.FilePath)
        Dim Sor2 As New Telcordia_SR4731_File(BendTestFilePath.FilePath)
        Dim SorOut As New Telcordia_SR4731_File(OriginalFilePath.FilePath)

        ' Each file is loaded before any KeyEventsBlock is read below.
        Sor1.Load()
        Sor2.Load()
        SorOut.Load()


        'save the result under a new filename chosen by the user
        SaveFileDialog1.Filter = "Telcordia File|*.sor"
        ' The dialog opens in the folder that contains the primary trace.
        SaveFileDialog1.InitialDirectory = Directory.GetParent(OTDR.Graph.PrimaryTrace.FilePath).ToString

        ' On Cancel, nothing is compared or saved; the three loaded objects are simply discarded.
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' FilePath is switched to the chosen name before the final Save call, so the new
            ' events go to the chosen file.
            SorOut.FilePath = SaveFileDialog1.FileName


            'loop through each event in the original file (GOOD)
            'is anything in the original file missing from the "bent" file?
            'if new events are introduced, check if that falls within thresh of LED and if so, notify user.
            Dim isPartOfEvent As Boolean = False

            ' Each event in the longer-wavelength file is either excluded by the three code tests
            ' below, matched against nearby events of the other file, or considered as a
            ' standalone event.
            For i As Integer = 0 To Sor1.KeyEventsBlock.Events.Length - 1
                ' isPartOfEvent is reset per event, so a match found for an earlier event cannot
                ' suppress the standalone check for this one.
                isPartOfEvent = False
                Dim NewEvent As Boolean = False

                ' Setting NewEvent skips the whole block below. An event excluded here is never
                ' matched and never added as a standalone macrobend event.
                If Sor1.KeyEventsBlock.Events(i).EventCode(1) = "E"c Then  'If this event is not a reflective event...
                    NewEvent = True
                End If

                ' Events coded "1A" are excluded the same way.
                If Sor1.KeyEventsBlock.Events(i).EventCode(0) = "1"c And Sor1.KeyEventsBlock.Events(i).EventCode(1) = "A"c Then   'If this event is the LED and no reflective event...
                    NewEvent = True
                End If

                ' A code starting with '1' or '2' together with a reflectance of exactly 0 also
                ' excludes the event.
                If (Sor1.KeyEventsBlock.Events(i).EventCode(0) = "1"c Or Sor1.KeyEventsBlock.Events(i).EventCode(0) = "2"c) And Sor1.KeyEventsBlock.Events(i).EventReflectance = 0 Then  'If this event is reflective and reflectance = 0
                    NewEvent = True
                End If

                If Not NewEvent Then
                    ' Every event of the shorter-wavelength file is scanned; more than one may
                    ' fall inside the window.
                    For j As Integer = 0 To Sor2.KeyEventsBlock.Events.Length - 1

                        Dim EventLocation1 As Integer = CInt(Sor1.KeyEventsBlock.Events(i).DataPointIndex)
                        Dim EventLocation2 As Integer = CInt(Sor2.KeyEventsBlock.Events(j).DataPointIndex)

                        ' The comparisons are strict, so a match must be within 7 data points on
                        ' either side. For an event at index 100, bend events at 93 through 107
                        ' match, while 92 and 108 do not.
                        If EventLocation2 > EventLocation1 - 8 And EventLocation2 < EventLocation1 + 8 Then   'If this is part of the original event...

                            isPartOfEvent = True
                            ' Both losses are divided by 1000 before being compared with the
                            ' threshold. E.g. EventLoss 800 becomes 0.8.
                            Dim loss1 As Double = Sor1.KeyEventsBlock.Events(i).EventLoss / 1000
                            Dim loss2 As Double = Sor2.KeyEventsBlock.Events(j).EventLoss / 1000

                            ' DeltaLoss is positive when the longer wavelength lost more at this
                            ' spot.
                            Dim DeltaLoss As Double = loss1 - loss2     'If the splices were not pretty much the same, notify installer


                            'Only add the event if the DeltaLoss is above the FAILURE threshold (user input) and the loss in the new event is positive.
                            If loss1 > loss2 AndAlso DeltaLoss > MacroBendFailureThreshold Then

                                'Create a new event showing the loss difference (x1000)
                                Dim macrobendEvent As New Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent
                                ' Worked case: loss1 0.80, loss2 0.30 and threshold 0.25 give
                                ' DeltaLoss 0.50 > 0.25, so an event is created here. A nearby
                                ' match that fails the test hits Exit For, which stops scanning
                                ' later bend events for this original event. Passing matches do
                                ' not exit, so several bend events in the window can each add a
                                ' copy.
                                macrobendEvent.AttenuationCoefficientLeadInFiber = Sor1.KeyEventsBlock.Events(i).AttenuationCoefficientLeadInFiber
                                macrobendEvent.DataPointIndex = Sor1.KeyEventsBlock.Events(i).DataPointIndex
                                macrobendEvent.dBPerKm = 0
                                macrobendEvent.DistanceInKmX1000 = Sor1.KeyEventsBlock.Events(i).DistanceInKmX1000
                                ' Every derived event gets the code "0M9999", which distinguishes
                                ' it from the copied original.
                                macrobendEvent.EventCode(0) = "0"c
                                macrobendEvent.EventCode(1) = "M"c
                                macrobendEvent.EventCode(2) = "9"c
                                macrobendEvent.EventCode(3) = "9"c
                                macrobendEvent.EventCode(4) = "9"c
                                macrobendEvent.EventCode(5) = "9"c
                                ' The difference is scaled back by 1000 and rounded by CShort, so
                                ' 0.50 becomes 500. A difference over 32.767 overflows Short and
                                ' throws OverflowException.
                                macrobendEvent.EventLoss = CShort(DeltaLoss * 1000)     'loss1 - loss2
                                macrobendEvent.EventNumber = Sor1.KeyEventsBlock.Events(i).EventNumber
                                macrobendEvent.EventPropagationTime = Sor1.KeyEventsBlock.Events(i).EventPropagationTime
                                macrobendEvent.EventReflectance = Sor1.KeyEventsBlock.Events(i).EventReflectance
                                macrobendEvent.LossMeasurementTechnique(0) = Sor1.KeyEventsBlock.Events(i).LossMeasurementTechnique(0)
                                macrobendEvent.LossMeasurementTechnique(1) = Sor1.KeyEventsBlock.Events(i).LossMeasurementTechnique(1)
                                macrobendEvent.MarkerLocations = Sor1.KeyEventsBlock.Events(i).MarkerLocations
                                macrobendEvent.PassFail = Sor1.KeyEventsBlock.Events(i).PassFail
                                ' Two-point loss and dB/km are zeroed because the event carries
                                ' only the loss difference.
                                macrobendEvent.TwoPointLoss = 0

                                MacrobendEvents.Add(macrobendEvent)

                            Else

                                Exit For

                            End If

                        End If

                    Next

                    'if the new event is not reflective or the LED, alert installer
                    'Need to do this to new file. Conditions: Exists in neither, and soo says 1A or 1E or reflectance > 0 (LED or R or PT)
                    If (Not isPartOfEvent) AndAlso ((Sor1.KeyEventsBlock.Events(i).EventLoss / 1000) >= MacroBendFailureThreshold) Then
                        'Add event to collection
                        Dim macrobendEvent As New Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent
                        ' Reached when no event of the other file fell within the window and the
                        ' event's own loss meets the threshold. Here the comparison is >= rather
                        ' than >, so with threshold 0.25 an EventLoss of 250 qualifies.
                        macrobendEvent.AttenuationCoefficientLeadInFiber = Sor1.KeyEventsBlock.Events(i).AttenuationCoefficientLeadInFiber
                        macrobendEvent.DataPointIndex = Sor1.KeyEventsBlock.Events(i).DataPointIndex
                        macrobendEvent.dBPerKm = 0
                        macrobendEvent.DistanceInKmX1000 = Sor1.KeyEventsBlock.Events(i).DistanceInKmX1000
                        macrobendEvent.EventCode(0) = "0"c
                        macrobendEvent.EventCode(1) = "M"c
                        macrobendEvent.EventCode(2) = "9"c
                        macrobendEvent.EventCode(3) = "9"c
                        macrobendEvent.EventCode(4) = "9"c
                        macrobendEvent.EventCode(5) = "9"c
                        ' Unlike the matched case, the original loss is copied unchanged rather
                        ' than replaced by a difference.
                        macrobendEvent.EventLoss = Sor1.KeyEventsBlock.Events(i).EventLoss
                        macrobendEvent.EventNumber = Sor1.KeyEventsBlock.Events(i).EventNumber
                        macrobendEvent.EventPropagationTime = Sor1.KeyEventsBlock.Events(i).EventPropagationTime
                        macrobendEvent.EventReflectance = Sor1.KeyEventsBlock.Events(i).EventReflectance
                        macrobendEvent.LossMeasurementTechnique(0) = Sor1.KeyEventsBlock.Events(i).LossMeasurementTechnique(0)
                        macrobendEvent.LossMeasurementTechnique(1) = Sor1.KeyEventsBlock.Events(i).LossMeasurementTechnique(1)
                        macrobendEvent.MarkerLocations = Sor1.KeyEventsBlock.Events(i).MarkerLocations
                        macrobendEvent.PassFail = Sor1.KeyEventsBlock.Events(i).PassFail
                        macrobendEvent.TwoPointLoss = 0

                        MacrobendEvents.Add(macrobendEvent)
                        'Note that this event is not marked as part of the original event, so it is later NOT going to be marked as PART in the OUTPUT file.
                        'corresponding bend event is not marked but is added for other to see.
                        'treat event as a standalone event in the output file.

                    End If
                End If
            Next

            'we will add all the new events. Need to insert them into the new file (Sor Out)
            For i As Integer = 1 To MacrobendEvents.Count

                ' Collection items come back as Object and need the cast. Every collected item has
                ' this type, so the cast does not fail.
                Dim EventToInsert As Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent = DirectCast(MacrobendEvents(i), Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent)


                ' Each derived event copied its DataPointIndex from a Sor1 event, and SorOut was
                ' loaded from the same path. Normally the first event with that index is the
                ' original, and the new event goes right after it. Exit For stops the scan as soon
                ' as the insert is done. If two derived events share an index, the later one lands
                ' directly after the original, ahead of the earlier insertion. An event with no
                ' equal index is dropped silently.
                For j As Integer = 0 To SorOut.KeyEventsBlock.Events.Length - 1

                    If EventToInsert.DataPointIndex = SorOut.KeyEventsBlock.Events(j).DataPointIndex Then
                        SorOut.KeyEventsBlock.Insert(j + 1, EventToInsert)
                        Exit For
                    End If

                Next

            Next

            ' Save runs only inside the OK branch, after all insertions, so the chosen file
            ' receives the complete set of derived events.
            SorOut.Save()
        End If


    End Sub

#End Region

End Class
