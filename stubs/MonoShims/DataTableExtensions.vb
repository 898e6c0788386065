' Stand-in for System.Data.DataTableExtensions.AsDataView (System.Data.DataSetExtensions), which Mono does not
' support (it throws PlatformNotSupportedException). Declared in the library's root namespace, so the library's calls
' bind to it before the framework's.
Imports System.Runtime.CompilerServices

Public Module DataTableExtensions
    <Extension>
    Public Function AsDataView(table As DataTable) As DataView
        Return New DataView(table)
    End Function
End Module
