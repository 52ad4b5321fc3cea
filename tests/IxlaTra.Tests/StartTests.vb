''' <summary>
''' frmMain's InitializeComponent nests and binds the controls the start and its handlers rely on:
''' the lists and Tab_Control in SplitContainer1, the OTDR page's graph and sub-tabs, the context
''' menus, the connection timer that nothing else starts, and KeyPreview for the d-b-g sequence.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainFormHoldsTheControlsWhereTheCodeLooksForThem()
        Using main As New frmMain
            Dim find = Function(name As String) main.Controls.Find(name, True).Single()
            Dim fileList = CType(find("ListView_FileList"), System.Windows.Forms.ListView)
            Dim eventList = CType(find("ListView_EventList"), System.Windows.Forms.ListView)
            Dim split1 = CType(find("SplitContainer1"), System.Windows.Forms.SplitContainer)

            Assert.Same(split1.Panel1, fileList.Parent)
            Assert.Same(split1.Panel1, find("ListView_ProjectList").Parent)
            Assert.Same(split1.Panel2, find("Tab_Control").Parent)
            Assert.Equal({"OTDR_Tab_Page", "OSA_Tab_Page", "TLS_Tab_Page", "LTS_Tab_Page"},
                         CType(find("Tab_Control"), System.Windows.Forms.TabControl).TabPages.Cast(Of System.Windows.Forms.TabPage).Select(Function(p) p.Name))
            Assert.True(find("OTDR_Tab_Page").Contains(find("OTDR_Graph")))
            Assert.True(find("OTDR_Tab_Page").Contains(find("TabControl2")))
            Assert.Same(find("Tab_EventTable"), eventList.Parent)

            Assert.Equal(System.Windows.Forms.View.Details, fileList.View)
            Assert.Equal(6, fileList.Columns.Count)
            Assert.Equal(8, eventList.Columns.Count)
            Assert.Equal("FileList_ContextMenuStrip", fileList.ContextMenuStrip.Name)
            Assert.Equal("EventContextMenu", eventList.ContextMenuStrip.Name)
            Assert.Equal("ContextMenuStrip_FileListDirectoryTextBox", find("TextBox_FileListDirectory").ContextMenuStrip.Name)

            Dim timer = CType(GetType(frmMain).GetProperty("ConnectionManagerTimer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), System.Windows.Forms.Timer)
            Assert.True(timer.Enabled)
            Assert.Equal(10, timer.Interval)
            Assert.True(main.KeyPreview)
        End Using
    End Sub

End Class
