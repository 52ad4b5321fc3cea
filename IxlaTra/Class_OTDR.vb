' Owns the main trace graph, two overview maps and the information tabs of the OTDR view, and
' creates and refreshes them together. The graph is given this object so it can reach the other
' parts. The event table is bound to the main form's event list. The primary trace is reloaded
' through the main form, which unloads it and loads it again from its file path.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Math
Imports ZedGraph

Public Class Class_OTDR

    Public WithEvents Graph As Class_OTDR_Graph
    Public Map As Class_OTDR_Map
    Public Preview As Class_OTDR_Map

    Public IdentificationTab As Class_OTDR_Identification_Tab
    Public MeasurementTab As Class_OTDR_Measurement_Tab
    Public ThresholdTab As Class_OTDR_Thresholds_Tab
    Public SummaryTab As Class_OTDR_Summary_Tab
    Public SchematicTab As Class_OTDR_Schematic_Tab
    Public EventTable As Class_OTDR_EventTable
    Public ScopeTab As Class_OTDR_Scope_Tab
    Public LTSTab As Class_OTDR_LTS_Tab

    Public Sub New(ByRef zgGraph As ZedGraphControl, ByRef zgMap As ZedGraphControl, ByRef zgPreview As ZedGraphControl)
        Graph = New Class_OTDR_Graph(zgGraph, Me)
        Map = New Class_OTDR_Map(zgMap)
        ' Preview uses the map class, but below its cursors, zoom box and axes are hidden, which
        ' leaves only its curves visible.
        Preview = New Class_OTDR_Map(zgPreview)

        IdentificationTab = New Class_OTDR_Identification_Tab()
        MeasurementTab = New Class_OTDR_Measurement_Tab()
        ThresholdTab = New Class_OTDR_Thresholds_Tab()
        SummaryTab = New Class_OTDR_Summary_Tab()
        SchematicTab = New Class_OTDR_Schematic_Tab()
        EventTable = New Class_OTDR_EventTable(frmMain.ListView_EventList, Me)
        ScopeTab = New Class_OTDR_Scope_Tab()
        LTSTab = New Class_OTDR_LTS_Tab()

        Preview.Cursors(0).Visible = False
        Preview.Cursors(1).Visible = False

        Preview.ViewWindow.IsVisible = False
        Preview.GraphControl.GraphPane.XAxis.IsVisible = False
        Preview.GraphControl.GraphPane.YAxis.IsVisible = False
    End Sub

    Public Sub Refresh()
        Graph.Refresh()
        Map.Refresh()
        IdentificationTab.Refresh()
        ThresholdTab.Refresh()
        SummaryTab.Refresh()
        SchematicTab.Refresh()
        EventTable.Refresh()
        LTSTab.Refresh()
    End Sub

    Public Sub ReloadPrimaryTrace()
        If Not Graph.PrimaryTrace Is Nothing Then
            Try
                ' The path is read first because the next call removes the trace from the graph.
                ' Any exception from either step is caught and dropped without a message.
                Dim path As String = Graph.PrimaryTrace.FilePath
                frmMain.UnloadTraceFromGraph(Graph.PrimaryTrace)
                frmMain.LoadTelcordiaTraceFromPath(path)
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
