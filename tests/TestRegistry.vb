Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

' The registry is shared state: no two tests run at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts a test with nothing stored: removes the keys that the library writes for this program.
''' </summary>
Public Module TestRegistry
    ' The test host has no entry assembly, so Application.CompanyName, the library's key, is the library's own company.
    Public ReadOnly AppName As String = GetType(SoftRegAPIVI.LoginHelper).Assembly.GetCustomAttribute(Of AssemblyCompanyAttribute)().Company

    Public Sub Clear()
        Registry.CurrentUser.DeleteSubKeyTree("software\" & AppName, False)
        Registry.CurrentUser.DeleteSubKeyTree("software\#M<>SHL@Ge@HNIX", False)
    End Sub
End Module
