' Stand-in for the COM release that Form1 asks of System.Runtime.InteropServices.Marshal after each
' Excel job. Under Mono, Marshal.ReleaseComObject throws for anything that is not a COM object, and
' the Excel of stubs/ is a plain .NET object. Visual Basic finds this class, in the global namespace,
' before Form1's Imports of System.Runtime.InteropServices, so Form1's calls stay as they are.
Public NotInheritable Class Marshal

    ''' <summary>
    ''' Hands a real COM object to the framework's ReleaseComObject; a stand-in has nothing to release.
    ''' </summary>
    Public Shared Function ReleaseComObject(o As Object) As Integer
        If System.Runtime.InteropServices.Marshal.IsComObject(o) Then
            Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        End If
        Return 0
    End Function

End Class
