' Runs line-by-line scripts typed into four text boxes (a main script and three subs) as commands
' to a device on SerialPort1, saves and reloads those boxes as one sectioned text file, and
' handles the menu, toolbar and grid events of the loss test set view. RunScript starts a
' background thread in RunScriptThreadMain, which splits a box's text on CR LF, highlights each
' line through Invoke on the UI thread and hands the line to TLS_ParseLine. TLS_ParseLine writes a
' command byte, waits for a 'K' byte, writes any data bytes and then waits for a 'D' byte, so each
' line finishes its exchange before the next one starts. A run line for another box recurses into
' RunScriptThreadMain on the same thread, and a run line for the calling box makes that box start
' over. Each keystroke and user edit rewrites the script file through SaveScripts, and LoadScripts
' fills the boxes back from the same format.
Imports System.IO.Ports
Imports System.IO
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the thread started by RunScript, or inline when a script line runs another box. The
    ''' box is typed Object, so Text and Equals are resolved late. fromScript numbers the box 1 to 4
    ''' (main, sub1, sub2, sub3) and is passed with every parsed line. The text is read once into
    ''' script and is not read again when the box restarts.
    ''' </summary>
    Public Sub RunScriptThreadMain(ByVal TextBoxToRun As Object)
        Dim script As String = TextBoxToRun.Text
        Dim LineBreak As Integer = 0
        Dim LineStart As Integer = 0
        Dim interrupt As Boolean
        Dim fromScript As Integer = 1
        If TextBoxToRun.Equals(TLS_Sub1_TextBox) Then fromScript = 2
        If TextBoxToRun.Equals(TLS_Sub2_TextBox) Then fromScript = 3
        If TextBoxToRun.Equals(TLS_Sub3_TextBox) Then fromScript = 4

        ' The outer loop repeats the box only after a line returned True. interrupt is never
        ' cleared, so from then on the box restarts at its first line each time it reaches the
        ' end, and the loop is left only through the ScriptInterruptFlag check below or an
        ' uncaught exception.
        Do
            LineBreak = 0
            LineStart = 0
            ' For "A" & vbCrLf & "B", the first pass finds CR LF at 1, so curLine is "A" and
            ' LineBreak becomes 3. The second pass finds no CR LF, takes the length 4 as LineBreak
            ' and gives curLine "B", and the end test exits. Text that ends in CR LF yields a last
            ' empty line, which TLS_ParseLine ignores.
            Do
                LineStart = LineBreak
                LineBreak = script.IndexOf(vbCrLf, LineStart)
                If LineBreak = -1 Then LineBreak = TextBoxToRun.Text.Length
                ' curLine leaves out the CR LF. The highlight call goes through Invoke because
                ' this thread may not touch the control, and Invoke waits until the UI thread has
                ' run it, so the line is marked before its commands are sent.
                Dim curLine As String = script.Substring(LineStart, LineBreak - LineStart)
                'update script box
                Me.Invoke(New UpdateScriptTextHighlight_Delegate(AddressOf UpdateScriptTextHighlight), TextBoxToRun, LineBreak, LineStart)
                ' This caller passes the number of its own box as fromScript, so only a line that
                ' runs this same box returns True here. Lines that run another box run it inline
                ' on this thread and then come back to the next line. A line with a malformed or
                ' out-of-range argument is skipped.
                Dim runAgain As Boolean = False
                ' Only these four exception types are swallowed. They cover a missing ')'
                ' (ArgumentOutOfRange), an empty argument (IndexOutOfRange on param(0)),
                ' non-numeric text (Format) and a number out of range (Overflow). Other types,
                ' such as InvalidOperationException from a closed SerialPort1, leave this method.
                Try
                    runAgain = TLS_ParseLine(curLine, fromScript)
                Catch ex As FormatException
                Catch ex As ArgumentOutOfRangeException
                Catch ex As OverflowException
                Catch ex As IndexOutOfRangeException
                End Try
                If runAgain Then
                    interrupt = True
                    Exit Do
                End If
                ' Reaching the text length means the last line has just run. Otherwise the two CR
                ' LF characters are skipped, so the next line starts after them.
                If LineBreak = TextBoxToRun.Text.Length Then
                    Exit Do
                Else
                    LineBreak = LineBreak + 2
                End If
                ' The stop flag is checked only between lines. It is not checked during a serial
                ' wait or a Wait sleep, and not after the last line. Leaving here also skips the
                ' unlock step at the end of this method.
                If ScriptInterruptFlag = True Then Exit Sub
            Loop
        Loop Until interrupt = False
        ' Only a run of the main box unlocks the four boxes and resets the button text, on the UI
        ' thread. A main-box run nested inside a sub run also does this when it ends, while the
        ' outer sub is still running.
        If TextBoxToRun.Equals(TLS_Script_TextBox) Then
            Me.Invoke(New MethodInvoker(Sub()
                                            TLS_Script_TextBox.ReadOnly = False
                                            TLS_Sub1_TextBox.ReadOnly = False
                                            TLS_Sub2_TextBox.ReadOnly = False
                                            TLS_Sub3_TextBox.ReadOnly = False
                                            TLS_RunScript_Button.Text = "Run Script"
                                        End Sub))
        End If
    End Sub
    ''' <summary>
    ''' The new thread replaces whatever RunScriptThread held. IsBackground lets the process exit
    ''' while a script is still waiting on the port. Start passes the box as the Object parameter of
    ''' RunScriptThreadMain.
    ''' </summary>
    Public Sub RunScript(ByVal TextBoxToRun As TextBox)
        RunScriptThread = New Thread(AddressOf RunScriptThreadMain)
        RunScriptThread.Priority = ThreadPriority.Normal
        RunScriptThread.IsBackground = True
        RunScriptThread.Start(TextBoxToRun)
    End Sub

    ''' <summary>
    ''' KeyPress fires before the typed character reaches Text, so this save holds the text as it
    ''' was before this key; TLS_ScriptBoxes_TextChanged saves again once the change is in Text.
    ''' Every key rewrites the whole file.
    ''' </summary>
    Public Sub TLS_Script_TextBox_TextChanged(sender As Object, e As KeyPressEventArgs) Handles TLS_Script_TextBox.KeyPress
        ''automatically save scripts when the text is changed
        SaveScripts(LastScriptPath)
    End Sub
    ''' <summary>
    ''' Same save-before-the-key as the main box handler, for the first sub box; the next two
    ''' handlers do the same for the other subs.
    ''' </summary>
    Public Sub TLS_Sub1_TextBox_TextChanged(sender As Object, e As KeyPressEventArgs) Handles TLS_Sub1_TextBox.KeyPress
        ''automatically save scripts when the text is changed
        SaveScripts(LastScriptPath)
    End Sub
    Public Sub TLS_Sub2_TextBox_TextChanged(sender As Object, e As KeyPressEventArgs) Handles TLS_Sub2_TextBox.KeyPress
        ''automatically save scripts when the text is changed
        SaveScripts(LastScriptPath)
    End Sub
    Public Sub TLS_Sub3_TextBox_TextChanged(sender As Object, e As KeyPressEventArgs) Handles TLS_Sub3_TextBox.KeyPress
        ''automatically save scripts when the text is changed
        SaveScripts(LastScriptPath)
    End Sub
    ''' <summary>
    ''' Modified is True only for edits made by the user. Setting Text in code, as LoadScripts does,
    ''' resets it to False, so loading a file does not save over it straight away.
    ''' </summary>
    Private Sub TLS_ScriptBoxes_TextChanged(sender As Object, e As EventArgs) Handles TLS_Script_TextBox.TextChanged, TLS_Sub1_TextBox.TextChanged, TLS_Sub2_TextBox.TextChanged, TLS_Sub3_TextBox.TextChanged
        ''save after user edits, once the change is in Text
        If DirectCast(sender, TextBox).Modified Then SaveScripts(LastScriptPath)
    End Sub
    ''' <summary>
    ''' The old file is deleted first and the new text is then written in append mode, so the file
    ''' holds only this save. If the delete fails, for example because the file is locked, nothing
    ''' is written and the old file stays. Exceptions from opening or writing the StreamWriter are
    ''' not caught and reach the caller.
    ''' </summary>
    Public Sub SaveScripts(filepath As String)
        Try
            If File.Exists(filepath) Then File.Delete(filepath)
        Catch
            Exit Sub
        End Try

        ' Each section is a header line, then each line of its box followed by CR LF, then a blank
        ' line before the next header; the last section has no blank line after it. A main box
        ' holding "A" with empty subs gives the lines "[script]", "A", "", "[sub1]", "", "[sub2]",
        ' "", "[sub3]".
        Dim WriteString As String = ""
        WriteString = WriteString.Insert(WriteString.Length, "[script]" & vbCrLf)
        For Each line As String In TLS_Script_TextBox.Lines
            WriteString = WriteString.Insert(WriteString.Length, line & vbCrLf)
        Next
        WriteString = WriteString.Insert(WriteString.Length, vbCrLf)
        WriteString = WriteString.Insert(WriteString.Length, "[sub1]" & vbCrLf)
        For Each line As String In TLS_Sub1_TextBox.Lines
            WriteString = WriteString.Insert(WriteString.Length, line & vbCrLf)
        Next
        WriteString = WriteString.Insert(WriteString.Length, vbCrLf)
        WriteString = WriteString.Insert(WriteString.Length, "[sub2]" & vbCrLf)
        For Each line As String In TLS_Sub2_TextBox.Lines
            WriteString = WriteString.Insert(WriteString.Length, line & vbCrLf)
        Next
        WriteString = WriteString.Insert(WriteString.Length, vbCrLf)
        WriteString = WriteString.Insert(WriteString.Length, "[sub3]" & vbCrLf)
        For Each line As String In TLS_Sub3_TextBox.Lines
            WriteString = WriteString.Insert(WriteString.Length, line & vbCrLf)
        Next
        Dim filestream As New StreamWriter(filepath, True)     'create file if necessary
        filestream.Write(WriteString)
        filestream.Close()
    End Sub
    ''' <summary>
    ''' Text before "[script]" is skipped. Blank lines in the first three sections are dropped on
    ''' load, while the "[sub3]" section is read raw, keeping its blank lines but not its final CR LF.
    ''' </summary>
    Public Sub LoadScripts(filepath As String)
        Dim filestream As New StreamReader(filepath)           'throws exception if file does not exist
        Dim line As String
        Dim Script1 As String = ""
        Dim Script2 As String = ""
        Dim Script3 As String = ""
        Dim tempstring As String
        line = ""
        'find the start of the scripts
        Do While line IsNot Nothing AndAlso Not line = "[script]"
            line = filestream.ReadLine
        Loop
        ' line still holds "[script]". Clearing it keeps that header out of Script1, because the
        ' loop's first pass only reads. The same reset before each later loop keeps the previous
        ' header out of the next section.
        line = ""
        ' A line exactly equal to "[sub1]" ends the main section, so a script line with that text
        ' cannot be stored in it. Each kept line gets CR LF, so the box text ends with CR LF. If
        ' "[script]" was never found, every ReadLine gives Nothing, each loop ends at once, and
        ' all four boxes end up empty.
        Do While line IsNot Nothing AndAlso Not line = "[sub1]"
            If Not line = "" Then
                Script1 = Script1 + line
                Script1 = Script1 + vbCrLf
            End If
            line = filestream.ReadLine
        Loop
        TLS_Script_TextBox.Text = Script1
        line = ""
        Do While line IsNot Nothing AndAlso Not line = "[sub2]"
            If Not line = "" Then
                Script2 = Script2 + line
                Script2 = Script2 + vbCrLf
            End If
            line = filestream.ReadLine
        Loop
        TLS_Sub1_TextBox.Text = Script2
        line = ""
        Do While line IsNot Nothing AndAlso Not line = "[sub3]"
            If Not line = "" Then
                Script3 = Script3 + line
                Script3 = Script3 + vbCrLf
            End If
            line = filestream.ReadLine
        Loop
        TLS_Sub2_TextBox.Text = Script3
        'read the rest of the file
        tempstring = filestream.ReadToEnd
        ' One CR LF is stripped because SaveScripts ends every line of the last box with CR LF.
        ' Sub3 text "X" & vbCrLf & vbCrLf & "Y" is saved as X, an empty line and Y, each followed
        ' by CR LF, and it loads back unchanged.
        If tempstring.EndsWith(vbCrLf) Then tempstring = tempstring.Substring(0, tempstring.Length - 2)
        TLS_Sub3_TextBox.Text = tempstring
        filestream.Close()
    End Sub
    ''' <summary>
    ''' Parses and runs one line of the form Name(args). It returns True only when the line runs the
    ''' box given by fromScript. Every other line returns False once its work is done, including
    ''' unknown names and lines without '('. Names match case-sensitively. Parse errors are thrown
    ''' to the caller.
    ''' </summary>
    Public Function TLS_ParseLine(line As String, fromScript As Integer) As Boolean
        Dim cmd As String
        Dim txByte(1) As Byte
        Dim rxByte As Byte
        If (line Is Nothing) Then Exit Function
        If (line = "") Then Exit Function
        Try
            ' The command name is the text before the first '('. A line with no '(' makes IndexOf
            ' return -1, Substring throws, and the line is ignored.
            cmd = line.Substring(0, line.IndexOf("("c))
        Catch
            Exit Function
        End Try

        ' Each serial command below writes its command byte, then reads and discards bytes until a
        ' 'K' arrives, writes any data bytes, then reads until a 'D' arrives. The reads poll
        ' BytesToRead without sleeping and without a limit, so the script thread stays in a loop
        ' until the awaited byte comes.
        Select Case cmd
            Case "SetBeginning"
                ' param is the text between the first '(' and the first ')'. For
                ' "SetBeginning(ch_12)" the name has 12 characters, so param starts at 13 and ends
                ' before the ')' at 18, giving "ch_12".
                Dim param As String = line.Substring(cmd.Length + 1, line.IndexOf(")"c) - (cmd.Length + 1))

                ' Only the first letter is checked, and the next two characters are dropped
                ' without being checked, so "ch_12" and "cxx12" both give 12. The conversion runs
                ' before the command byte is written, so non-numeric text sends nothing.
                If param(0) = "c" Then
                    param = param.Substring(3, param.Length - 3)
                    Dim ch As UInt16 = Convert.ToUInt16(param)
                    txByte(0) = 100                 'cmd1
                    SerialPort1.Write(txByte, 0, 1)
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("K") Then Exit Do            'wait for K response
                        End If
                    Loop
                    txByte(0) = ch
                    SerialPort1.Write(txByte, 0, 1)                     'send data byte
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("D") Then Exit Do            'wait for D response
                        End If
                    Loop
                ElseIf param(0) = "w" Then
                    param = param.Substring(3, param.Length - 3)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param) * 100)
                    txByte(0) = 101                 'cmd1
                    SerialPort1.Write(txByte, 0, 1)
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("K") Then Exit Do            'wait for K response
                        End If
                    Loop
                    txByte(0) = ch
                    SerialPort1.Write(txByte, 0, 1)                     'send data byte
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("D") Then Exit Do            'wait for D response
                        End If
                    Loop
                ElseIf param(0) = "f" Then
                    param = param.Substring(4, param.Length - 4)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param) * 100)
                End If
            ' The "c" form uses the same exchange as the channel form of SetBeginning, with
            ' command byte 103.
            Case "SetEnding"
                Dim param As String = line.Substring(cmd.Length + 1, line.IndexOf(")"c) - (cmd.Length + 1))
                If param(0) = "c" Then
                    param = param.Substring(3, param.Length - 3)
                    Dim ch As UInt16 = Convert.ToUInt16(param)
                    txByte(0) = 103                 'cmd1
                    SerialPort1.Write(txByte, 0, 1)
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("K") Then Exit Do            'wait for K response
                        End If
                    Loop
                    txByte(0) = ch
                    SerialPort1.Write(txByte, 0, 1)                     'send data byte
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("D") Then Exit Do            'wait for D response
                        End If
                    Loop
                ElseIf param(0) = "w" Then
                    param = param.Substring(3, param.Length - 3)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param) * 100)
                ElseIf param(0) = "f" Then
                    param = param.Substring(4, param.Length - 4)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param) * 100)
                End If
            ' The "c" form uses the same exchange as the channel form of SetBeginning, with
            ' command byte 106.
            Case "SetCurrent"
                Dim param As String = line.Substring(cmd.Length + 1, line.IndexOf(")"c) - (cmd.Length + 1))
                If param(0) = "c" Then
                    param = param.Substring(3, param.Length - 3)
                    Dim ch As UInt16 = Convert.ToUInt16(param)
                    txByte(0) = 106                 'cmd1
                    SerialPort1.Write(txByte, 0, 1)
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("K") Then Exit Do            'wait for K response
                        End If
                    Loop
                    txByte(0) = ch
                    SerialPort1.Write(txByte, 0, 1)                     'send data byte
                    Do
                        If SerialPort1.BytesToRead > 0 Then
                            rxByte = SerialPort1.ReadByte
                            If rxByte = Asc("D") Then Exit Do            'wait for D response
                        End If
                    Loop
                ElseIf param(0) = "w" Then
                    param = param.Substring(3, param.Length - 3)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param) * 100)
                ElseIf param(0) = "f" Then
                    param = param.Substring(4, param.Length - 4)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param) * 100)
                End If
            ' Takes no argument and sends no data byte: after 'K' it waits straight for 'D'. Text
            ' inside the parentheses is ignored, but the '(' is still needed for the name to be
            ' found.
            Case "NextChannel"
                txByte(0) = 111                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            Case "PreviousChannel"
                txByte(0) = 112                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            ' The value is sent as two bytes, high byte first. SetPower(1000) sends 3 and then
            ' 232, since 1000 = 3 × 256 + 232. Values outside 0 to 65535 make ToUInt16 throw
            ' before the command byte is written, so nothing reaches the port.
            Case "SetPower"
                Dim param As String = line.Substring(cmd.Length + 1, line.IndexOf(")"c) - (cmd.Length + 1))
                Dim ch As UInt16 = Convert.ToUInt16(param)
                txByte(0) = 109                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                txByte(0) = ch >> 8             'send high byte
                SerialPort1.Write(txByte, 0, 1)
                txByte(0) = ch And 255
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            ' Same two-byte, high-byte-first exchange as SetPower, with command byte 110.
            Case "SetDwell"
                Dim param As String = line.Substring(cmd.Length + 1, line.IndexOf(")"c) - (cmd.Length + 1))
                Dim ch As UInt16 = Convert.ToUInt16(param)
                txByte(0) = 110                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                txByte(0) = ch >> 8             'send high byte
                SerialPort1.Write(txByte, 0, 1)
                txByte(0) = ch And 255
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            ' EnableLaser, DisableLaser and StartAutoScan use the same no-data exchange as
            ' NextChannel, each with its own command byte.
            Case "EnableLaser"
                txByte(0) = 113                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            Case "DisableLaser"
                txByte(0) = 114                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            ' Arguments are split on commas. For "SetupAndFire(ch_5,1000,50)", param1 is "ch_5",
            ' param2 is "1000" and param3 is "50", the text before ')'. With fewer than two
            ' commas, IndexOf returns -1 and Substring throws before any step runs.
            Case "SetupAndFire"
                Dim param1 As String = line.Substring(cmd.Length + 1, line.IndexOf(",") - (cmd.Length + 1))
                line = line.Substring(line.IndexOf(",") + 1)
                Dim param2 As String = line.Substring(0, line.IndexOf(","))
                line = line.Substring(line.IndexOf(",") + 1)
                Dim param3 As String = line.Substring(0, line.IndexOf(")"c))
                ' ch is not used further; its conversion makes a malformed first argument throw
                ' here, before any step runs. The steps then run as five generated lines:
                ' SetCurrent, SetPower, EnableLaser, Wait (param3 × 10 ms, so 50 waits 500 ms) and
                ' DisableLaser. These nested calls are outside the caller's Try, so an exception
                ' in one step ends this line and the later steps do not run.
                If param1(0) = "c" Then
                    param1 = param1.Substring(3, param1.Length - 3)
                    Dim ch As UInt16 = Convert.ToUInt16(param1)
                    TLS_ParseLine("SetCurrent(ch_" & param1 & ")", fromScript)
                    TLS_ParseLine("SetPower(" & param2 & ")", fromScript)
                    TLS_ParseLine("EnableLaser()", fromScript)
                    TLS_ParseLine("Wait(" & param3 & ")", fromScript)
                    TLS_ParseLine("DisableLaser()", fromScript)
                ElseIf param1(0) = "w" Then
                    param1 = param1.Substring(3, param1.Length - 3)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param1) * 100)
                    TLS_ParseLine("SetCurrent(wl_" & param1 & ")", fromScript)
                    TLS_ParseLine("SetPower(" & param2 & ")", fromScript)
                    TLS_ParseLine("EnableLaser()", fromScript)
                    TLS_ParseLine("Wait(" & param3 & ")", fromScript)
                    TLS_ParseLine("DisableLaser()", fromScript)
                ElseIf param1(0) = "f" Then
                    param1 = param1.Substring(4, param1.Length - 4)
                    Dim ch As UInt32 = Convert.ToUInt32(Convert.ToDouble(param1) * 100)
                    TLS_ParseLine("SetCurrent(frq_" & param1 & ")", fromScript)
                    TLS_ParseLine("SetPower(" & param2 & ")", fromScript)
                    TLS_ParseLine("EnableLaser()", fromScript)
                    TLS_ParseLine("Wait(" & param3 & ")", fromScript)
                    TLS_ParseLine("DisableLaser()", fromScript)
                End If
            Case "StartAutoScan"
                txByte(0) = 115                 'cmd1
                SerialPort1.Write(txByte, 0, 1)
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("K") Then Exit Do            'wait for K response
                    End If
                Loop
                Do
                    If SerialPort1.BytesToRead > 0 Then
                        rxByte = SerialPort1.ReadByte
                        If rxByte = Asc("D") Then Exit Do            'wait for D response
                    End If
                Loop
            ' Sleeps param × 10 ms on the script thread. Wait(50) sleeps 500 ms, and the largest
            ' accepted value, 65535, sleeps about 655 s. ScriptInterruptFlag is not checked during
            ' the sleep.
            Case "Wait"
                Dim param As String = line.Substring(cmd.Length + 1, line.IndexOf(")"c) - (cmd.Length + 1))
                Thread.Sleep(Convert.ToUInt16(param) * 10)                  'wait is in units of 10mS
            ' The nested run for another box uses that box's own number. When ScriptInterruptFlag
            ' stops the nested run, control returns here, and the outer box stops at its own next
            ' check.
            Case "RunScript1"
                If fromScript = 1 Then                                   'do not allow multiple script iterations
                    Return True
                End If
                RunScriptThreadMain(TLS_Script_TextBox)
            Case "RunSub1"
                If fromScript = 2 Then                                   'do not allow multiple script iterations
                    Return True
                End If
                RunScriptThreadMain(TLS_Sub1_TextBox)
            Case "RunSub2"
                If fromScript = 3 Then                                   'do not allow multiple script iterations
                    Return True
                End If
                RunScriptThreadMain(TLS_Sub2_TextBox)
            Case "RunSub3"
                If fromScript = 4 Then                                   'do not allow multiple script iterations
                    Return True
                End If
                RunScriptThreadMain(TLS_Sub3_TextBox)
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Turns a number typed as text into the "ch_N" argument that the channel branches above
    ''' accept. Only values strictly between 0 and 89 give a result, rounded to the nearest whole
    ''' number with ties to even, so 12.5 gives "ch_12" and 88.6 gives "ch_89". Text that is not a
    ''' number, or any value outside that range, returns an empty string; no other form is produced.
    ''' </summary>
    Public Function TryParse_ChannelWavelengthFrequency(Entry As String) As String
        Dim dEntry As Double
        Try
            dEntry = Convert.ToDouble(Entry)
        Catch
            Return ""
        End Try
        If dEntry > 0 And dEntry < 89 Then
            'Channel
            Dim ichEntry As UInt16 = Convert.ToUInt16(dEntry)
            Return "ch_" & ichEntry.ToString
        Else
            Return ""
        End If
    End Function

