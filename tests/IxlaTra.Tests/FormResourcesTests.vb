''' <summary>
''' The threshold editor takes its preset list from Form_Threshold_Editor.resx; ApplyToTrace stores
''' GetTestStandardFromName of the chosen item, and Init reselects the item by the standard's Name.
''' </summary>
Public Class FormResourcesTests

    <Fact>
    Public Sub ThresholdPresetsAreCustomThenEachStandardUnderItsOwnName()
        Using main As New frmMain, editor As New Form_Threshold_Editor
            main.InitializeDefaultTestStandards()
            Dim presets = CType(editor.Controls("ComboBox_Presets"), System.Windows.Forms.ComboBox).Items
            Assert.Equal(23, presets.Count)
            Assert.Equal("Custom", CStr(presets(0)))
            Assert.Null(editor.GetTestStandardFromName(presets(0)))
            For i = 1 To 22
                Assert.Equal(CStr(presets(i)), editor.GetTestStandardFromName(presets(i)).Name)
            Next
        End Using
    End Sub

End Class
