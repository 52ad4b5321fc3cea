<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Threshold_Editor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Threshold_Editor))
        Me.TextBox_SpliceLoss = New System.Windows.Forms.TextBox()
        Me.Label_SpliceLoss = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox_ConnectorLoss = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBox_SpanAtt = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Reflectance = New System.Windows.Forms.CheckBox()
        Me.CheckBox_ConnectorLoss = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SpliceLoss = New System.Windows.Forms.CheckBox()
        Me.TextBox_Reflectance = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox_SpanAtt = New System.Windows.Forms.TextBox()
        Me.CheckBox_Attenuation = New System.Windows.Forms.CheckBox()
        Me.TextBox_Attenuation = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CheckBox_LinkLength = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SystemORL = New System.Windows.Forms.CheckBox()
        Me.TextBox_LinkLength = New System.Windows.Forms.TextBox()
        Me.TextBox_SystemORL = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CheckBox_LinkLoss = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox_LinkLoss = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CheckBox_EOF = New System.Windows.Forms.CheckBox()
        Me.Label_EOF_Thresh = New System.Windows.Forms.Label()
        Me.Button_Save = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Button_ApplyToSelected = New System.Windows.Forms.Button()
        Me.Button_ApplyToDirectory = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ComboBox_Presets = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox_SpliceLoss
        '
        resources.ApplyResources(Me.TextBox_SpliceLoss, "TextBox_SpliceLoss")
        Me.TextBox_SpliceLoss.Name = "TextBox_SpliceLoss"
        '
        'Label_SpliceLoss
        '
        resources.ApplyResources(Me.Label_SpliceLoss, "Label_SpliceLoss")
        Me.Label_SpliceLoss.Name = "Label_SpliceLoss"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TextBox_ConnectorLoss
        '
        resources.ApplyResources(Me.TextBox_ConnectorLoss, "TextBox_ConnectorLoss")
        Me.TextBox_ConnectorLoss.Name = "TextBox_ConnectorLoss"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.CheckBox_SpanAtt)
        Me.Panel1.Controls.Add(Me.CheckBox_Reflectance)
        Me.Panel1.Controls.Add(Me.CheckBox_ConnectorLoss)
        Me.Panel1.Controls.Add(Me.CheckBox_SpliceLoss)
        Me.Panel1.Controls.Add(Me.TextBox_Reflectance)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label_SpliceLoss)
        Me.Panel1.Controls.Add(Me.TextBox_ConnectorLoss)
        Me.Panel1.Controls.Add(Me.TextBox_SpliceLoss)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.TextBox_SpanAtt)
        Me.Panel1.Name = "Panel1"
        '
        'CheckBox_SpanAtt
        '
        resources.ApplyResources(Me.CheckBox_SpanAtt, "CheckBox_SpanAtt")
        Me.CheckBox_SpanAtt.Name = "CheckBox_SpanAtt"
        Me.CheckBox_SpanAtt.UseVisualStyleBackColor = True
        '
        'CheckBox_Reflectance
        '
        resources.ApplyResources(Me.CheckBox_Reflectance, "CheckBox_Reflectance")
        Me.CheckBox_Reflectance.Name = "CheckBox_Reflectance"
        Me.CheckBox_Reflectance.UseVisualStyleBackColor = True
        '
        'CheckBox_ConnectorLoss
        '
        resources.ApplyResources(Me.CheckBox_ConnectorLoss, "CheckBox_ConnectorLoss")
        Me.CheckBox_ConnectorLoss.Name = "CheckBox_ConnectorLoss"
        Me.CheckBox_ConnectorLoss.UseVisualStyleBackColor = True
        '
        'CheckBox_SpliceLoss
        '
        resources.ApplyResources(Me.CheckBox_SpliceLoss, "CheckBox_SpliceLoss")
        Me.CheckBox_SpliceLoss.Name = "CheckBox_SpliceLoss"
        Me.CheckBox_SpliceLoss.UseVisualStyleBackColor = True
        '
        'TextBox_Reflectance
        '
        resources.ApplyResources(Me.TextBox_Reflectance, "TextBox_Reflectance")
        Me.TextBox_Reflectance.Name = "TextBox_Reflectance"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'TextBox_SpanAtt
        '
        resources.ApplyResources(Me.TextBox_SpanAtt, "TextBox_SpanAtt")
        Me.TextBox_SpanAtt.Name = "TextBox_SpanAtt"
        '
        'CheckBox_Attenuation
        '
        resources.ApplyResources(Me.CheckBox_Attenuation, "CheckBox_Attenuation")
        Me.CheckBox_Attenuation.Name = "CheckBox_Attenuation"
        Me.CheckBox_Attenuation.UseVisualStyleBackColor = True
        '
        'TextBox_Attenuation
        '
        resources.ApplyResources(Me.TextBox_Attenuation, "TextBox_Attenuation")
        Me.TextBox_Attenuation.Name = "TextBox_Attenuation"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.CheckBox_Attenuation)
        Me.Panel2.Controls.Add(Me.CheckBox_LinkLength)
        Me.Panel2.Controls.Add(Me.TextBox_Attenuation)
        Me.Panel2.Controls.Add(Me.CheckBox_SystemORL)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.TextBox_LinkLength)
        Me.Panel2.Controls.Add(Me.TextBox_SystemORL)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.CheckBox_LinkLoss)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.TextBox_LinkLoss)
        Me.Panel2.Name = "Panel2"
        '
        'CheckBox_LinkLength
        '
        resources.ApplyResources(Me.CheckBox_LinkLength, "CheckBox_LinkLength")
        Me.CheckBox_LinkLength.Name = "CheckBox_LinkLength"
        Me.CheckBox_LinkLength.UseVisualStyleBackColor = True
        '
        'CheckBox_SystemORL
        '
        resources.ApplyResources(Me.CheckBox_SystemORL, "CheckBox_SystemORL")
        Me.CheckBox_SystemORL.Name = "CheckBox_SystemORL"
        Me.CheckBox_SystemORL.UseVisualStyleBackColor = True
        '
        'TextBox_LinkLength
        '
        resources.ApplyResources(Me.TextBox_LinkLength, "TextBox_LinkLength")
        Me.TextBox_LinkLength.Name = "TextBox_LinkLength"
        '
        'TextBox_SystemORL
        '
        resources.ApplyResources(Me.TextBox_SystemORL, "TextBox_SystemORL")
        Me.TextBox_SystemORL.Name = "TextBox_SystemORL"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'CheckBox_LinkLoss
        '
        resources.ApplyResources(Me.CheckBox_LinkLoss, "CheckBox_LinkLoss")
        Me.CheckBox_LinkLoss.Name = "CheckBox_LinkLoss"
        Me.CheckBox_LinkLoss.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'TextBox_LinkLoss
        '
        resources.ApplyResources(Me.TextBox_LinkLoss, "TextBox_LinkLoss")
        Me.TextBox_LinkLoss.Name = "TextBox_LinkLoss"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.CheckBox_EOF)
        Me.Panel3.Controls.Add(Me.Label_EOF_Thresh)
        Me.Panel3.Name = "Panel3"
        '
        'CheckBox_EOF
        '
        resources.ApplyResources(Me.CheckBox_EOF, "CheckBox_EOF")
        Me.CheckBox_EOF.Name = "CheckBox_EOF"
        Me.CheckBox_EOF.UseVisualStyleBackColor = True
        '
        'Label_EOF_Thresh
        '
        resources.ApplyResources(Me.Label_EOF_Thresh, "Label_EOF_Thresh")
        Me.Label_EOF_Thresh.Name = "Label_EOF_Thresh"
        '
        'Button_Save
        '
        resources.ApplyResources(Me.Button_Save, "Button_Save")
        Me.Button_Save.Name = "Button_Save"
        Me.Button_Save.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        resources.ApplyResources(Me.Button_Cancel, "Button_Cancel")
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'Button_ApplyToSelected
        '
        resources.ApplyResources(Me.Button_ApplyToSelected, "Button_ApplyToSelected")
        Me.Button_ApplyToSelected.Name = "Button_ApplyToSelected"
        Me.Button_ApplyToSelected.UseVisualStyleBackColor = True
        '
        'Button_ApplyToDirectory
        '
        resources.ApplyResources(Me.Button_ApplyToDirectory, "Button_ApplyToDirectory")
        Me.Button_ApplyToDirectory.Name = "Button_ApplyToDirectory"
        Me.Button_ApplyToDirectory.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'ComboBox_Presets
        '
        resources.ApplyResources(Me.ComboBox_Presets, "ComboBox_Presets")
        Me.ComboBox_Presets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Presets.Items.AddRange(New Object() {resources.GetString("ComboBox_Presets.Items"), resources.GetString("ComboBox_Presets.Items1"), resources.GetString("ComboBox_Presets.Items2"), resources.GetString("ComboBox_Presets.Items3"), resources.GetString("ComboBox_Presets.Items4"), resources.GetString("ComboBox_Presets.Items5"), resources.GetString("ComboBox_Presets.Items6"), resources.GetString("ComboBox_Presets.Items7"), resources.GetString("ComboBox_Presets.Items8"), resources.GetString("ComboBox_Presets.Items9"), resources.GetString("ComboBox_Presets.Items10"), resources.GetString("ComboBox_Presets.Items11"), resources.GetString("ComboBox_Presets.Items12"), resources.GetString("ComboBox_Presets.Items13"), resources.GetString("ComboBox_Presets.Items14"), resources.GetString("ComboBox_Presets.Items15"), resources.GetString("ComboBox_Presets.Items16"), resources.GetString("ComboBox_Presets.Items17"), resources.GetString("ComboBox_Presets.Items18"), resources.GetString("ComboBox_Presets.Items19"), resources.GetString("ComboBox_Presets.Items20"), resources.GetString("ComboBox_Presets.Items21"), resources.GetString("ComboBox_Presets.Items22")})
        Me.ComboBox_Presets.Name = "ComboBox_Presets"
        '
        'Form_Threshold_Editor
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ComboBox_Presets)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Button_ApplyToDirectory)
        Me.Controls.Add(Me.Button_ApplyToSelected)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Save)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Threshold_Editor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBox_SpliceLoss As Windows.Forms.TextBox
    Friend WithEvents Label_SpliceLoss As Windows.Forms.Label
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents TextBox_ConnectorLoss As Windows.Forms.TextBox
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents TextBox_Reflectance As Windows.Forms.TextBox
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Panel2 As Windows.Forms.Panel
    Friend WithEvents TextBox_SystemORL As Windows.Forms.TextBox
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents TextBox_SpanAtt As Windows.Forms.TextBox
    Friend WithEvents TextBox_LinkLoss As Windows.Forms.TextBox
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents Panel3 As Windows.Forms.Panel
    Friend WithEvents Label_EOF_Thresh As Windows.Forms.Label
    Friend WithEvents Button_Save As Windows.Forms.Button
    Friend WithEvents Button_Cancel As Windows.Forms.Button
    Friend WithEvents CheckBox_ConnectorLoss As Windows.Forms.CheckBox
    Friend WithEvents CheckBox_SpliceLoss As Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Reflectance As Windows.Forms.CheckBox
    Friend WithEvents CheckBox_SystemORL As Windows.Forms.CheckBox
    Friend WithEvents CheckBox_LinkLoss As Windows.Forms.CheckBox
    Friend WithEvents CheckBox_EOF As Windows.Forms.CheckBox
    Friend WithEvents Button_ApplyToSelected As Windows.Forms.Button
    Friend WithEvents Button_ApplyToDirectory As Windows.Forms.Button
    Friend WithEvents CheckBox_Attenuation As Windows.Forms.CheckBox
    Friend WithEvents TextBox_Attenuation As Windows.Forms.TextBox
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents CheckBox_LinkLength As Windows.Forms.CheckBox
    Friend WithEvents TextBox_LinkLength As Windows.Forms.TextBox
    Friend WithEvents Label10 As Windows.Forms.Label
    Friend WithEvents Label11 As Windows.Forms.Label
    Friend WithEvents ComboBox_Presets As Windows.Forms.ComboBox
    Friend WithEvents CheckBox_SpanAtt As Windows.Forms.CheckBox
End Class
