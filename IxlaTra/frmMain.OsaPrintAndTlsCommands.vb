' Builds and prints a one-page OCA certification report from the StatsExpanded grid, and runs the
' panel that assembles TLS command scripts. Choosing a command in TLS_Command_ComboBox relabels
' and enables the parameter boxes, then TLS_CheckInput decides whether the add buttons may be
' used; every edit to boxes 1 to 3 repeats that check. AddToScriptOrSub turns the current command
' and its parameters into a call string, records it once in the command history list, and appends
' it as a new line to the main script or to one of the three sub boxes. The run button toggles
' between starting RunScript with all four boxes read-only and setting ScriptInterruptFlag before
' aborting RunScriptThread. UpdateScriptTextHighlight selects a span of a script box and pumps
' pending events so the selection is repainted.
Imports System.Threading
Imports System.IO

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	'Global Variables for OSA data

	'Global Variable for the Script Thread

#Region "Auto Print Functionality"
	''' <summary>
	''' Draws the optional logo, the header and the title, then a table with one header row from the
	''' StatsExpanded column headers and one row per channel, plus a blank Notes column on the
	''' right. The whole report goes on one page: HasMorePages is set to False at the end whatever
	''' the channel count.
	''' </summary>
	Public Sub OSA_PrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles OSA_PrintDocument.PrintPage
		Dim Col_Locations As New ArrayList
		Dim Col_Widths As New ArrayList
		Dim Current_Col As Int16
		Dim y_curser As Int16
		Dim cell_height As Int16
		Dim Current_Rect As Rectangle
		Dim Current_Font As Font
		Dim Font_10 As New Font("Ariel", 6, FontStyle.Regular, GraphicsUnit.Point)
		Dim Font_14 As New Font("Ariel", 8, FontStyle.Regular, GraphicsUnit.Point)

		'sets default properties
		Dim SB As SolidBrush

		'logo
		Dim img As Drawing.Bitmap
		Dim imwh As Object
		Dim imht As Object
		Dim ratio As Double

		Dim Header_TextLine As String
		Dim Last_Col As Int16

		Dim CurrentGraphic As Graphics
		CurrentGraphic = Me.CreateGraphics
		CurrentGraphic.Dispose()

		' With exactly 18 channels the table uses the 8-point font, 16-unit rows and a start
		' height of 30. Any other count uses the 6-point font, 10-unit rows and a start height of
		' 15. For example, 18 channels give a header row plus 18 rows, 19 * 16 = 304 units of
		' table height.
		If OSAFileData.NumChannels = 18 Then
			Current_Font = Font_14
			cell_height = 16
			y_curser = 30
		Else
			Current_Font = Font_10
			cell_height = 10
			y_curser = 15
		End If

		'logo file
		If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\logo") Then
			' Any failure while loading or drawing the logo is swallowed so that the report still
			' prints without it. The Finally block disposes the bitmap only if it was created.
			Try
				img = New Bitmap(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\logo")

				imwh = img.Width
				imht = img.Height
				' The aspect ratio keeps the logo in proportion at its fixed height of 30. For
				' example, a 200x100 image gives a ratio of 2.0 and is drawn 60 wide.
				ratio = imwh / imht

				imht = 30 'hard coded value (this Is the height of the logo)
				imwh = Convert.ToInt32(imht * ratio)
				e.Graphics.DrawImage(img, 20, y_curser, imwh, imht)

			Catch ex As Exception

			Finally
				If img IsNot Nothing Then img.Dispose()
			End Try

		End If

		' The header is drawn at x 320 on the same line as the logo. The cursor then drops 37
		' units for the title.
		OSA_PrintDocument_PrintPage_Header(320, y_curser, e)
		y_curser = y_curser + 37

		SB = New SolidBrush(Color.FromArgb(20, 60, 144))
		Using TitleFont As New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point)
			e.Graphics.DrawString("OCA Certification Report", TitleFont, SB, 20, y_curser)
		End Using
		SB.Dispose()

		' This is called before the grid is read below, so whatever it puts into StatsExpanded is
		' what gets printed.
		PopulateExtendedStatsTable()

		' The gap below the title grows with the larger 18-channel layout: 58 units instead of 38.
		If OSAFileData.NumChannels = 18 Then
			y_curser = y_curser + 58
		Else
			y_curser = y_curser + 38
		End If

		Col_Locations.Clear()
		Col_Widths.Clear()

		' There are seven columns, and each one starts where the previous one ends. The first is
		' 50 wide, giving x positions 20, 70, 150, 230, 310, 390 and 470. The seventh ends at 550,
		' which is where the Notes column begins.
		Col_Locations.Add(20)
		Col_Widths.Add(50)
		Col_Locations.Add(Col_Locations(Col_Locations.Count - 1) + Col_Widths(Col_Widths.Count - 1))
		Col_Widths.Add(80)
		Col_Locations.Add(Col_Locations(Col_Locations.Count - 1) + Col_Widths(Col_Widths.Count - 1))
		Col_Widths.Add(80)
		Col_Locations.Add(Col_Locations(Col_Locations.Count - 1) + Col_Widths(Col_Widths.Count - 1))
		Col_Widths.Add(80)
		Col_Locations.Add(Col_Locations(Col_Locations.Count - 1) + Col_Widths(Col_Widths.Count - 1))
		Col_Widths.Add(80)
		Col_Locations.Add(Col_Locations(Col_Locations.Count - 1) + Col_Widths(Col_Widths.Count - 1))
		Col_Widths.Add(80)
		Col_Locations.Add(Col_Locations(Col_Locations.Count - 1) + Col_Widths(Col_Widths.Count - 1))
		Col_Widths.Add(80)

		Current_Col = 0
		' Each grid column takes the next of the seven layout slots, so the grid is expected to
		' have no more than seven columns.
		For Each CurrentColumn As DataGridViewColumn In StatsExpanded.Columns
			Header_TextLine = CurrentColumn.HeaderText

			' The abbreviated grid headings are spelled out on the printed page.
			If Header_TextLine = "Ch" Then
				Header_TextLine = "Channel"
			End If

			If Header_TextLine = "Min Pow" Then
				Header_TextLine = "Min Power"
			End If

			If Header_TextLine = "Max Pow" Then
				Header_TextLine = "Max Power"
			End If

			Current_Rect = New Rectangle(Col_Locations(Current_Col), y_curser, Col_Widths(Current_Col), cell_height)
			e.Graphics.FillRectangle(Brushes.LightGray, Current_Rect)
			e.Graphics.DrawRectangle(Pens.Black, Current_Rect)
			Using TextBrush As New SolidBrush(CurrentColumn.InheritedStyle.ForeColor)
				' Header text keeps the column's inherited fore colour and uses the shared
				' oStringFormat for alignment.
				e.Graphics.DrawString(Header_TextLine, Current_Font, TextBrush, Current_Rect, oStringFormat)
			End Using
			Current_Col = Current_Col + 1
		Next

		' The Notes heading is not a grid column. It sits at x 550 and is 270 wide, so it reaches
		' 820.
		Current_Rect = New Rectangle(Col_Locations(6) + Col_Widths(6), y_curser, 270, cell_height)
		e.Graphics.FillRectangle(Brushes.LightGray, Current_Rect)
		e.Graphics.DrawRectangle(Pens.Black, Current_Rect)
		e.Graphics.DrawString("Notes", Current_Font, Brushes.Black, Current_Rect, oStringFormat)

		' Rows 0 to NumChannels - 1 of StatsExpanded are printed, so the grid must hold at least
		' that many rows. The cursor moves down before each row is drawn, so the first data row
		' sits just under the header.
		For RowsCount = 0 To OSAFileData.NumChannels - 1
			y_curser = y_curser + cell_height
			Current_Col = 0
			For Each CurrentCell As DataGridViewCell In StatsExpanded.Rows(RowsCount).Cells
				' The first column is always shaded grey. Other cells alternate by row: odd rows
				' are light blue and even rows are white. For example, RowsCount 1, the second
				' printed row, is blue.
				If CurrentCell.ColumnIndex = 0 Then
					SB = New SolidBrush(Color.FromArgb(255, 224, 223, 227))
				ElseIf RowsCount Mod 2 <> 0 Then
					SB = New SolidBrush(Color.FromArgb(255, 230, 230, 255))
				Else
					SB = New SolidBrush(Color.FromArgb(255, 255, 255, 255))
				End If
				Current_Rect = New Rectangle(Col_Locations(Current_Col), y_curser, Col_Widths(Current_Col), cell_height)
				e.Graphics.FillRectangle(SB, Current_Rect)
				e.Graphics.DrawRectangle(Pens.Black, Current_Rect)
				' The text rectangle is nudged down one unit inside the already drawn cell border.
				Current_Rect.Y = Current_Rect.Y + 1
				Using TextBrush As New SolidBrush(CurrentCell.InheritedStyle.ForeColor)
					' Every printed cell must have a value, because its Value is turned into text
					' with ToString.
					e.Graphics.DrawString(CurrentCell.Value.ToString, Current_Font, TextBrush, Current_Rect, oStringFormat)
				End Using
				SB.Dispose()
				Current_Col = Current_Col + 1
			Next

			' The Notes cell for each row is left empty but gets the same alternating shade as the
			' data cells.
			If RowsCount Mod 2 <> 0 Then
				SB = New SolidBrush(Color.FromArgb(255, 230, 230, 255))
			Else
				SB = New SolidBrush(Color.FromArgb(255, 255, 255, 255))
			End If
			Current_Rect = New Rectangle(Col_Locations(6) + Col_Widths(6), y_curser, 270, cell_height)
			e.Graphics.FillRectangle(SB, Current_Rect)
			e.Graphics.DrawRectangle(Pens.Black, Current_Rect)
			SB.Dispose()
		Next

		Font_10.Dispose()
		Font_14.Dispose()

		e.HasMorePages = False
	End Sub

	Public Sub OSA_Print()
		If OSA_PrintDialog.ShowDialog() = DialogResult.OK Then
			Dim C2 As New ArrayList
		End If
	End Sub

	''' <summary>
	''' Errors raised while showing the preview are shown to the user as a message instead of being
	''' thrown to the caller.
	''' </summary>
	Public Sub OSA_PrintPreview()
		Try
			OSA_PrintPreviewDialog.ShowDialog()
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

