Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.7.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Km")>  _
        Public Property DistanceUnit() As String
            Get
                Return CType(Me("DistanceUnit"),String)
            End Get
            Set
                Me("DistanceUnit") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("""""")>  _
        Public Property FileDirectory() As String
            Get
                Return CType(Me("FileDirectory"),String)
            End Get
            Set
                Me("FileDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property FirstRun() As Boolean
            Get
                Return CType(Me("FirstRun"),Boolean)
            End Get
            Set
                Me("FirstRun") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.468")>  _
        Public Property IORSave() As String
            Get
                Return CType(Me("IORSave"),String)
            End Get
            Set
                Me("IORSave") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.8")>  _
        Public Property PassFailThreshSplice() As Double
            Get
                Return CType(Me("PassFailThreshSplice"),Double)
            End Get
            Set
                Me("PassFailThreshSplice") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-60")>  _
        Public Property PassFailThreshORL() As Integer
            Get
                Return CType(Me("PassFailThreshORL"),Integer)
            End Get
            Set
                Me("PassFailThreshORL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property PassFailThreshLink() As Integer
            Get
                Return CType(Me("PassFailThreshLink"),Integer)
            End Get
            Set
                Me("PassFailThreshLink") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property PassFailThreshEnd() As Double
            Get
                Return CType(Me("PassFailThreshEnd"),Double)
            End Get
            Set
                Me("PassFailThreshEnd") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("High")>  _
        Public Property EventSense() As String
            Get
                Return CType(Me("EventSense"),String)
            End Get
            Set
                Me("EventSense") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2Point")>  _
        Public Property LossMode() As String
            Get
                Return CType(Me("LossMode"),String)
            End Get
            Set
                Me("LossMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Units() As Global.IxlaTra.UoM.Unit
            Get
                Return CType(Me("Units"),Global.IxlaTra.UoM.Unit)
            End Get
            Set
                Me("Units") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SuppressHeaderError() As Boolean
            Get
                Return CType(Me("SuppressHeaderError"),Boolean)
            End Get
            Set
                Me("SuppressHeaderError") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ShowHoverPreview() As Boolean
            Get
                Return CType(Me("ShowHoverPreview"),Boolean)
            End Get
            Set
                Me("ShowHoverPreview") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property TutorialMode() As Boolean
            Get
                Return CType(Me("TutorialMode"),Boolean)
            End Get
            Set
                Me("TutorialMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AA() As Boolean
            Get
                Return CType(Me("AA"),Boolean)
            End Get
            Set
                Me("AA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.25")>  _
        Public Property PassFailThreshMacro() As Double
            Get
                Return CType(Me("PassFailThreshMacro"),Double)
            End Get
            Set
                Me("PassFailThreshMacro") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ColumnEnabled_Range() As Boolean
            Get
                Return CType(Me("ColumnEnabled_Range"),Boolean)
            End Get
            Set
                Me("ColumnEnabled_Range") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ColumnEnabled_Wavelength() As Boolean
            Get
                Return CType(Me("ColumnEnabled_Wavelength"),Boolean)
            End Get
            Set
                Me("ColumnEnabled_Wavelength") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ColumnEnabled_Date() As Boolean
            Get
                Return CType(Me("ColumnEnabled_Date"),Boolean)
            End Get
            Set
                Me("ColumnEnabled_Date") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ColumnEnabled_PulseWidth() As Boolean
            Get
                Return CType(Me("ColumnEnabled_PulseWidth"),Boolean)
            End Get
            Set
                Me("ColumnEnabled_PulseWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ColumnEnabled_Pass() As Boolean
            Get
                Return CType(Me("ColumnEnabled_Pass"),Boolean)
            End Get
            Set
                Me("ColumnEnabled_Pass") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("""""")>  _
        Public Property LastFirmwareUpgradeDirectoryPath() As String
            Get
                Return CType(Me("LastFirmwareUpgradeDirectoryPath"),String)
            End Get
            Set
                Me("LastFirmwareUpgradeDirectoryPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property GraphLeftClickSnap() As Boolean
            Get
                Return CType(Me("GraphLeftClickSnap"),Boolean)
            End Get
            Set
                Me("GraphLeftClickSnap") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AnalysisMode_Certification() As Boolean
            Get
                Return CType(Me("AnalysisMode_Certification"),Boolean)
            End Get
            Set
                Me("AnalysisMode_Certification") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.IxlaTra.My.MySettings
            Get
                Return Global.IxlaTra.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
