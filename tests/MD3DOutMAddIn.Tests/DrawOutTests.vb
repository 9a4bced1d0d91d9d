Imports MD3DOutMAddIn
Imports DraftingApp
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>drawOut on the samples of example/drawOut (and progOut's per-part option on example/progOut-parts),
''' as the example host runs them.</summary>
Public Class DrawOutTests

    <Fact>
    Public Sub DrawOut_WritesTheSheetSketchHatchBlockAndModelViewIntoANewDocument()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "drawOut/tempmdout.slddrw")
        addin.drawOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        Dim lines = Ents(doc, "Line")
        ' Sketch lines at the sheet origin, then the border line of GetLines4 past the sketch's two.
        AssertPoints({20, 20, 120, 20}, lines(0))
        AssertPoints({120, 20, 120, 60}, lines(1))
        AssertPoints({10, 10, 270, 10}, lines(2))
        Dim arcs = Ents(doc, "Arc")
        AssertPoints({200, 50, 220, 50, 200, 70}, arcs(0))
        Assert.Equal({"20", "True"}, arcs(0).Values)
        ' The hatch: four boundary lines of the 30 x 20 square and a fill seeded mid first edge.
        Dim fill = Assert.Single(Ents(doc, "Fill"))
        AssertPoints({45, 30}, fill)
        Assert.Equal({"0", "0"}, fill.Values)
        Dim edges = fill.Members.Select(Function(m) doc.DB.Entities(m)).ToList()
        Assert.Equal({"Line", "Line", "Line", "Line"}, edges.Select(Function(e) e.Kind))
        AssertPoints({30, 30, 60, 30}, edges(0))
        AssertPoints({30, 50, 30, 30}, edges(3))
        ' The block: a cross and a circle at the instance position (150, 100).
        Dim blk = Assert.Single(Ents(doc, "Block"))
        AssertPoints({150, 100}, blk)
        Assert.Equal("Mark-1", blk.Values(0))
        Dim parts = blk.Members.Select(Function(m) doc.DB.Entities(m)).ToList()
        AssertPoints({145, 100, 155, 100}, parts(0))
        AssertPoints({150, 95, 150, 105}, parts(1))
        Assert.Equal("Circle", parts(2).Kind)
        AssertPoints({150, 100}, parts(2))
        Assert.Equal("4", parts(2).Values(0))
        ' The model view at (100, 120), scale 1:2: two edges and a half circle, then its tangent edge.
        AssertPoints({100, 120, 150, 120}, lines(lines.Count - 3))
        AssertPoints({150, 120, 150, 140}, lines(lines.Count - 2))
        AssertPoints({100, 130, 150, 130}, lines(lines.Count - 1))
        AssertPoints({125, 140, 150, 140, 100, 140}, arcs(1))
        Assert.Equal("25", arcs(1).Values(0))
        ' Everything at the top level is tagged as converted: one property, "1".
        Assert.All(doc.DB.Entities.Where(Function(e) e.Owner < 0), Sub(e) Assert.Equal("1", Assert.Single(e.Props).Value))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub DrawOut_WithoutTangentEdges_LeavesThemOut()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "drawOut/tempmdout.slddrw", "drawOut/tangent/mdoutopt.ini")
        addin.drawOut()

        Dim lines = Ents(Assert.Single(DraftApplication.Documents), "Line")
        AssertPoints({150, 120, 150, 140}, lines.Last())
        Assert.Contains("SetDisplayTangentEdges2 Drawing View1 0", SldWorks.Log)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub DrawOut_WithMerge_AppendsThroughTheWorkDBAndSelectsWhatItTagged()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "drawOut/tempmdout.slddrw", "drawOut/merge/mdoutopt.ini")
        Call New DraftApplication().OpenFile(Host.Sample("drawOut/merge/frame.mdg"))
        addin.drawOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        Assert.Empty(doc.WorkDB.Entities)
        ' The frame's three entities stay as they were, untagged and not selected.
        Dim frame = doc.DB.Entities.Take(3).ToList()
        Assert.Equal({"Line", "Line", "Text"}, frame.Select(Function(e) e.Kind))
        AssertPoints({0, 0, 297, 0}, frame(0))
        Assert.All(frame, Sub(e) Assert.Empty(e.Props))
        ' The drawing follows: tagged as converted ("1"); its merge tag ("2") selected it and was then removed.
        Dim added = doc.DB.Entities.Skip(3).Where(Function(e) e.Owner < 0).ToList()
        Assert.Equal(14, added.Count)
        Assert.All(added, Sub(e)
                              Assert.Equal("1", Assert.Single(e.Props).Value)
                          End Sub)
        Assert.Equal(added.Select(Function(e) e.Index), doc.DB.Selection())
        ' Merged where the drawing has it, as in a new document.
        AssertPoints({20, 20, 120, 20}, doc.DB.Entities(3))
        Assert.Contains("ReDrawAll", doc.Commands)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub DrawOut_WithSelectionOnly_WritesJustTheSelectedSketchSegments()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "drawOut/tempmdout.slddrw", "drawOut/selected/mdoutopt.ini")
        addin.drawOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        Assert.Equal({"Line", "Arc", "Line", "Arc"}, doc.DB.Entities.Select(Function(e) e.Kind))
        AssertPoints({120, 20, 120, 60}, doc.DB.Entities(0))
        AssertPoints({200, 50, 220, 50, 200, 70}, doc.DB.Entities(1))
        ' The line and the arc of the model view: its view offset (100, 120) / 0.5, and red from their
        ' own records, the second of their sketch's lists; the arc runs clockwise.
        AssertPoints({200, 260, 300, 260}, doc.DB.Entities(2))
        Assert.Equal("2", doc.DB.Entities(2).Attr("Color"))
        AssertPoints({300, 300, 300, 310, 310, 300}, doc.DB.Entities(3))
        Assert.Equal({"10", "False"}, doc.DB.Entities(3).Values)
        Assert.Equal("2", doc.DB.Entities(3).Attr("Color"))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub DrawOut_PerPart_OutputsEachDrawingComponentAlone()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "drawOut/parts/tempmdout.slddrw", "drawOut/parts/mdoutopt.ini")
        Dim start = SldWorks.Log.Count
        addin.drawOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        Dim lines = Ents(doc, "Line")
        Assert.Equal(3, lines.Count)
        AssertPoints({50, 50, 150, 50}, lines(0))
        AssertPoints({150, 50, 150, 70}, lines(1))
        AssertPoints({70, 70, 70, 100}, lines(2))
        ' A layer per part name, and each part hidden, then shown alone for its output, then shown
        ' again as it was before.
        Assert.Contains("3D-Base", doc.DB.LayerComments.Values)
        Assert.Contains("3D-Jaw", doc.DB.LayerComments.Values)
        Dim asked = SldWorks.Log.Skip(start).Where(Function(s) s.StartsWith("HideComponent2") OrElse s.StartsWith("ShowComponent2")).ToList()
        Assert.Equal({"HideComponent2 Base-1", "HideComponent2 Jaw-1", "ShowComponent2 Base-1", "HideComponent2 Base-1", "ShowComponent2 Jaw-1", "HideComponent2 Jaw-1",
                      "ShowComponent2 Base-1", "ShowComponent2 Jaw-1"}, asked)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub ProgOut_PerPart_OutputsEachTreeComponentAlone()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Host.Load(addin, "progOut-parts/tempdraw.slddrw", "progOut-parts/mdoutopt.ini")
        Dim start = SldWorks.Log.Count
        addin.progOut()

        Dim doc = Assert.Single(DraftApplication.Documents)
        Dim lines = Ents(doc, "Line")
        Assert.Equal(3, lines.Count)
        AssertPoints({50, 50, 150, 50}, lines(0))
        AssertPoints({150, 50, 150, 70}, lines(1))
        AssertPoints({70, 70, 70, 100}, lines(2))
        ' Two outputs of the view: the base's two edges, then the jaw's one.
        Dim passes = SldWorks.Log.Skip(start).Where(Function(s) s.Contains("(") AndAlso s.StartsWith("ProgressBar.UpdateTitle")).ToList()
        Assert.Equal(2, passes.Count)
        Assert.EndsWith("(2/2)...", passes(0))
        Assert.EndsWith("(1/1)...", passes(1))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub PerPartGrouped_OnAViewWhoseTreeHoldsNoPart_RunsThroughTheViewsBlockSlots()
        Utility.pDBObj = New DraftApplication().NewDocument().DB
        OpenDrawing(
"DrawingDoc ""Plate""
  View Sheet1
    ScaleRatio = [ 1 1 ]
    GetXform = [ 0 0 1 ]
  View ""Drawing View1""
    GetXform = [ 0 0 1 ]
    PartDoc ""plate.sldprt""
      FeatureManager
        TreeControlItem
")

        ' layAMode 1 with the views grouped (gupMode 1): no part is output, and the seven slots stay.
        MDOutMain.GetViewEntities(0, 1, 0, 1, New Double(2) {}, Nothing)
        Assert.Equal(8, Utility.blkENumArry.Length)
    End Sub

End Class