#End Region

#Region "TMPL Support Functions"
	''' <summary>
	''' The menu is rebuilt from scratch: the top-level items and both drop-downs are cleared before
	''' the same items are re-added, so repeated calls do not duplicate entries. The form and the
	''' TLS tab page are also given the same background colour.
	''' </summary>
	Public Sub TLS_DrawMenuBar()
		MainMenu.Items.Clear()

		Menu_File.DropDownItems.Clear()

		Menu_File.DropDownItems.Add(Menu_File_Open)
		Menu_File.DropDownItems.Add(New ToolStripSeparator)
		Menu_File.DropDownItems.Add(Menu_File_SaveScript)
		Menu_File.DropDownItems.Add(Menu_File_LoadScript)
		Menu_File.DropDownItems.Add(Menu_File_ClearScript)
		Menu_File.DropDownItems.Add(New ToolStripSeparator)
		Menu_File.DropDownItems.Add(Menu_File_Exit)

		MainMenu.Items.Add(Menu_File)

		Menu_Help.DropDownItems.Clear()

		Menu_Help.DropDownItems.Add(Menu_Help_Help)
		Menu_Help.DropDownItems.Add(Menu_Help_About)

		MainMenu.Items.Add(Menu_Help)

		BackColor = Color.FromArgb(225, 210, 210)
		TLS_Tab_Page.BackColor = Color.FromArgb(225, 210, 210)
	End Sub

	''' <summary>
	''' Items are appended without clearing the strip first, so each call adds another set of
	''' buttons. Open lands at index 0, the separator at 1, and Save As, Load and Clear at 2 to 4.
	''' </summary>
	Public Sub TLS_DrawToolBar()
		MainToolStrip.Items.Add(TSB_Open)

		MainToolStrip.Items.Add(New ToolStripSeparator)

		MainToolStrip.Items.Add(TSB_TLS_SaveAsButton)
		MainToolStrip.Items.Add(TSB_TLS_LoadButton)
		MainToolStrip.Items.Add(TSB_TLS_ClearButton)

	End Sub

	''' <summary>
	''' The clicked button is identified by its position in MainToolStrip, which depends on the
	''' order that TLS_DrawToolBar adds the items.
	''' </summary>
	Public Sub TLS_ToolBarClickHandler(ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
		Dim FileSavedCorrectly As Boolean
		Dim FileLoadedCorrectly As Boolean

		If MainToolStrip.Items(0).Equals(e.ClickedItem) Then
			'open
		ElseIf MainToolStrip.Items(1).Equals(e.ClickedItem) Then
		End If

	End Sub

	''' <summary>
	''' The four add buttons always share one enabled state, set here or in DisableAddButtons.
	''' </summary>
	Public Sub EnableAddButtons()
		TLS_AddToScript_Button.Enabled = True
		TLS_AddToSub1_Button.Enabled = True
		TLS_AddToSub2_Button.Enabled = True
		TLS_AddToSub3_Button.Enabled = True
	End Sub
	Public Sub DisableAddButtons()
		TLS_AddToScript_Button.Enabled = False
		TLS_AddToSub1_Button.Enabled = False
		TLS_AddToSub2_Button.Enabled = False
		TLS_AddToSub3_Button.Enabled = False
	End Sub

	''' <summary>
	''' Combo indexes map to commands as follows: 0 to 2 take a channel, 3 is power, 4 is dwell, 10
	''' is setup-and-fire, 11 is wait, and 5 to 9 and 12 to 15 take no parameters. Parameterised
	''' commands start with the add buttons off, while parameterless ones enable them straight away.
	''' Parameter 4 is disabled in every branch.
	''' </summary>
	Public Sub TLS_Command_ComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_Command_ComboBox.SelectedIndexChanged

		If TLS_Command_ComboBox.SelectedIndex = 0 Or TLS_Command_ComboBox.SelectedIndex = 1 Or TLS_Command_ComboBox.SelectedIndex = 2 Then 'channel
			'SetCurrent 0-->SetBeginning
			'SetCurrent 1-->SetEnding
			'SetCurrent 2-->SetCurrent
			DisableAddButtons()
			TLS_Parameter1_Label.Text = "Channel #"
			TLS_Parameter1_TextBox.Enabled = True
			TLS_Parameter2_Label.Text = "Parameter 2: N/A"
			TLS_Parameter2_TextBox.Enabled = False
			TLS_Parameter3_Label.Text = "Parameter 3: N/A"
			TLS_Parameter3_TextBox.Enabled = False
			TLS_Parameter4_Label.Text = "Parameter 4: N/A"
			TLS_Parameter4_TextBox.Enabled = False

		ElseIf TLS_Command_ComboBox.SelectedIndex = 3 Then 'power
			'SetPower
			DisableAddButtons()
			TLS_AddToScript_Button.Enabled = False
			TLS_Parameter1_Label.Text = "Power Level (dB*100, 800-1400)"
			TLS_Parameter1_TextBox.Enabled = True
			TLS_Parameter2_Label.Text = "Parameter 2: N/A"
			TLS_Parameter2_TextBox.Enabled = False
			TLS_Parameter3_Label.Text = "Parameter 3: N/A"
			TLS_Parameter3_TextBox.Enabled = False
			TLS_Parameter4_Label.Text = "Parameter 4: N/A"
			TLS_Parameter4_TextBox.Enabled = False

		ElseIf TLS_Command_ComboBox.SelectedIndex = 4 Then 'dwell time
			'SetDwell
			DisableAddButtons()
			TLS_Parameter1_Label.Text = "Dwell Time (in 100ths of a second)"
			TLS_Parameter1_TextBox.Enabled = True
			TLS_Parameter2_Label.Text = "Parameter 2: N/A"
			TLS_Parameter2_TextBox.Enabled = False
			TLS_Parameter3_Label.Text = "Parameter 3: N/A"
			TLS_Parameter3_TextBox.Enabled = False
			TLS_Parameter4_Label.Text = "Parameter 4: N/A"
			TLS_Parameter4_TextBox.Enabled = False

		ElseIf TLS_Command_ComboBox.SelectedIndex = 5 Or
				TLS_Command_ComboBox.SelectedIndex = 6 Or
				TLS_Command_ComboBox.SelectedIndex = 7 Or
				TLS_Command_ComboBox.SelectedIndex = 8 Or
				TLS_Command_ComboBox.SelectedIndex = 9 Or
				TLS_Command_ComboBox.SelectedIndex = 12 Or
				TLS_Command_ComboBox.SelectedIndex = 13 Or
				TLS_Command_ComboBox.SelectedIndex = 14 Or
				TLS_Command_ComboBox.SelectedIndex = 15 Then
			'nextchannel
			'previouschannel
			'enablelaser
			'disablelaser
			'autoscan
			'RunScript()
			'RunSub1()
			EnableAddButtons()
			TLS_Parameter1_Label.Text = "Parameter 1: N/A"
			TLS_Parameter1_TextBox.Enabled = False
			TLS_Parameter2_Label.Text = "Parameter 2: N/A"
			TLS_Parameter2_TextBox.Enabled = False
			TLS_Parameter3_Label.Text = "Parameter 3: N/A"
			TLS_Parameter3_TextBox.Enabled = False
			TLS_Parameter4_Label.Text = "Parameter 4: N/A"
			TLS_Parameter4_TextBox.Enabled = False

		ElseIf TLS_Command_ComboBox.SelectedIndex = 10 Then 'setup and fire
			'setupandfire 
			DisableAddButtons()
			TLS_Parameter1_Label.Text = "Channel #"
			TLS_Parameter1_TextBox.Enabled = True
			TLS_Parameter2_Label.Text = "Power Level (dB*100, 800-1400)"
			TLS_Parameter2_TextBox.Enabled = True
			TLS_Parameter3_Label.Text = "Duration (in 100ths of a second)"
			TLS_Parameter3_TextBox.Enabled = True
			TLS_Parameter4_Label.Text = "Parameter 4: N/A"
			TLS_Parameter4_TextBox.Enabled = False

		ElseIf TLS_Command_ComboBox.SelectedIndex = 11 Then 'wait
			'wait
			DisableAddButtons()
			TLS_Parameter1_Label.Text = "Delay Time (in 100ths of a second)"
			TLS_Parameter1_TextBox.Enabled = True
			TLS_Parameter2_Label.Text = "Parameter 2: N/A"
			TLS_Parameter2_TextBox.Enabled = False
			TLS_Parameter3_Label.Text = "Parameter 3: N/A"
			TLS_Parameter3_TextBox.Enabled = False
			TLS_Parameter4_Label.Text = "Parameter 4: N/A"
			TLS_Parameter4_TextBox.Enabled = False

		End If

		' Re-validating here means that text already in the boxes counts for the new command, so
		' valid input enables the buttons without another edit.
		TLS_CheckInput()
	End Sub

	''' <summary>
	''' The parameter boxes are parsed for the selected command, and the add buttons end up enabled
	''' only when every required value parses and is in range. Convert.ToUInt16 throws on empty,
	''' non-numeric, negative or over-65535 text, and the Catch then leaves the method with the
	''' buttons disabled.
	''' </summary>
	Public Sub TLS_CheckInput()
		Dim ValueToCheck As UInt16
		Dim ValueToCheck2 As UInt16
		Dim ValueToCheck3 As UInt16
		Dim ValueToCheck4 As UInt16

		Select Case TLS_Command_ComboBox.SelectedIndex
			Case 0 'set beginning
				' Channel commands count as valid when TryParse_ChannelWavelengthFrequency returns
				' a non-empty string. AddToScriptOrSub writes that same returned string into the
				' script.
				If TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) <> "" Then
					'Add the command to the listbox
					EnableAddButtons()
				Else
					DisableAddButtons()
				End If

			Case 1 'set end
				If TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) <> "" Then
					'Add the command to the listbox
					EnableAddButtons()
				Else
					DisableAddButtons()
				End If

			Case 2 'set current
				If TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) <> "" Then
					EnableAddButtons()
				Else
					DisableAddButtons()
				End If

			Case 3 'set power
				DisableAddButtons()
				Try
					ValueToCheck = Convert.ToUInt16(TLS_Parameter1_TextBox.Text)
				Catch
					Exit Sub
				End Try

				' Power is valid from 800 to 1400 inclusive: 1400 passes, while 799 and 1401 fail.
				If ValueToCheck >= 800 And ValueToCheck <= 1400 Then
					EnableAddButtons()
				End If

			Case 4 'set dwell
				DisableAddButtons()
				Try
					ValueToCheck = Convert.ToUInt16(TLS_Parameter1_TextBox.Text)
				Catch
					Exit Sub
				End Try

				' Dwell is valid from 1 to 9999: 0 and 10000 fail, 9999 passes.
				If ValueToCheck > 0 And ValueToCheck < 10000 Then
					EnableAddButtons()
				End If

			' These cases leave the buttons as the combo handler set them, which is enabled.
			Case 5, 6, 7, 8, 9
				'do nothing here, the commands arent parameterized
			Case 10 'setupandfire
				' All three parameters must pass, and the first failure exits with the buttons
				' still disabled. For example, power 1000 and duration 50 enable the buttons once
				' the channel parses, but power 1500 stops at the power check.
				DisableAddButtons()
				If TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) = "" Then
					Exit Sub
				End If

				Try
					ValueToCheck2 = Convert.ToUInt16(TLS_Parameter2_TextBox.Text)
				Catch
					Exit Sub
				End Try

				If ValueToCheck2 >= 800 And ValueToCheck2 <= 1400 Then
				Else
					Exit Sub
				End If

				Try
					ValueToCheck3 = Convert.ToUInt16(TLS_Parameter3_TextBox.Text)
				Catch
					Exit Sub
				End Try

				If ValueToCheck3 > 0 And ValueToCheck3 < 10000 Then
					EnableAddButtons()
				End If

			' Wait uses the same 1 to 9999 range as dwell, read from box 1.
			Case 11 'wait
				DisableAddButtons()
				Try
					ValueToCheck4 = Convert.ToUInt16(TLS_Parameter1_TextBox.Text)
				Catch
					Exit Sub
				End Try

				If ValueToCheck4 > 0 And ValueToCheck4 < 10000 Then
					EnableAddButtons()
				Else
					Exit Sub
				End If

			Case 12, 13, 14, 15
				'do nothing here, the RunScript() commands arent parameterized
		End Select
	End Sub

	''' <summary>
	''' Each keystroke in boxes 1 to 3 re-runs the whole validation for the current command.
	''' </summary>
	Public Sub TLS_Parameter1_TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_Parameter1_TextBox.TextChanged
		TLS_CheckInput()
	End Sub

	Public Sub TLS_Parameter2_TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_Parameter2_TextBox.TextChanged
		TLS_CheckInput()
	End Sub

	Public Sub TLS_Parameter3_TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_Parameter3_TextBox.TextChanged
		TLS_CheckInput()
	End Sub

	''' <summary>
	''' The command string is built from the combo index. Power, dwell, wait and the setup-and-fire
	''' power and duration are inserted as typed, for example SetPower(1000), while channel values
	''' go through TryParse_ChannelWavelengthFrequency. The target is late-bound as Object and only
	''' needs a Text property. The method relies on TLS_CheckInput having enabled the buttons only
	''' for valid input.
	''' </summary>
	Public Sub AddToScriptOrSub(ByVal AddToTextBox As Object)
		Dim CommandToAdd As String
		Dim CommandDuplicated As Boolean

		CommandToAdd = ""
		CommandDuplicated = False

		Select Case TLS_Command_ComboBox.SelectedIndex
			Case 0 'channel
				'SetCurrent 0-->SetBeginning
				'SetCurrent 1-->SetEnding
				'SetCurrent 2-->SetCurrent
				CommandToAdd = "SetBeginning(" & TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) & ")"

			Case 1 'channel
				CommandToAdd = "SetEnding(" & TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) & ")"

			Case 2 'channel
				CommandToAdd = "SetCurrent(" & TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) & ")"

			Case 3 'power
				'SetPower
				CommandToAdd = "SetPower(" & TLS_Parameter1_TextBox.Text & ")"

			Case 4 'dwell time
				'SetDwell
				CommandToAdd = "SetDwell(" & TLS_Parameter1_TextBox.Text & ")"

			Case 5 'next channel
				'nextchannel
				CommandToAdd = "NextChannel()"

			Case 6 'previous channel
				'previouschannel
				CommandToAdd = "PreviousChannel()"

			Case 7 'enable laser
				'enablelaser
				CommandToAdd = "EnableLaser()"

			Case 8 'disable laser
				'disablelaser
				CommandToAdd = "DisableLaser()"

			Case 9 'start auto scan
				'Start AutoScan
				CommandToAdd = "StartAutoScan()"

			Case 10 'setup and fire
				'setupandfire
				CommandToAdd = "SetupAndFire(" & TryParse_ChannelWavelengthFrequency(TLS_Parameter1_TextBox.Text) & ", " & TLS_Parameter2_TextBox.Text & ", " & TLS_Parameter3_TextBox.Text & ")"

			Case 11 'wait
				'wait
				CommandToAdd = "Wait(" & TLS_Parameter1_TextBox.Text & ")"

			Case 12 'run script 1
				CommandToAdd = "RunScript1()"

			Case 13 'run sub 1
				CommandToAdd = "RunSub1()"

			Case 14 'run sub 2
				CommandToAdd = "RunSub2()"

			Case 15 'run sub 3
				CommandToAdd = "RunSub3()"
		End Select

		'check to see if the command we want to add is already in the command history
		For Each current_cmd As String In TLS_CommandHistory_ListBox.Items
			If current_cmd = CommandToAdd Then
				CommandDuplicated = True
				Exit For
			End If
		Next

		If Not CommandDuplicated Then
			'adds the command at the end of the list
			TLS_CommandHistory_ListBox.Items.Add(CommandToAdd)
		End If

		'insert the command at the end of the script or sub
		AddToTextBox.Text = AddToTextBox.Text.Insert(AddToTextBox.Text.Length, CommandToAdd & vbCrLf)

	End Sub

	''' <summary>
	''' The four add buttons share AddToScriptOrSub and differ only in the box they append to.
	''' </summary>
	Public Sub TLS_AddToScript_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_AddToScript_Button.Click
		AddToScriptOrSub(TLS_Script_TextBox)
	End Sub

	Public Sub TLS_AddToSub1_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_AddToSub1_Button.Click
		AddToScriptOrSub(TLS_Sub1_TextBox)
	End Sub

	Public Sub TLS_AddToSub2_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_AddToSub2_Button.Click
		AddToScriptOrSub(TLS_Sub2_TextBox)
	End Sub

	Public Sub TLS_AddToSub3_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_AddToSub3_Button.Click
		AddToScriptOrSub(TLS_Sub3_TextBox)
	End Sub

	''' <summary>
	''' Picking a history entry always appends it to the main script, never to a sub box. The item
	''' is read at SelectedIndex, so the method relies on the event coming with a real selection.
	''' </summary>
	Public Sub TLS_CommandHistory_ListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_CommandHistory_ListBox.SelectedIndexChanged
		Dim CommandCopied As String

		'copy the selected line into the script
		CommandCopied = TLS_CommandHistory_ListBox.Items(TLS_CommandHistory_ListBox.SelectedIndex)
		TLS_Script_TextBox.Text = TLS_Script_TextBox.Text.Insert(TLS_Script_TextBox.Text.Length, CommandCopied & vbCrLf)
	End Sub

	''' <summary>
	''' The button caption is the run state and is compared literally, so a changed caption would
	''' break the toggle. Run locks all four boxes, clears ScriptInterruptFlag and starts RunScript
	''' with the main box. Stop unlocks the boxes, sets the flag and aborts RunScriptThread.
	''' </summary>
	Public Sub TLS_RunScript_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLS_RunScript_Button.Click
		If TLS_RunScript_Button.Text = "Run Script" Then
			TLS_Script_TextBox.ReadOnly = True
			TLS_Sub1_TextBox.ReadOnly = True
			TLS_Sub2_TextBox.ReadOnly = True
			TLS_Sub3_TextBox.ReadOnly = True

			ScriptInterruptFlag = False
			TLS_RunScript_Button.Text = "Stop"
			RunScript(TLS_Script_TextBox)
		ElseIf TLS_RunScript_Button.Text = "Stop" Then
			TLS_Script_TextBox.ReadOnly = False
			TLS_Sub1_TextBox.ReadOnly = False
			TLS_Sub2_TextBox.ReadOnly = False
			TLS_Sub3_TextBox.ReadOnly = False

			' The flag is raised before the abort, so any code that checks it sees the stop
			' request.
			ScriptInterruptFlag = True

			'stop the script thread
			RunScriptThread.Abort()

			TLS_RunScript_Button.Text = "Run Script"
		End If

	End Sub

	''' <summary>
	''' The end index comes before the beginning index in the parameter list, and the selection
	''' length is their difference. For example, beginning 10 and end 25 select 15 characters. Focus
	''' is given so that the selection is visible, and DoEvents lets the highlight repaint while the
	''' caller is still busy.
	''' </summary>
	Public Sub UpdateScriptTextHighlight(ByVal TextBoxToUpdate As Object, ByVal EndOfLineIndex As Integer, ByVal BeginningOfLineIndex As Integer)

		'Deselect all
		TextBoxToUpdate.DeselectAll()

		'Select the line
		TextBoxToUpdate.Select(BeginningOfLineIndex, EndOfLineIndex - BeginningOfLineIndex)

		'Set focus to the textbox
		TextBoxToUpdate.Focus()

		'Execute any pending events
		Application.DoEvents()
	End Sub

#End Region

End Class
