' Stand-in for the SolidWorks add-in interfaces and tools: the SwAddin interface SolidWorks calls an
' add-in through (swpublished), the SwAddin attribute and BitmapHandler (SolidWorksTools), and the
' document manager and DimXpert namespaces the add-in imports but does not use.
Imports System.Collections.Generic

Namespace SolidWorks.Interop.swpublished
    Public Interface SwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface
End Namespace

Namespace SolidWorks.Interop.swdocumentmgr
    Friend Module Placeholder
    End Module
End Namespace

Namespace SolidWorks.Interop.swdimxpert
    Friend Module Placeholder
    End Module
End Namespace

Namespace SolidWorksTools
    ''' <summary>Marks an add-in class with what SolidWorks shows for it.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute
        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class
End Namespace

Namespace SolidWorksTools.File
    ''' <summary>Writes embedded bitmaps to temporary files for SolidWorks to read, and deletes them on Dispose.</summary>
    Public Class BitmapHandler
        Implements IDisposable

        Private ReadOnly written As New List(Of String)

        ''' <summary>Writes the named embedded resource of the assembly to a temporary file and returns its path.</summary>
        Public Function CreateFileFromResourceBitmap(resourceName As String, assembly As System.Reflection.Assembly) As String
            Using stream = assembly.GetManifestResourceStream(resourceName)
                If stream Is Nothing Then Return ""
                Dim path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), resourceName)
                Using file = System.IO.File.Create(path)
                    stream.CopyTo(file)
                End Using
                written.Add(path)
                Return path
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each path In written
                System.IO.File.Delete(path)
            Next
            written.Clear()
        End Sub
    End Class
End Namespace
