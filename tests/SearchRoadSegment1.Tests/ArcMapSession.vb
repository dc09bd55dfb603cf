Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ArcMap
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Geodatabase

''' <summary>Starts the ArcMap stand-in as its program does, on the sample layers and a new workspace.</summary>
Friend Module ArcMapSession

    Public ReadOnly Folder As String = Program.Folder

    Public Function Start() As MxApplication
        Return Restart(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Default.gdb"))
    End Function

    ''' <summary>A new ArcMap in data view on the given workspace and the sample layers.</summary>
    Public Function Restart(ByVal workspace As String) As MxApplication
        CloseWindows()
        Environment.SetEnvironmentVariable("ARCMAP_LAYERS", Nothing)
        Environment.SetEnvironmentVariable("ARCMAP_VIEW", Nothing)
        Environment.SetEnvironmentVariable("ARCMAP_WORKSPACE", workspace)
        Return Program.StartApplication()
    End Function

    Public Function CreateButton() As ESRI.ArcGIS.Desktop.AddIns.Button
        Return AddInConfig.Load(Path.Combine(Folder, "Config.esriaddinx")).CreateButton(Folder)
    End Function

    Public Function SearchWindows() As List(Of frmSearchSegment)
        Return Application.OpenForms.OfType(Of frmSearchSegment)().ToList()
    End Function

    ''' <summary>Presses the button and returns the search window it shows.</summary>
    Public Function OpenSearchWindow() As frmSearchSegment
        CreateButton().Click()
        Return SearchWindows().Single()
    End Function

    ''' <summary>The one layer of ArcMap's focus map that has the name.</summary>
    Public Function FocusMapLayer(ByVal name As String) As ILayer
        Dim map As IMap = CType(AddInHost.Application.Document, IMxDocument).FocusMap
        Return Enumerable.Range(0, map.LayerCount).Select(Function(i) map.Layer(i)).Single(Function(l) l.Name = name)
    End Function

    ''' <summary>The rows of the Search_Segment table, read as the window reads them: through the Search Segment layer.</summary>
    Public Function SearchSegments() As IFeatureCursor
        Return CType(FocusMapLayer("Search Segment"), IFeatureLayer).FeatureClass.Search(Nothing, False)
    End Function

    ''' <summary>The one row of the Search_Segment table.</summary>
    Public Function StoredSegment() As IRow
        Return SearchSegments().NextFeature()
    End Function

    Public Function Stored(ByVal row As IRow, ByVal field As String) As Object
        Return row.Value(row.Fields.FindField(field))
    End Function

    ''' <summary>Runs the action, closing each message box it shows; returns their texts.</summary>
    Public Function ClosingMessageBoxes(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub(sender, e)
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    Public Sub CloseWindows()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
    End Sub

End Module
