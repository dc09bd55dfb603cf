' Stand-in for one member of System.Runtime.InteropServices.Marshal under Mono, compiled into the
' add-in's root namespace so that the add-in's Marshal.ReleaseComObject(...) and
' ReleaseComObject(...) calls reach it. Mono's ReleaseComObject throws ArgumentException for any
' object that is not a COM object, and no ArcObjects stand-in object is one.
Friend Module Marshal

    ''' <summary>Releases a real COM object as the framework does; any other object has no COM reference to release.</summary>
    Public Function ReleaseComObject(ByVal o As Object) As Integer
        If System.Runtime.InteropServices.Marshal.IsComObject(o) Then Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        Return 0
    End Function

End Module
