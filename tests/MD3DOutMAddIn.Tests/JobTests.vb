Imports System.IO
Imports DraftingApp
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>The add-in's jobs on the samples of example/, as the example host runs them.</summary>
Public Class JobTests

    ''' <summary>The lines SolidWorks was asked since start.</summary>
    Private Shared Function LogSince(start As Integer) As List(Of String)
        ' SldWorks.Log is one list for the whole run, so skipping the count taken before a job
        ' leaves only the lines that job produced; Load's own calls and earlier tests' calls fall
        ' outside it.
        Return SldWorks.Log.Skip(start).ToList()
    End Function

    <Fact>
    Public Sub ProgOut_WritesTheModelViewScaledAndOffsetIntoANewDocument()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "progOut/tempdraw.slddrw")
        addin.progOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        ' View at (0.1, 0.05) m on a 1:2 sheet gives (200, 100); view scale 0.25 on base 0.5 gives 0.5.
        AssertPoints({200, 100, 220, 100}, Assert.Single(Ents(doc, "Line")))
        ' Centre (210, 115), start (220, 115) and end (200, 115) make a half circle of radius 10,
        ' and the first value repeats that radius.
        Dim arc = Assert.Single(Ents(doc, "Arc"))
        AssertPoints({210, 115, 220, 115, 200, 115}, arc)
        Assert.Equal("10", arc.Values(0))
        Dim oval = Assert.Single(Ents(doc, "Oval"))
        AssertPoints({230, 110}, oval)
        Assert.Equal({"5", "2.5", "0"}, oval.Values)
        AssertPoints({200, 100, 205, 105, 210, 100, 215, 105}, Assert.Single(Ents(doc, "Spln")))
        Dim note = Assert.Single(Ents(doc, "Text"))
        Assert.Equal("BRACKET", note.Values(0))
        AssertPoints({200, 60}, note)
        Dim dimn = Assert.Single(Ents(doc, "DimnSstd"))
        AssertPoints({200, 100, 220, 100, 210, 120, 210, 120}, dimn)
        Assert.Equal("2", dimn.Attr("Color"))   ' its own red, not the note's colour
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub ProgOut_WithAutoSave_SavesTheActiveDrawingToTheIniFileAndQuitsTheDocument()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        ' Only the options file is copied; the drawing is opened in SolidWorks straight from the
        ' sample, so the job works on the active document rather than on a temp-folder copy.
        Dim sw = Host.Load(addin, "progOut/save/mdoutopt.ini")
        sw.OpenDoc7(sw.GetOpenDocSpec(Host.Sample("progOut/tempdraw.slddrw")))
        addin.progOut()

        ' No document is left open and exactly one save is recorded, so the job both saved and
        ' quit the document it made.
        Assert.Empty(DraftApplication.Documents)
        Assert.Equal("/tmp/drafts/bracket.mdg", Assert.Single(DraftApplication.Saved))
        ' Reading the saved file back gives the same six kinds, in the same order, that progOut
        ' writes into a new document in the first test.
        Dim saved = DraftDB.ReadEntities(File.ReadAllLines("/tmp/drafts/bracket.mdg"))
        Assert.Equal({"Line", "Arc", "Oval", "Spln", "Text", "DimnSstd"}, saved.Select(Function(e) e.Kind))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub ProgOut_WithAppend_AddsToTheActiveDocument()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "progOut/tempdraw.slddrw", "progOut/append/mdoutopt.ini")
        Call New DraftApplication().OpenFile(Host.Sample("progOut/append/frame.mdg"))
        addin.progOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        ' Eight is the frame's two entities plus the drawing's six, so the frame's text stays at
        ' index 1 and the drawing's first line lands at index 2, at the same coordinates as in a
        ' new document.
        Assert.Equal(8, doc.DB.EntCount)
        Assert.Equal("FRAME", doc.DB.Entities(1).Values(0))
        AssertPoints({200, 100, 220, 100}, doc.DB.Entities(2))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub MulProgOut_SavesEachListedDrawingAndSkipsOneThatCannotBeOpened()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "mulProgOut/drawlist.ini", "mulProgOut/mdoutopt.ini")
        Dim logStart = SldWorks.Log.Count
        ' The list names the drawings relative to the repository root, where the example runs.
        Directory.SetCurrentDirectory(Host.Sample(".."))
        ' The changed current directory persists for later tests; that is tolerable only because
        ' Host.vb makes the tests run one at a time.
        addin.mulProgOut()

        Assert.Empty(DraftApplication.Documents)
        ' Saved paths follow the list's order, and the drawing that cannot be opened adds no
        ' entry.
        Assert.Equal({"/tmp/drafts/plate.mdg", "/tmp/drafts/shaft.mdg"}, DraftApplication.Saved)
        Dim plate = DraftDB.ReadEntities(File.ReadAllLines("/tmp/drafts/plate.mdg"))
        AssertPoints({50, 40, 80, 40}, plate(0))
        Assert.Equal("Circle", plate(2).Kind)
        AssertPoints({60, 50}, plate(2))
        Dim shaft = DraftDB.ReadEntities(File.ReadAllLines("/tmp/drafts/shaft.mdg"))
        AssertPoints({100, 100, 180, 100}, shaft(0))
        Assert.Contains("SendMsgToUser2 example/mulProgOut/gear.slddrwが開けませんでした", LogSince(logStart))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub MulProgOut_WithoutTheList_ConvertsNothingAndReturns()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "mulProgOut/mdoutopt.ini")
        ' The job runs on a worker thread so that, if it never returned, Wait's 20-second limit
        ' fails the test instead of hanging the run; Load has deleted any drawlist.ini, so only
        ' the options file is present.
        Dim job = Threading.Tasks.Task.Run(Sub() addin.mulProgOut())

        Assert.True(job.Wait(20000), "mulProgOut did not return")
        Assert.Empty(DraftApplication.Saved)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub SectOut_WritesTheSectionViewAndItsTitleIntoANewDocument()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "sectOut/tempsect.slddrw")
        Dim logStart = SldWorks.Log.Count
        addin.sectOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        Dim arc = Assert.Single(Ents(doc, "Arc"))
        ' Centre (200, 100), start (220, 100) and end (180, 100) make a half circle of radius 20.
        AssertPoints({200, 100, 220, 100, 180, 100}, arc)
        Assert.Equal("20", arc.Values(0))
        Assert.Equal("断面図 A-A", Assert.Single(Ents(doc, "Text")).Values(0))
        ' After converting, the job closes the temporary section drawing, which the log names by
        ' its title.
        Assert.Contains("CloseDoc tempsect - Sheet1", LogSince(logStart))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub DrawOutDxf_OpensTheFileNamedInTheIni()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "drawOutDxf/mdoutopt.ini")
        Directory.SetCurrentDirectory(Host.Sample(".."))
        addin.drawOutDxf()

        Dim doc = Assert.Single(DraftApplication.Documents)
        ' The document keeps the relative path it was opened by, and that path resolves only
        ' because the current directory is the repository root.
        Assert.Equal("example/drawOutDxf/plate.mdg", doc.Path)
        Assert.Equal({"Line", "Line", "Circle"}, doc.DB.Entities.Select(Function(e) e.Kind))
        ' Unlike runMDraf below, this job leaves the drafting application visible.
        Assert.True(New DraftApplication().Visible)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub RunMDraf_OpensAnEmptyDocumentInTheHiddenApplication()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin)
        addin.runMDraf()

        Assert.Equal(0, Assert.Single(DraftApplication.Documents).DB.EntCount)
        Assert.False(New DraftApplication().Visible)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub ProgOut_WithoutTheTempDrawing_TellsTheUserAndMakesNoDocument()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        ' With no inputs, Load still deletes the five host files, so the temp drawing is absent
        ' and opening it fails.
        Host.Load(addin)
        Dim logStart = SldWorks.Log.Count
        addin.progOut()

        Assert.Empty(DraftApplication.Documents)
        Assert.Contains(LogSince(logStart), Function(l) l.StartsWith("SendMsgToUser2 ") AndAlso l.EndsWith("tempdraw.slddrwが開けませんでした"))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub ProgOut_WhileTheDraftingApplicationIsBusy_TellsTheUserAndConvertsNothing()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "progOut/tempdraw.slddrw")
        ' Busy is set after Load because Load begins with DraftApplication.Reset.
        DraftApplication.Busy = True
        Dim logStart = SldWorks.Log.Count
        addin.progOut()

        Assert.Empty(DraftApplication.Documents)
        Assert.Contains(LogSince(logStart), Function(l) l.StartsWith("SendMsgToUser2 ") AndAlso l.EndsWith("ｺﾏﾝﾄﾞ実行中です。"))
        addin.DisconnectFromSW()
    End Sub

End Class
