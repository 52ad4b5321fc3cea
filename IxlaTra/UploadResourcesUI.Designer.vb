<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UploadResourcesUI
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UploadResourcesUI))
        Me.Button_Go = New System.Windows.Forms.Button()
        Me.TextBox_Instructions = New System.Windows.Forms.TextBox()
        Me.ProgressBar_Total = New System.Windows.Forms.ProgressBar()
        Me.ProgressBar_File = New System.Windows.Forms.ProgressBar()
        Me.TextBox_Status = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'Button_Go
        '
        resources.ApplyResources(Me.Button_Go, "Button_Go")
        Me.Button_Go.Name = "Button_Go"
        Me.Button_Go.UseVisualStyleBackColor = True
        '
        'TextBox_Instructions
        '
        resources.ApplyResources(Me.TextBox_Instructions, "TextBox_Instructions")
        Me.TextBox_Instructions.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.TextBox_Instructions.Name = "TextBox_Instructions"
        '
        'ProgressBar_Total
        '
        resources.ApplyResources(Me.ProgressBar_Total, "ProgressBar_Total")
        Me.ProgressBar_Total.Name = "ProgressBar_Total"
        Me.ProgressBar_Total.Step = 1
        '
        'ProgressBar_File
        '
        resources.ApplyResources(Me.ProgressBar_File, "ProgressBar_File")
        Me.ProgressBar_File.Name = "ProgressBar_File"
        Me.ProgressBar_File.Step = 1
        '
        'TextBox_Status
        '
        resources.ApplyResources(Me.TextBox_Status, "TextBox_Status")
        Me.TextBox_Status.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.TextBox_Status.Name = "TextBox_Status"
        '
        'OpenFileDialog1
        '
        resources.ApplyResources(Me.OpenFileDialog1, "OpenFileDialog1")
        Me.OpenFileDialog1.InitialDirectory = "c:\"
        '
        'UploadResourcesUI
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ProgressBar_File)
        Me.Controls.Add(Me.ProgressBar_Total)
        Me.Controls.Add(Me.TextBox_Status)
        Me.Controls.Add(Me.TextBox_Instructions)
        Me.Controls.Add(Me.Button_Go)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UploadResourcesUI"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_Go As System.Windows.Forms.Button
    Friend WithEvents TextBox_Instructions As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar_Total As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBar_File As System.Windows.Forms.ProgressBar
    Friend WithEvents TextBox_Status As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
