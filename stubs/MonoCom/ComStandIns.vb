' Stand-ins for COM's running-object table, compiled into the add-in only off Windows (see README):
' Mono's GetObject(, class) always raises error 429, and Marshal.ReleaseComObject refuses objects
' that are not COM objects. The calls in src/ stay as they are and bind to these first.
Module ComStandIns
    ''' <summary>With no path, finds the running class by its ProgId; otherwise hands on.</summary>
    Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If String.IsNullOrEmpty(PathName) Then Return Interaction.GetObject("", [Class])
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module

Class Marshal
    ''' <summary>Releases a real COM object; any other object has no COM reference count, so 0.</summary>
    Shared Function ReleaseComObject(o As Object) As Integer
        If o IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(o) Then
            Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        End If
        Return 0
    End Function
End Class
