' Maps a 0–255 palette index to an opaque gray and runs one step of a serial-port connection check
' each time ConnectionManagerOLD is called. When Connection.Connected is set, the method sends one
' byte on SerialPort1 and expects a 4-byte reply; a missing or wrong reply marks the link down.
' Otherwise it compares the current port list with PortNamesListSave, and when exactly one new
' port has appeared, it opens that port and tries to read a baud-rate code from the incoming
' bytes. State carried between calls lives in Connection, SerialPort1, SafeBaseStream and
' PortNamesListSave, so calls build on what earlier ones left behind.
Imports System.IO.Ports

Partial Public Class frmMain
    Inherits Form

#Region "Enumerations and Collections"

    ''' <summary>
    ''' Returns a grayscale ramp with full alpha: indices 0–176 are black, 177–238 rise in steps of
    ''' 4 as (index − 176) × 4, and 239–255 are white. For example, index 200 gives (200 − 176) × 4
    ''' = 96, so the result is RGB 96,96,96.
    ''' </summary>
    Public Function PaletteToRGB(ByVal index As Integer) As Color
        ' Each Case returns at once, so the first matching branch decides the color. Cases 1/2 and
        ' 101/102 share a branch but give the same black as their neighbors.
        Select Case index
            Case 0
                Return Color.FromArgb(255, 0, 0, 0)
            Case 1, 2
                Return Color.FromArgb(255, 0, 0, 0)
            Case 3
                Return Color.FromArgb(255, 0, 0, 0)
            Case 4
                Return Color.FromArgb(255, 0, 0, 0)
            Case 5
                Return Color.FromArgb(255, 0, 0, 0)
            Case 6
                Return Color.FromArgb(255, 0, 0, 0)
            Case 7
                Return Color.FromArgb(255, 0, 0, 0)
            Case 8
                Return Color.FromArgb(255, 0, 0, 0)
            Case 9
                Return Color.FromArgb(255, 0, 0, 0)
            Case 10
                Return Color.FromArgb(255, 0, 0, 0)
            Case 11
                Return Color.FromArgb(255, 0, 0, 0)
            Case 12
                Return Color.FromArgb(255, 0, 0, 0)
            Case 13
                Return Color.FromArgb(255, 0, 0, 0)
            Case 14
                Return Color.FromArgb(255, 0, 0, 0)
            Case 15
                Return Color.FromArgb(255, 0, 0, 0)
            Case 16
                Return Color.FromArgb(255, 0, 0, 0)
            Case 17
                Return Color.FromArgb(255, 0, 0, 0)
            Case 18
                Return Color.FromArgb(255, 0, 0, 0)
            Case 19
                Return Color.FromArgb(255, 0, 0, 0)
            Case 20
                Return Color.FromArgb(255, 0, 0, 0)
            Case 21
                Return Color.FromArgb(255, 0, 0, 0)
            Case 22
                Return Color.FromArgb(255, 0, 0, 0)
            Case 23
                Return Color.FromArgb(255, 0, 0, 0)
            Case 24
                Return Color.FromArgb(255, 0, 0, 0)
            Case 25
                Return Color.FromArgb(255, 0, 0, 0)
            Case 26
                Return Color.FromArgb(255, 0, 0, 0)
            Case 27
                Return Color.FromArgb(255, 0, 0, 0)
            Case 28
                Return Color.FromArgb(255, 0, 0, 0)
            Case 29
                Return Color.FromArgb(255, 0, 0, 0)
            Case 30
                Return Color.FromArgb(255, 0, 0, 0)
            Case 31
                Return Color.FromArgb(255, 0, 0, 0)
            Case 32
                Return Color.FromArgb(255, 0, 0, 0)
            Case 33
                Return Color.FromArgb(255, 0, 0, 0)
            Case 34
                Return Color.FromArgb(255, 0, 0, 0)
            Case 35
                Return Color.FromArgb(255, 0, 0, 0)
            Case 36
                Return Color.FromArgb(255, 0, 0, 0)
            Case 37
                Return Color.FromArgb(255, 0, 0, 0)
            Case 38
                Return Color.FromArgb(255, 0, 0, 0)
            Case 39
                Return Color.FromArgb(255, 0, 0, 0)
            Case 40
                Return Color.FromArgb(255, 0, 0, 0)
            Case 41
                Return Color.FromArgb(255, 0, 0, 0)
            Case 42
                Return Color.FromArgb(255, 0, 0, 0)
            Case 43
                Return Color.FromArgb(255, 0, 0, 0)
            Case 44
                Return Color.FromArgb(255, 0, 0, 0)
            Case 45
                Return Color.FromArgb(255, 0, 0, 0)
            Case 46
                Return Color.FromArgb(255, 0, 0, 0)
            Case 47
                Return Color.FromArgb(255, 0, 0, 0)
            Case 48
                Return Color.FromArgb(255, 0, 0, 0)
            Case 49
                Return Color.FromArgb(255, 0, 0, 0)
            Case 50
                Return Color.FromArgb(255, 0, 0, 0)
            Case 51
                Return Color.FromArgb(255, 0, 0, 0)
            Case 52
                Return Color.FromArgb(255, 0, 0, 0)
            Case 53
                Return Color.FromArgb(255, 0, 0, 0)
            Case 54
                Return Color.FromArgb(255, 0, 0, 0)
            Case 55
                Return Color.FromArgb(255, 0, 0, 0)
            Case 56
                Return Color.FromArgb(255, 0, 0, 0)
            Case 57
                Return Color.FromArgb(255, 0, 0, 0)
            Case 58
                Return Color.FromArgb(255, 0, 0, 0)
            Case 59
                Return Color.FromArgb(255, 0, 0, 0)
            Case 60
                Return Color.FromArgb(255, 0, 0, 0)
            Case 61
                Return Color.FromArgb(255, 0, 0, 0)
            Case 62
                Return Color.FromArgb(255, 0, 0, 0)
            Case 63
                Return Color.FromArgb(255, 0, 0, 0)
            Case 64
                Return Color.FromArgb(255, 0, 0, 0)
            Case 65
                Return Color.FromArgb(255, 0, 0, 0)
            Case 66
                Return Color.FromArgb(255, 0, 0, 0)
            Case 67
                Return Color.FromArgb(255, 0, 0, 0)
            Case 68
                Return Color.FromArgb(255, 0, 0, 0)
            Case 69
                Return Color.FromArgb(255, 0, 0, 0)
            Case 70
                Return Color.FromArgb(255, 0, 0, 0)
            Case 71
                Return Color.FromArgb(255, 0, 0, 0)
            Case 72
                Return Color.FromArgb(255, 0, 0, 0)
            Case 73
                Return Color.FromArgb(255, 0, 0, 0)
            Case 74
                Return Color.FromArgb(255, 0, 0, 0)
            Case 75
                Return Color.FromArgb(255, 0, 0, 0)
            Case 76
                Return Color.FromArgb(255, 0, 0, 0)
            Case 77
                Return Color.FromArgb(255, 0, 0, 0)
            Case 78
                Return Color.FromArgb(255, 0, 0, 0)
            Case 79
                Return Color.FromArgb(255, 0, 0, 0)
            Case 80
                Return Color.FromArgb(255, 0, 0, 0)
            Case 81
                Return Color.FromArgb(255, 0, 0, 0)
            Case 82
                Return Color.FromArgb(255, 0, 0, 0)
            Case 83
                Return Color.FromArgb(255, 0, 0, 0)
            Case 84
                Return Color.FromArgb(255, 0, 0, 0)
            Case 85
                Return Color.FromArgb(255, 0, 0, 0)
            Case 86
                Return Color.FromArgb(255, 0, 0, 0)
            Case 87
                Return Color.FromArgb(255, 0, 0, 0)
            Case 88
                Return Color.FromArgb(255, 0, 0, 0)
            Case 89
                Return Color.FromArgb(255, 0, 0, 0)
            Case 90
                Return Color.FromArgb(255, 0, 0, 0)
            Case 91
                Return Color.FromArgb(255, 0, 0, 0)
            Case 92
                Return Color.FromArgb(255, 0, 0, 0)
            Case 93
                Return Color.FromArgb(255, 0, 0, 0)
            Case 94
                Return Color.FromArgb(255, 0, 0, 0)
            Case 95
                Return Color.FromArgb(255, 0, 0, 0)
            Case 96
                Return Color.FromArgb(255, 0, 0, 0)
            Case 97
                Return Color.FromArgb(255, 0, 0, 0)
            Case 98
                Return Color.FromArgb(255, 0, 0, 0)
            Case 99
                Return Color.FromArgb(255, 0, 0, 0)
            Case 100
                Return Color.FromArgb(255, 0, 0, 0)
            Case 101, 102
                Return Color.FromArgb(255, 0, 0, 0)
            Case 103
                Return Color.FromArgb(255, 0, 0, 0)
            Case 104
                Return Color.FromArgb(255, 0, 0, 0)
            Case 105
                Return Color.FromArgb(255, 0, 0, 0)
            Case 106
                Return Color.FromArgb(255, 0, 0, 0)
            Case 107
                Return Color.FromArgb(255, 0, 0, 0)
            Case 108
                Return Color.FromArgb(255, 0, 0, 0)
            Case 109
                Return Color.FromArgb(255, 0, 0, 0)
            Case 110
                Return Color.FromArgb(255, 0, 0, 0)
            Case 111
                Return Color.FromArgb(255, 0, 0, 0)
            Case 112
                Return Color.FromArgb(255, 0, 0, 0)
            Case 113
                Return Color.FromArgb(255, 0, 0, 0)
            Case 114
                Return Color.FromArgb(255, 0, 0, 0)
            Case 115
                Return Color.FromArgb(255, 0, 0, 0)
            Case 116
                Return Color.FromArgb(255, 0, 0, 0)
            Case 117
                Return Color.FromArgb(255, 0, 0, 0)
            Case 118
                Return Color.FromArgb(255, 0, 0, 0)
            Case 119
                Return Color.FromArgb(255, 0, 0, 0)
            Case 120
                Return Color.FromArgb(255, 0, 0, 0)
            Case 121
                Return Color.FromArgb(255, 0, 0, 0)
            Case 122
                Return Color.FromArgb(255, 0, 0, 0)
            Case 123
                Return Color.FromArgb(255, 0, 0, 0)
            Case 124
                Return Color.FromArgb(255, 0, 0, 0)
            Case 125
                Return Color.FromArgb(255, 0, 0, 0)
            Case 126
                Return Color.FromArgb(255, 0, 0, 0)
            Case 127
                Return Color.FromArgb(255, 0, 0, 0)
            Case 128
                Return Color.FromArgb(255, 0, 0, 0)
            Case 129
                Return Color.FromArgb(255, 0, 0, 0)
            Case 130
                Return Color.FromArgb(255, 0, 0, 0)
            Case 131
                Return Color.FromArgb(255, 0, 0, 0)
            Case 132
                Return Color.FromArgb(255, 0, 0, 0)
            Case 133
                Return Color.FromArgb(255, 0, 0, 0)
            Case 134
                Return Color.FromArgb(255, 0, 0, 0)
            Case 135
                Return Color.FromArgb(255, 0, 0, 0)
            Case 136
                Return Color.FromArgb(255, 0, 0, 0)
            Case 137
                Return Color.FromArgb(255, 0, 0, 0)
            Case 138
                Return Color.FromArgb(255, 0, 0, 0)
            Case 139
                Return Color.FromArgb(255, 0, 0, 0)
            Case 140
                Return Color.FromArgb(255, 0, 0, 0)
            Case 141
                Return Color.FromArgb(255, 0, 0, 0)
            Case 142
                Return Color.FromArgb(255, 0, 0, 0)
            Case 143
                Return Color.FromArgb(255, 0, 0, 0)
            Case 144
                Return Color.FromArgb(255, 0, 0, 0)
            Case 145
                Return Color.FromArgb(255, 0, 0, 0)
            Case 146
                Return Color.FromArgb(255, 0, 0, 0)
            Case 147
                Return Color.FromArgb(255, 0, 0, 0)
            Case 148
                Return Color.FromArgb(255, 0, 0, 0)
            Case 149
                Return Color.FromArgb(255, 0, 0, 0)
            Case 150
                Return Color.FromArgb(255, 0, 0, 0)
            Case 151
                Return Color.FromArgb(255, 0, 0, 0)
            Case 152
                Return Color.FromArgb(255, 0, 0, 0)
            Case 153
                Return Color.FromArgb(255, 0, 0, 0)
            Case 154
                Return Color.FromArgb(255, 0, 0, 0)
            Case 155
                Return Color.FromArgb(255, 0, 0, 0)
            Case 156
                Return Color.FromArgb(255, 0, 0, 0)
            Case 157
                Return Color.FromArgb(255, 0, 0, 0)
            Case 158
                Return Color.FromArgb(255, 0, 0, 0)
            Case 159
                Return Color.FromArgb(255, 0, 0, 0)
            Case 160
                Return Color.FromArgb(255, 0, 0, 0)
            Case 161
                Return Color.FromArgb(255, 0, 0, 0)
            Case 162
                Return Color.FromArgb(255, 0, 0, 0)
            Case 163
                Return Color.FromArgb(255, 0, 0, 0)
            Case 164
                Return Color.FromArgb(255, 0, 0, 0)
            Case 165
                Return Color.FromArgb(255, 0, 0, 0)
            Case 166
                Return Color.FromArgb(255, 0, 0, 0)
            Case 167
                Return Color.FromArgb(255, 0, 0, 0)
            Case 168
                Return Color.FromArgb(255, 0, 0, 0)
            Case 169
                Return Color.FromArgb(255, 0, 0, 0)
            Case 170
                Return Color.FromArgb(255, 0, 0, 0)
            Case 171
                Return Color.FromArgb(255, 0, 0, 0)
            Case 172
                Return Color.FromArgb(255, 0, 0, 0)
            Case 173
                Return Color.FromArgb(255, 0, 0, 0)
            Case 174
                Return Color.FromArgb(255, 0, 0, 0)
            Case 175
                Return Color.FromArgb(255, 0, 0, 0)
            Case 176
                Return Color.FromArgb(255, 0, 0, 0)
            ' This is the first non-black entry: (177 − 176) × 4 = 4. Each later case adds 4 to
            ' all three channels equally.
            Case 177
                Return Color.FromArgb(255, 4, 4, 4)
            Case 178
                Return Color.FromArgb(255, 8, 8, 8)
            Case 179
                Return Color.FromArgb(255, 12, 12, 12)
            Case 180
                Return Color.FromArgb(255, 16, 16, 16)
            Case 181
                Return Color.FromArgb(255, 20, 20, 20)
            Case 182
                Return Color.FromArgb(255, 24, 24, 24)
            Case 183
                Return Color.FromArgb(255, 28, 28, 28)
            Case 184
                Return Color.FromArgb(255, 32, 32, 32)
            Case 185
                Return Color.FromArgb(255, 36, 36, 36)
            Case 186
                Return Color.FromArgb(255, 40, 40, 40)
            Case 187
                Return Color.FromArgb(255, 44, 44, 44)
            Case 188
                Return Color.FromArgb(255, 48, 48, 48)
            Case 189
                Return Color.FromArgb(255, 52, 52, 52)
            Case 190
                Return Color.FromArgb(255, 56, 56, 56)
            Case 191
                Return Color.FromArgb(255, 60, 60, 60)
            Case 192
                Return Color.FromArgb(255, 64, 64, 64)
            Case 193
                Return Color.FromArgb(255, 68, 68, 68)
            Case 194
                Return Color.FromArgb(255, 72, 72, 72)
            Case 195
                Return Color.FromArgb(255, 76, 76, 76)
            Case 196
                Return Color.FromArgb(255, 80, 80, 80)
            Case 197
                Return Color.FromArgb(255, 84, 84, 84)
            Case 198
                Return Color.FromArgb(255, 88, 88, 88)
            Case 199
                Return Color.FromArgb(255, 92, 92, 92)
            Case 200
                Return Color.FromArgb(255, 96, 96, 96)
            Case 201
                Return Color.FromArgb(255, 100, 100, 100)
            Case 202
                Return Color.FromArgb(255, 104, 104, 104)
            Case 203
                Return Color.FromArgb(255, 108, 108, 108)
            Case 204
                Return Color.FromArgb(255, 112, 112, 112)
            Case 205
                Return Color.FromArgb(255, 116, 116, 116)
            Case 206
                Return Color.FromArgb(255, 120, 120, 120)
            Case 207
                Return Color.FromArgb(255, 124, 124, 124)
            Case 208
                Return Color.FromArgb(255, 128, 128, 128)
            Case 209
                Return Color.FromArgb(255, 132, 132, 132)
            Case 210
                Return Color.FromArgb(255, 136, 136, 136)
            Case 211
                Return Color.FromArgb(255, 140, 140, 140)
            Case 212
                Return Color.FromArgb(255, 144, 144, 144)
            Case 213
                Return Color.FromArgb(255, 148, 148, 148)
            Case 214
                Return Color.FromArgb(255, 152, 152, 152)
            Case 215
                Return Color.FromArgb(255, 156, 156, 156)
            Case 216
                Return Color.FromArgb(255, 160, 160, 160)
            Case 217
                Return Color.FromArgb(255, 164, 164, 164)
            Case 218
                Return Color.FromArgb(255, 168, 168, 168)
            Case 219
                Return Color.FromArgb(255, 172, 172, 172)
            Case 220
                Return Color.FromArgb(255, 176, 176, 176)
            Case 221
                Return Color.FromArgb(255, 180, 180, 180)
            Case 222
                Return Color.FromArgb(255, 184, 184, 184)
            Case 223
                Return Color.FromArgb(255, 188, 188, 188)
            Case 224
                Return Color.FromArgb(255, 192, 192, 192)
            Case 225
                Return Color.FromArgb(255, 196, 196, 196)
            Case 226
                Return Color.FromArgb(255, 200, 200, 200)
            Case 227
                Return Color.FromArgb(255, 204, 204, 204)
            Case 228
                Return Color.FromArgb(255, 208, 208, 208)
            Case 229
                Return Color.FromArgb(255, 212, 212, 212)
            Case 230
                Return Color.FromArgb(255, 216, 216, 216)
            Case 231
                Return Color.FromArgb(255, 220, 220, 220)
            Case 232
                Return Color.FromArgb(255, 224, 224, 224)
            Case 233
                Return Color.FromArgb(255, 228, 228, 228)
            Case 234
                Return Color.FromArgb(255, 232, 232, 232)
            Case 235
                Return Color.FromArgb(255, 236, 236, 236)
            Case 236
                Return Color.FromArgb(255, 240, 240, 240)
            Case 237
                Return Color.FromArgb(255, 244, 244, 244)
            Case 238
                Return Color.FromArgb(255, 248, 248, 248)
            Case 239
                ' Index 238 already reaches 248, so 239 jumps by 7 to the channel maximum of 255
                ' instead of following the step of 4. Every index after it stays at 255.
                Return Color.FromArgb(255, 255, 255, 255)
            Case 240
                Return Color.FromArgb(255, 255, 255, 255)
            Case 241
                Return Color.FromArgb(255, 255, 255, 255)
            Case 242
                Return Color.FromArgb(255, 255, 255, 255)
            Case 243
                Return Color.FromArgb(255, 255, 255, 255)
            Case 244
                Return Color.FromArgb(255, 255, 255, 255)
            Case 245
                Return Color.FromArgb(255, 255, 255, 255)
            Case 246
                Return Color.FromArgb(255, 255, 255, 255)
            Case 247
                Return Color.FromArgb(255, 255, 255, 255)
            Case 248
                Return Color.FromArgb(255, 255, 255, 255)
            Case 249
                Return Color.FromArgb(255, 255, 255, 255)
            Case 250
                Return Color.FromArgb(255, 255, 255, 255)
            Case 251
                Return Color.FromArgb(255, 255, 255, 255)
            Case 252
                Return Color.FromArgb(255, 255, 255, 255)
            Case 253
                Return Color.FromArgb(255, 255, 255, 255)
            Case 254
                Return Color.FromArgb(255, 255, 255, 255)
            Case 255
                Return Color.FromArgb(255, 255, 255, 255)
        End Select
        ' Reached only for an index outside 0–255, including negatives. Returning Nothing from a
        ' function typed as the Color structure yields its default value, so callers get an empty
        ' Color rather than a null reference.
        Return Nothing
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Takes one of two paths, chosen by Connection.Connected: verify an existing link, or look for
    ''' a newly attached port. Every failure path sets Connection.Connected to False and shows the
    ''' Disconnected image, so the next call takes the port-scan path.
    ''' </summary>
    Public Sub ConnectionManagerOLD()

        ' Deadline for the fixed 300 ms wait after opening a newly found port.
        Dim RescanTime As DateTime
        ' Four-byte receive buffer (indices 0–3). Both paths use it: it holds the reply in the
        ' connected check and the detection bytes in the scan.
        Dim STM32_SysInfo(3) As Byte

        ' Creating the port here guarantees SerialPort1 exists before either path uses it. Both
        ' paths can set it to Nothing on failure, so a later call builds a fresh instance from
        ' Connection.PortName and Connection.BaudRate.
        If SerialPort1 Is Nothing Then
            SerialPort1 = New SerialPort(Connection.PortName, Connection.BaudRate)
            ' Sets the receive buffer to 512 × 1024 = 524,288 bytes.
            SerialPort1.ReadBufferSize = 512 * 1024
        End If

        If Connection.Connected Then

            Dim ConnectionStatus As DateTime
            Dim DisconnectMessage(1) As Byte

            ' The reply must arrive within 500 ms of this moment or the link is treated as lost.
            ConnectionStatus = Now.AddMilliseconds(500)

            ' Only element 0 is set and only that one byte is written, even though the array has
            ' two elements.
            DisconnectMessage(0) = &HCB

            Try

                If SerialPort1.IsOpen Then

                    ' Clears stale input first, so the byte count checked below reflects only the
                    ' reply to this request.
                    SerialPort1.DiscardInBuffer()

                    SerialPort1.Write(DisconnectMessage, 0, 1)

                    ' Busy-polls until the deadline. It stops early only when exactly 4 bytes are
                    ' waiting; if more than 4 arrive, it keeps spinning until the 500 ms are up.
                    Do Until Now >= ConnectionStatus

                        If SerialPort1.BytesToRead = 4 Then
                            Exit Do
                        End If
                    Loop

                    ' A reply shorter than 4 bytes at the deadline counts as a lost link.
                    ' MenuBar_Update is called so the menus reflect the disconnected state, then
                    ' the port is closed.
                    If SerialPort1.BytesToRead < 4 Then
                        TSB_ConnectionStatus.Image = My.Resources.Disconnected
                        Connection.Connected = False
                        Me.MenuBar_Update()
                        SerialPort1.Close()
                        Exit Sub
                    End If

                    ' Reads exactly 4 bytes. Any bytes beyond the fourth stay in the input buffer
                    ' until the next DiscardInBuffer.
                    SerialPort1.Read(STM32_SysInfo, 0, 4)

                    ' Only the first byte is checked. The link stays up when it equals the
                    ' character code of "M" or "T"; bytes 1–3 are ignored.
                    If STM32_SysInfo(0) <> Asc("M") And STM32_SysInfo(0) <> Asc("T") Then
                        TSB_ConnectionStatus.Image = My.Resources.Disconnected
                        Connection.Connected = False
                        Me.MenuBar_Update()
                        SerialPort1.Close()
                        Exit Sub
                    End If

                Else

                    ' A port that is no longer open is dropped rather than closed. The next call
                    ' recreates it at the top of the method.
                    SerialPort1 = Nothing
                    TSB_ConnectionStatus.Image = My.Resources.Disconnected
                    Connection.Connected = False
                    Me.MenuBar_Update()
                    Exit Sub

                End If


            Catch

                ' Any exception while talking to the port leads here. The port is closed when it
                ' is still open; otherwise finalization of the saved base stream is suppressed
                ' before both references are cleared.
                If SerialPort1 IsNot Nothing Then

                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()

                    Else

                        GC.SuppressFinalize(SafeBaseStream)

                    End If

                    ' Clearing both references forces the next call to build a new SerialPort.
                    ' SafeBaseStream is set again only when the scan path opens a port.
                    SerialPort1 = Nothing
                    SafeBaseStream = Nothing

                End If

                ' Same disconnected state as the other failure paths, so the next call switches to
                ' scanning.
                TSB_ConnectionStatus.Image = My.Resources.Disconnected
                Connection.Connected = False
                Me.MenuBar_Update()
                Exit Sub

            End Try

        Else

            ' Scan path: a port is opened only when the system port list has changed since the
            ' last saved snapshot.
            Dim CurrentPorts As String() = SerialPort.GetPortNames

            ' With no ports present, nothing runs and PortNamesListSave keeps its old contents, so
            ' the next non-empty list is compared against that older snapshot.
            If CurrentPorts.Length <> 0 Then

                ' An unchanged count means no scan and no snapshot update. A swap of one port for
                ' another keeps the same count and therefore goes unnoticed.
                If CurrentPorts.Length <> PortNamesListSave.Length Then

                    Try

                        ' Only a growth of exactly one port triggers a connection attempt.
                        ' Removals or growth by two or more just refresh the snapshot below.
                        If CurrentPorts.Length = PortNamesListSave.Length + 1 Then

                            ' SerialPort1 is never Nothing here because of the creation at the top
                            ' of the method. It must be closed before PortName can be changed.
                            SerialPort1.Close()

                            ' Sorting both lists with the same string ordering lines them up, so
                            ' the first position where they differ is the added port.
                            Array.Sort(CurrentPorts)
                            Array.Sort(PortNamesListSave)

                            Dim LoopSounter As Integer

                            ' Finds the added name. Example: saved {COM1, COM3} and current {COM1,
                            ' COM2, COM3} differ at index 1, giving COM2. If saved {COM1, COM3}
                            ' and current {COM1, COM3, COM4}, no earlier index differs, so the
                            ' last entry, COM4, is chosen.
                            For LoopSounter = 0 To CurrentPorts.Length - 1

                                ' This check runs before the comparison so that PortNamesListSave,
                                ' which is one element shorter, is never indexed past its end.
                                If LoopSounter = CurrentPorts.Length - 1 Then
                                    SerialPort1.PortName = CurrentPorts(LoopSounter)
                                    Exit For
                                End If

                                ' String.Compare returns 0 only for equal names; the first
                                ' mismatch is the new port.
                                If String.Compare(CurrentPorts(LoopSounter), PortNamesListSave(LoopSounter)) <> 0 Then
                                    SerialPort1.PortName = CurrentPorts(LoopSounter)
                                    Exit For
                                End If

                            Next

                            ' Opens the port at the baud rate it already had; Connection.BaudRate
                            ' set below is not applied to SerialPort1 in this method.
                            SerialPort1.Open()
                            ' Keeps the base stream so the failure path of a later call can
                            ' suppress its finalization after the port itself is gone.
                            SafeBaseStream = SerialPort1.BaseStream

                            ' Blocks the calling thread for 300 ms with an empty loop, giving
                            ' incoming bytes time to collect.
                            RescanTime = Now.AddMilliseconds(300)

                            Do

                            Loop While RescanTime > Now

                            ' Fewer than 4 waiting bytes means no connection attempt this time;
                            ' the snapshot is still updated below, so this port is not tried again
                            ' until the count changes.
                            If SerialPort1.BytesToRead >= 4 Then

                                ' Zero marks "no code found"; a pattern match below replaces it
                                ' with the value from BRRToBaudRate.
                                Connection.BaudRate = 0
                                SerialPort1.Read(STM32_SysInfo, 0, 4)

                                If STM32_SysInfo(0) = Asc("T") And STM32_SysInfo(1) = Asc("T") And STM32_SysInfo(2) = Asc("I") Then
                                    Connection.BaudRate = BRRToBaudRate(STM32_SysInfo(3))
                                End If
                                If STM32_SysInfo(0) = Asc("T") And STM32_SysInfo(1) = Asc("I") And STM32_SysInfo(3) = Asc("T") Then
                                    Connection.BaudRate = BRRToBaudRate(STM32_SysInfo(2))
                                End If
                                If STM32_SysInfo(0) = Asc("I") And STM32_SysInfo(2) = Asc("T") And STM32_SysInfo(3) = Asc("T") Then
                                    Connection.BaudRate = BRRToBaudRate(STM32_SysInfo(1))
                                End If
                                ' Rotation x T T I: byte 0 holds the code. If more than one
                                ' rotation matches, the later check overwrites the earlier result.
                                If STM32_SysInfo(1) = Asc("T") And STM32_SysInfo(2) = Asc("T") And STM32_SysInfo(3) = Asc("I") Then
                                    Connection.BaudRate = BRRToBaudRate(STM32_SysInfo(0))
                                End If

                                ' A positive rate means a code was found and mapped. On failure,
                                ' Connection.BaudRate falls back to 115200, which the top of the
                                ' method uses only when it next creates a port.
                                If Connection.BaudRate > 0 Then

                                    Connection.Connected = True
                                    TSB_ConnectionStatus.Image = My.Resources.Connected
                                    MainToolStrip.Refresh()
                                    ' Drops any leftover input so later reads start clean. Exit
                                    ' Sub here skips the snapshot update below, so the saved list
                                    ' still lacks the new port when the link later drops, and that
                                    ' port will be seen as new again.
                                    SerialPort1.DiscardInBuffer()
                                    Exit Sub

                                Else : Connection.BaudRate = 115200
                                End If

                            End If

                        End If

                    Catch
                    End Try

                    ' Replaces the snapshot with the current list. This runs after every
                    ' changed-count scan that did not connect, including removals and failed
                    ' attempts, and any error is swallowed.
                    Try

                        ' Array.Resize copies the old elements into the resized array, so clearing
                        ' first and then copying CurrentPorts over it leaves exactly the current
                        ' names.
                        Array.Clear(PortNamesListSave, 0, PortNamesListSave.Length)
                        Array.Resize(PortNamesListSave, CurrentPorts.Length)
                        CurrentPorts.CopyTo(PortNamesListSave, 0)

                    Catch
                    End Try

                End If

            End If

        End If

    End Sub

#End Region

End Class