#Region "Loss Test Set Tab Events"
    ''' <summary>
    ''' Rebuilds the main menu for this tab. The bar and the File and Help dropdowns are cleared and
    ''' refilled in a fixed order, while the Features dropdown keeps its items with two of them
    ''' hidden.
    ''' </summary>
    Public Sub LTS_DrawMenuBar()
        MainMenu.Items.Clear()
        Menu_File.DropDownItems.Clear()
        Menu_File.DropDownItems.Add(Menu_File_Open)
        Menu_File.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_Print)
        Menu_File.DropDownItems.Add(Menu_File_PrintPreview)
        Menu_File.DropDownItems.Add(Menu_File_PrintBatch)
        Menu_File.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_ExportCSV)
        Menu_File.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_Exit)
        MainMenu.Items.Add(Menu_File)
        Me.Menu_Features_Bidirectional.Visible = False
        Me.Menu_Features_MacroBend.Visible = False
        MainMenu.Items.Add(Menu_Features)
        Menu_Help.DropDownItems.Clear()
        Menu_Help.DropDownItems.Add(Menu_Help_Help)
        Menu_Help.DropDownItems.Add(Menu_Help_About)
        MainMenu.Items.Add(Menu_Help)
    End Sub
    ''' <summary>
    ''' Appends without clearing. LTS_ToolBarClickHandler finds these buttons by position, so they
    ''' must sit at indices 0, 1 and 2 in this order.
    ''' </summary>
    Public Sub LTS_DrawToolBar()
        MainToolStrip.Items.Add(TSB_Open)
        MainToolStrip.Items.Add(TSB_Print)
        MainToolStrip.Items.Add(TSB_PrintPreview)
    End Sub
    ''' <summary>
    ''' The item at index 0 is not handled here. Index 1 prints through LTS_Print(False, Nothing),
    ''' and index 2 opens the print preview.
    ''' </summary>
    Public Sub LTS_ToolBarClickHandler(e As ToolStripItemClickedEventArgs)
        If Not MainToolStrip.Items(0).Equals(e.ClickedItem) Then
            If MainToolStrip.Items(1).Equals(e.ClickedItem) Then
                LTS_Print(False, Nothing)
            ElseIf MainToolStrip.Items(2).Equals(e.ClickedItem) Then
                LTS_PrintPreview()
            End If
        End If
    End Sub

    Public Sub LTS_TreeViewDoubleClick()
    End Sub
    Public Sub LTS_TreeViewClick()
        'nothing to do
    End Sub
    ''' <summary>
    ''' A left click in columns 0 to 5 of a data row swaps the cell's Value and Tag, so each cell
    ''' keeps its other display form in Tag and a second click restores the first. Header clicks
    ''' have index -1 and are ignored. A right click selects the whole row and shows the context
    ''' menu at the cursor.
    ''' </summary>
    Public Sub LTS_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If e.RowIndex >= 0 Then
                If e.ColumnIndex >= 0 Then
                    If e.ColumnIndex <= 5 Then
                        'swap views here.
                        Dim t As String
                        t = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                        DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag
                        DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = t
                    End If
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex >= 0 Then
                If OTDR.Graph.LoadedTraces.Count = 0 Then
                    LTS_CM_AssociateWithTrace.Enabled = False
                Else
                    LTS_CM_AssociateWithTrace.Enabled = True
                End If
                If OTDR.Graph.PrimaryTrace Is Nothing Then
                    LTS_CM_AssociateWithTrace.Enabled = False
                Else
                    LTS_CM_AssociateWithTrace.Enabled = True
                End If
                DataGridView1.ClearSelection()
                For Each dgvcell As DataGridViewCell In DataGridView1.Rows(e.RowIndex).Cells
                    dgvcell.Selected = True
                Next
                ' Show has no position, so SetBounds with only BoundsSpecified.Location moves the
                ' menu to the cursor and leaves its size alone.
                LTSContextMenuStrip.Show()
                LTSContextMenuStrip.SetBounds(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y, 100, 100, BoundsSpecified.Location)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs each time the menu opens and sets item 0 from PrimaryTrace, with text that says why the
    ''' item is disabled.
    ''' </summary>
    Public Sub LTSContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles LTSContextMenuStrip.Opening
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            LTSContextMenuStrip.Items(0).Enabled = False
            LTSContextMenuStrip.Items(0).Text = "Associate With Primary Trace (No Trace Loaded)"
        Else
            LTSContextMenuStrip.Items(0).Enabled = True
            LTSContextMenuStrip.Items(0).Text = "Associate With Primary Trace"
        End If
    End Sub
    Public Sub ViewLinkedLTSDataMenuItem_Click(sender As Object, e As EventArgs) Handles ViewLinkedLTSDataMenuItem.Click

    End Sub
    Public Sub SelectLinkedLTSDataMenuItem_Click(sender As Object, e As EventArgs) Handles SelectLinkedLTSDataMenuItem.Click
        MessageBox.Show("To link a previously downloaded loss test set measurement file to this trace file please open the LTS tab, select the file that contains the measurement, right click on the measurement set desired and click the appropriate link to file menu item.", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Swaps Value and Tag, as a left click does, for every cell whose text contains dBm, nW, uW or
    ''' mW after its first character; empty cells and other text are left alone. For "-3.2 dBm",
    ''' IndexOf gives 5, so the cell swaps, while text that starts with a unit gives 0 and does not.
    ''' </summary>
    Public Sub LTS_SetView_dB()
        For Each dgvrow As DataGridViewRow In DataGridView1.Rows
            For Each dgvcell As DataGridViewCell In dgvrow.Cells
                If dgvcell.RowIndex >= 0 Then
                    If dgvcell.ColumnIndex >= 0 Then
                        If dgvcell.Value IsNot Nothing Then
                            Dim s As String
                            s = dgvcell.Value
                            If s.IndexOf("dBm") > 0 Or s.IndexOf("nW") > 0 Or s.IndexOf("uW") > 0 Or s.IndexOf("mW") > 0 Then
                                Dim t As String
                                t = DataGridView1.Rows(dgvcell.RowIndex).Cells(dgvcell.ColumnIndex).Value
                                DataGridView1.Rows(dgvcell.RowIndex).Cells(dgvcell.ColumnIndex).Value = DataGridView1.Rows(dgvcell.RowIndex).Cells(dgvcell.ColumnIndex).Tag
                                DataGridView1.Rows(dgvcell.RowIndex).Cells(dgvcell.ColumnIndex).Tag = t
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

#End Region

End Class
