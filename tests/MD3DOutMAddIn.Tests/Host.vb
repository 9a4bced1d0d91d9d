Imports System.IO
Imports DraftingApp
Imports SolidWorks.Interop.sldworks
Imports Xunit

' The tests share the stand-ins' running state (one SolidWorks log, one drafting application, one temp
' folder), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Does the host's part for a test, as the example host does: loads the add-in into a new
''' SolidWorks and puts the input files where SolidWorks writes them.</summary>
Public Module Host
    ''' <summary>The folder where GetDrawName looks for the host's files.</summary>
    Public ReadOnly TempFolder As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "Temp")

    ''' <summary>A sample of example/, by its path below that folder.</summary>
    Public Function Sample(name As String) As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(dir, "example", "progOut"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine(dir, "example", name)
    End Function

    ''' <summary>A fresh drafting application and SolidWorks, with the add-in loaded; the input files
    ''' (samples of example/) replace whatever an earlier test left in the temp folder.</summary>
    Public Function Load(ByRef addin As MD3DOutMAddIn.MD3DOutMAddIn, ParamArray inputs() As String) As SldWorks
        DraftApplication.Reset()
        Directory.CreateDirectory(TempFolder)
        For Each name In {"tempdraw.slddrw", "tempsect.slddrw", "tempmdout.slddrw", "mdoutopt.ini", "drawlist.ini"}
            File.Delete(Path.Combine(TempFolder, name))
        Next
        For Each f In inputs
            File.Copy(Sample(f), Path.Combine(TempFolder, Path.GetFileName(f)), True)
        Next
        Dim sw As New SldWorks()
        addin = New MD3DOutMAddIn.MD3DOutMAddIn()
        addin.ConnectToSW(sw, 1)
        Return sw
    End Function

    ''' <summary>Opens a drawing given as text (stubs/SolidWorks/FORMAT.md) as the conversion jobs do; returns
    ''' its first view.</summary>
    Public Function OpenDrawing(text As String) As View
        Dim path = System.IO.Path.GetTempFileName()
        File.WriteAllText(path, text)
        Try
            MD3DOutMAddIn.Utility.swAppObj = New SldWorks()
            MD3DOutMAddIn.Libraries.GetDrawObj(path)
            Return MD3DOutMAddIn.Libraries.GetFstView()
        Finally
            File.Delete(path)
        End Try
    End Function

    ''' <summary>A document's live entities of a kind, in order.</summary>
    Public Function Ents(doc As DraftDocument, kind As String) As List(Of DraftEntity)
        Return doc.DB.Entities.Where(Function(e) e.Kind = kind AndAlso Not e.Deleted).ToList()
    End Function

    Public Sub AssertPoints(expected() As Double, e As DraftEntity)
        Assert.Equal(expected, e.Points.Select(Function(p) Math.Round(p, 6)).ToArray())
    End Sub
End Module
