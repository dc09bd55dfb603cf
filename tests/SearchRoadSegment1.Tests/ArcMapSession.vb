Imports System.IO
Imports System.Windows.Forms
Imports ArcMap
Imports ESRI.ArcGIS.Desktop.AddIns

''' <summary>Starts the ArcMap stand-in as its program does, on the sample layers and a new workspace.</summary>
Friend Module ArcMapSession

    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function Start(Optional ByVal layoutView As Boolean = False) As MxApplication
        CloseWindows()
        Environment.SetEnvironmentVariable("ARCMAP_LAYERS", Path.Combine(Folder, "Layers"))
        Dim workspace As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Default.gdb")
        Directory.CreateDirectory(workspace)
        Environment.SetEnvironmentVariable("ARCMAP_WORKSPACE", workspace)
        Dim app As New MxApplication(layoutView)
        AddInHost.Application = app
        Return app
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

    Public Sub CloseWindows()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
            form.Dispose()
        Next
    End Sub

End Module
