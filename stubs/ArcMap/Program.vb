' Stand-in for ArcMap: builds the application and its document, hands the application to the
' add-in, shows the add-in's button on a toolbar (enabled through OnUpdate, pressed through
' OnClick) and prints the map view each time it is refreshed.
' Settings (environment variables): ARCMAP_LAYERS, the folder layer files are read from (default:
' the Layers folder beside this program); ARCMAP_WORKSPACE, the geoprocessing workspace (default:
' Default.gdb in the user's home); ARCMAP_VIEW, "data" (default) or "layout".
Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Desktop.AddIns

Public Module Program

    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    <STAThread>
    Public Sub Main()
        Dim app As MxApplication = StartApplication()
        Dim config As AddInConfig = AddInConfig.Load(Path.Combine(Folder, "Config.esriaddinx"))
        Console.WriteLine("ArcMap: " & Environment.GetEnvironmentVariable("ARCMAP_VIEW") & " view; layers from " & Environment.GetEnvironmentVariable("ARCMAP_LAYERS") &
                          "; workspace " & Environment.GetEnvironmentVariable("ARCMAP_WORKSPACE") & "; add-in " & config.Library)
        Application.EnableVisualStyles()
        Application.Run(New ArcMapWindow(config.CreateButton(Folder), config.Caption))
    End Sub

    ''' <summary>
    ''' Fills in the settings left unset, builds the application and its document from them, prints
    ''' the map view on each refresh and hands the application to the add-ins.
    ''' </summary>
    Public Function StartApplication() As MxApplication
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("ARCMAP_LAYERS")) Then
            Environment.SetEnvironmentVariable("ARCMAP_LAYERS", Path.Combine(Folder, "Layers"))
        End If
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("ARCMAP_WORKSPACE")) Then
            Environment.SetEnvironmentVariable("ARCMAP_WORKSPACE", Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Default.gdb"))
        End If
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("ARCMAP_VIEW")) Then Environment.SetEnvironmentVariable("ARCMAP_VIEW", "data")
        Directory.CreateDirectory(Environment.GetEnvironmentVariable("ARCMAP_WORKSPACE"))

        Dim app As New MxApplication(String.Equals(Environment.GetEnvironmentVariable("ARCMAP_VIEW"), "layout", StringComparison.OrdinalIgnoreCase))
        AddHandler app.MxDocument.Map.Refreshed, Sub(sender, e) Console.WriteLine(app.MxDocument.DescribeView())
        AddInHost.Application = app
        Return app
    End Function

End Module

''' <summary>The ArcMap window: a toolbar holding the add-in's button.</summary>
Public Class ArcMapWindow
    Inherits Form

    Public ReadOnly Property ToolbarButton As New ToolStripButton
    Private ReadOnly m_Button As ESRI.ArcGIS.Desktop.AddIns.Button
    Private ReadOnly m_Timer As New Timer With {.Interval = 250}

    Public Sub New(ByVal button As ESRI.ArcGIS.Desktop.AddIns.Button, ByVal caption As String)
        m_Button = button
        Text = "ArcMap"
        Width = 600
        Height = 200
        ToolbarButton.Text = caption
        AddHandler ToolbarButton.Click, Sub(sender, e) m_Button.Click()
        Dim toolbar As New ToolStrip
        toolbar.Items.Add(ToolbarButton)
        Controls.Add(toolbar)
        AddHandler m_Timer.Tick, Sub(sender, e) UpdateButton()
        UpdateButton()
        m_Timer.Start()
    End Sub

    ''' <summary>Asks the button through OnUpdate whether it is enabled.</summary>
    Public Sub UpdateButton()
        m_Button.Update()
        ToolbarButton.Enabled = m_Button.Enabled
    End Sub
End Class
