' Stand-in for ArcMap: reads an add-in's Config.esriaddinx and creates the button class it names.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports ESRI.ArcGIS.Desktop.AddIns

Public Class AddInConfig
    Public Property Library As String
    Public Property [Namespace] As String
    Public Property ButtonClass As String
    Public Property Caption As String

    Public Shared Function Load(ByVal file As String) As AddInConfig
        Dim root As XElement = XDocument.Load(file).Root
        Dim addIn As XElement = root.Descendants().First(Function(e) e.Name.LocalName = "AddIn")
        Dim button As XElement = addIn.Descendants().First(Function(e) e.Name.LocalName = "Button")
        Return New AddInConfig With {.Library = addIn.Attribute("library").Value,
                                     .Namespace = addIn.Attribute("namespace").Value,
                                     .ButtonClass = button.Attribute("class").Value,
                                     .Caption = button.Attribute("caption").Value}
    End Function

    ''' <summary>Loads the add-in's library from the folder beside the configuration and creates its button.</summary>
    Public Function CreateButton(ByVal folder As String) As Button
        Dim library As Assembly = Assembly.LoadFrom(Path.Combine(folder, Me.Library))
        Return CType(Activator.CreateInstance(library.GetType([Namespace] & "." & ButtonClass, True)), Button)
    End Function
End Class
