' Stand-in for ArcObjects: ArcMap's stand-in and the tests press add-in buttons through Button's
' Friend members, as ArcMap does through its own.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ArcMap")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SearchRoadSegment1.Tests")>
