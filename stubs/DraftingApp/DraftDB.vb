' Stands in for the drafting application (a separate host program that can't be had here): a
' document's entity database. Each put* call records one entity with its values and the database's
' current default attributes and returns its index (0-based, -1 when nothing is made). Selection,
' properties, filters, blocks and groups work on those records.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions

Public Class DraftDB
    ''' <summary>Every entity made, by index; deleted ones stay in place, flagged.</summary>
    Public ReadOnly Entities As New List(Of DraftEntity)
    Public ReadOnly LayerComments As New Dictionary(Of Integer, String)
    Public ReadOnly LayerDisp As New Dictionary(Of Integer, Integer)
    Public Property DefLayer As Integer = 1
    Public Property DefColor As Integer = 1
    Public Property DefPen As Integer = 1
    Public Property DefLineStyle As Integer = 1
    Public Property DefConst As Integer = 0
    Public EnvStyleFile As String = "", DefStyleFile As String = ""
    Public Pscale As Double = 1
    Public TFont As String = "", DFont As String = "", PFont As String = ""
    Public Just As Integer
    Public TCspec As Double() = {0, 0, 0, 0, 0}
    Public STRota As Double
    Public Dspec As Double() = {0, 0, 0, 0, 0, 0, 0, 0, 0}
    ''' <summary>The selection filter (property name and value), or Nothing.</summary>
    Public FilterName As String, FilterValue As String
    Private lastOrdd As Integer = -1

    Private Shared Function Str(v As Object) As String
        If TypeOf v Is Double() Then Return String.Join(" ", DirectCast(v, Double()).Select(Function(d) Str(d)))
        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>x, y of each point array.</summary>
    Private Shared Function XY(ParamArray pts As Double()()) As IEnumerable(Of Double)
        Return pts.SelectMany(Function(p) {p(0), p(1)})
    End Function

    Private Shared Function Take(arr() As Double, n As Integer) As Double()
        Return arr.Take(n).ToArray()
    End Function

    ''' <summary>Records an entity with the current defaults; returns its index.</summary>
    Private Function Add(kind As String, pts As IEnumerable(Of Double), ParamArray vals() As Object) As Integer
        Dim e As New DraftEntity With {.Kind = kind, .Index = Entities.Count}
        e.Points.AddRange(pts)
        e.Values.AddRange(vals.Select(Function(v) Str(v)))
        e.Attr("Layer") = Str(DefLayer) : e.Attr("Color") = Str(DefColor) : e.Attr("Pen") = Str(DefPen)
        e.Attr("LineStyle") = Str(DefLineStyle) : e.Attr("Const") = Str(DefConst)
        If kind = "Text" Then
            e.Attr("TFont") = TFont : e.Attr("Just") = Str(Just) : e.Attr("TCspec") = Str(TCspec) : e.Attr("STRota") = Str(STRota)
        ElseIf kind.StartsWith("Dimn") Then
            e.Attr("DFont") = DFont : e.Attr("Dspec") = Str(Dspec)
        ElseIf {"Ltex", "BalnEx", "Baln2Ex", "MakrEx", "Makr2Ex"}.Contains(kind) Then
            e.Attr("PFont") = PFont
        End If
        Entities.Add(e)
        Return e.Index
    End Function

    Public Function putLine(sx As Double, sy As Double, ex As Double, ey As Double) As Integer
        Return Add("Line", {sx, sy, ex, ey})
    End Function

    Public Function putArc(cx As Double, cy As Double, sx As Double, sy As Double, ex As Double, ey As Double, rad As Double, cw As Boolean) As Integer
        Return Add("Arc", {cx, cy, sx, sy, ex, ey}, rad, cw)
    End Function

    Public Function putCircle(cx As Double, cy As Double, rad As Double) As Integer
        Return Add("Circle", {cx, cy}, rad)
    End Function

    Public Function putOval(cp() As Double, mRad As Double, nRad As Double, rotAng As Double) As Integer
        Return Add("Oval", XY(cp), mRad, nRad, rotAng)
    End Function

    Public Function putEarc(cp() As Double, sp() As Double, ep() As Double, mRad As Double, nRad As Double, rotAng As Double, cw As Boolean) As Integer
        Return Add("Earc", XY(cp, sp, ep), mRad, nRad, rotAng, cw)
    End Function

    ''' <summary>A spline through n points given as x, y pairs; flag 1 closes it.</summary>
    Public Function putSpln(n As Integer, pts() As Double, flag As Integer) As Integer
        Return Add("Spln", Take(pts, n * 2), flag)
    End Function

    ''' <summary>A leader polyline of n points given as x, y pairs.</summary>
    Public Function putLlin(pts() As Double, n As Integer) As Integer
        Return Add("Llin", Take(pts, n * 2))
    End Function

    ''' <summary>A NURBS curve: numCtrl control points as x, y pairs, numKnots knots, weights (an array, or 0 for none).</summary>
    Public Function putNurbs(flag As Integer, iDim As Integer, numKnots As Integer, knots() As Double, numCtrl As Integer, ctrl() As Double, weights As Object,
                             a8 As Object, a9 As Object, a10 As Object, a11 As Object, a12 As Object, a13 As Object, a14 As Object) As Integer
        If TypeOf weights Is Double() Then weights = Take(weights, numCtrl)
        Return Add("Nurbs", Take(ctrl, numCtrl * 2), flag, iDim, Take(knots, numKnots), weights)
    End Function

    Public Function putText(pt() As Double, text As String) As Integer
        Return Add("Text", XY(pt), text)
    End Function

    Public Function putLtex(p1() As Double, p2() As Double, p3() As Double, text As String) As Integer
        Return Add("Ltex", XY(p1, p2, p3), text)
    End Function

    Public Function putBalnEx(p1() As Double, p2() As Double, style As Integer, w1 As Double, w2 As Double, items As String) As Integer
        Return Add("BalnEx", XY(p1, p2), style, w1, w2, items)
    End Function

    Public Function putBaln2Ex(p1() As Double, p2() As Double, style As Integer, w1 As Double, w2 As Double, items As String, itemNo As String) As Integer
        Return Add("Baln2Ex", XY(p1, p2), style, w1, w2, items, itemNo)
    End Function

    Public Function putMakrEx(p1() As Double, style As Integer, w1 As Double, w2 As Double, items As String) As Integer
        Return Add("MakrEx", XY(p1), style, w1, w2, items)
    End Function

    Public Function putMakr2Ex(p1() As Double, style As Integer, w1 As Double, w2 As Double, items As String, itemNo As String) As Integer
        Return Add("Makr2Ex", XY(p1), style, w1, w2, items, itemNo)
    End Function

    Public Function putDimnAlen(p1() As Double, p2() As Double, p3() As Double, p4() As Double, arrow As Integer) As Integer
        Return Add("DimnAlen", XY(p1, p2, p3, p4), arrow)
    End Function

    Public Function putDimnSstd(p1() As Double, p2() As Double, p3() As Double, p4() As Double, mode As Integer) As Integer
        Return Add("DimnSstd", XY(p1, p2, p3, p4), mode)
    End Function

    Public Function putDimnAngl(p1() As Double, p2() As Double, p3() As Double, p4() As Double) As Integer
        Return Add("DimnAngl", XY(p1, p2, p3, p4))
    End Function

    Public Function putDimnDiam(p1() As Double, p2() As Double, d As Double) As Integer
        Return Add("DimnDiam", XY(p1, p2), d)
    End Function

    Public Function putDimnRad(p1() As Double, p2() As Double, d As Double) As Integer
        Return Add("DimnRad", XY(p1, p2), d)
    End Function

    ''' <summary>Starts an ordinate chain at origin p1; putDimnOrddNext adds to the last chain started.</summary>
    Public Function putDimnOrdd(p1() As Double, p2() As Double, p3() As Double, p4() As Double, d As Double, dir As Integer) As Integer
        lastOrdd = Add("DimnOrdd", XY(p1, p2, p3, p4), d, dir)
        Return lastOrdd
    End Function

    Public Function putDimnOrddNext(p() As Double, d As Double) As Integer
        If lastOrdd < 0 Then Return -1
        Dim i = Add("DimnOrddNext", XY(p), d)
        Entities(i).Members.Add(lastOrdd)
        Return i
    End Function

    Public Function putDimnCut(p1() As Double, p2() As Double) As Integer
        Return Add("DimnCut", XY(p1, p2))
    End Function

    ''' <summary>A hatch of the group's boundary from a seed point; -1 when the seed lies outside the boundary's extent.</summary>
    Public Function putFill(mode As Integer, hType As Integer, seed() As Double, grp As SubEntGrp) As Integer
        Dim box = NewBox()
        GrowBox(box, grp.Lines)
        For Each i In grp.Items
            GrowBox(box, Entities(i))
        Next
        If seed(0) < box(0) - 0.000000001 OrElse seed(1) < box(1) - 0.000000001 OrElse seed(0) > box(2) + 0.000000001 OrElse seed(1) > box(3) + 0.000000001 Then Return -1
        Dim f = Add("Fill", XY(seed).Concat(grp.Lines), mode, hType)
        Entities(f).Members.AddRange(grp.Items)
        Return f
    End Function

    ''' <summary>A solid paint of the group's boundary; -1 for an empty group.</summary>
    Public Function putPaint(grp As SubEntGrp) As Integer
        If grp.Items.Count = 0 AndAlso grp.Lines.Count = 0 Then Return -1
        Dim f = Add("Paint", grp.Lines)
        Entities(f).Members.AddRange(grp.Items)
        Return f
    End Function

    ''' <summary>Makes the selected entities one block named name with base point pt; -1 when nothing is selected.</summary>
    Public Function PutBlock(name As String, pt() As Double, a As Integer, b As Integer) As Integer
        Dim sel = Selection()
        If sel.Count = 0 Then Return -1
        Dim blk = Add("Block", XY(pt), name)
        For Each i In sel
            Entities(i).Owner = blk
            Entities(i).Selected = False
        Next
        Entities(blk).Members.AddRange(sel)
        Return blk
    End Function

    Public Function NewIndexArray() As IndexArray
        Return New IndexArray
    End Function

    Public Function NewSubEntGrp() As SubEntGrp
        Return New SubEntGrp
    End Function

    Public ReadOnly Property EntCount As Integer
        Get
            Return Entities.Where(Function(e) Not e.Deleted).Count()
        End Get
    End Property

    Public Function GetEntObjAt(index As Integer) As DraftEntity
        If index < 0 OrElse index >= Entities.Count OrElse Entities(index).Deleted Then Return Nothing
        Return Entities(index)
    End Function

    Public Function GetEntIdAt(index As Integer) As Integer
        Return If(GetEntObjAt(index) Is Nothing, -1, index)
    End Function

    ''' <summary>A block's base point into pos; 0 for anything else.</summary>
    Public Function GetBlockPos(index As Integer, pos() As Double) As Integer
        Dim e = GetEntObjAt(index)
        If e Is Nothing OrElse e.Kind <> "Block" Then Return 0
        pos(0) = e.Points(0) : pos(1) = e.Points(1)
        Return 1
    End Function

    ' --- defaults ---
    Public Sub SetDefTFont(name As String)
        TFont = name
    End Sub
    Public Function GetDefTFont() As String
        Return TFont
    End Function
    Public Sub SetDefDFont(name As String)
        DFont = name
    End Sub
    Public Function GetDefDFont() As String
        Return DFont
    End Function
    Public Sub SetDefPFont(name As String)
        PFont = name
    End Sub
    Public Function GetDefPFont() As String
        Return PFont
    End Function
    Public Sub SetDefJust(j As Integer)
        Just = j
    End Sub
    Public Function SetDefTCspec(h As Double, w As Double, lineSpacing As Double, chrSpacing As Double, ang As Double) As Integer
        TCspec = {h, w, lineSpacing, chrSpacing, ang}
        Return 1
    End Function
    Public Function GetDefSTRota() As Double
        Return STRota
    End Function
    Public Sub SetDefSTRota(ang As Double)
        STRota = ang
    End Sub
    Public Sub SetDefDspec(d0 As Double, d1 As Double, d2 As Double, d3 As Double, d4 As Double, s5 As Short, s6 As Short, s7 As Short, s8 As Short)
        Dspec = {d0, d1, d2, d3, d4, s5, s6, s7, s8}
    End Sub
    Public Sub GetDefDspec(ByRef d0 As Double, ByRef d1 As Double, ByRef d2 As Double, ByRef d3 As Double, ByRef d4 As Double,
                           ByRef s5 As Short, ByRef s6 As Short, ByRef s7 As Short, ByRef s8 As Short)
        d0 = Dspec(0) : d1 = Dspec(1) : d2 = Dspec(2) : d3 = Dspec(3) : d4 = Dspec(4)
        s5 = CShort(Dspec(5)) : s6 = CShort(Dspec(6)) : s7 = CShort(Dspec(7)) : s8 = CShort(Dspec(8))
    End Sub
    Public Function ReadEnvStyleFile(name As String) As Boolean
        EnvStyleFile = name
        Return True
    End Function
    Public Function ReadDefStyleFile(name As String) As Boolean
        DefStyleFile = name
        Return True
    End Function
    Public Sub SetEnvPscale(scale As Double)
        Pscale = scale
    End Sub

    ' --- layers ---
    Public Sub SetLayerCom(layer As Integer, comment As String)
        LayerComments(layer) = comment
    End Sub
    ''' <summary>1 with the layer's comment in comment, 0 when it has none.</summary>
    Public Function GetLayerCom(layer As Integer, ByRef comment As String) As Integer
        If Not LayerComments.TryGetValue(layer, comment) OrElse comment = "" Then comment = "" : Return 0
        Return 1
    End Function
    Public Sub SetLayerDisp(layer As Integer, disp As Integer)
        LayerDisp(layer) = disp
    End Sub
    ''' <summary>1 when an entity is on the layer, else 0.</summary>
    Public Function GetLayerStat(layer As Integer) As Integer
        Return If(Entities.Any(Function(e) Not e.Deleted AndAlso e.Attr("Layer") = Str(layer)), 1, 0)
    End Function

    ' --- selection (top-level entities: those not inside a block) ---
    ''' <summary>The entities not deleted, by index.</summary>
    Friend Function Live() As List(Of DraftEntity)
        Return Entities.Where(Function(e) Not e.Deleted).ToList()
    End Function

    Friend Function LowerLeft() As Double()
        Dim box = NewBox()
        For Each e In TopLevel()
            GrowBox(box, e)
        Next
        Return {box(0), box(1)}
    End Function

    Public Function Selection() As List(Of Integer)
        Return Entities.Where(Function(e) e.Selected AndAlso Not e.Deleted).Select(Function(e) e.Index).ToList()
    End Function

    Private Function TopLevel() As IEnumerable(Of DraftEntity)
        Return Entities.Where(Function(e) Not e.Deleted AndAlso e.Owner < 0)
    End Function

    Public Function SelOnEnt(index As Integer) As Integer
        Dim e = GetEntObjAt(index)
        If e Is Nothing Then Return 0
        e.Selected = True
        Return 1
    End Function

    Public Function SelOffEnt(index As Integer) As Integer
        Dim e = GetEntObjAt(index)
        If e Is Nothing Then Return 0
        e.Selected = False
        Return 1
    End Function

    Public Function SelOnArray(arr As IndexArray, flag As Boolean) As Integer
        Return arr.Items.Sum(Function(i) SelOnEnt(i))
    End Function

    Public Function SelOffArray(arr As IndexArray) As Integer
        Return arr.Items.Sum(Function(i) SelOffEnt(i))
    End Function

    Public Sub SelOnAll()
        For Each e In TopLevel()
            e.Selected = True
        Next
    End Sub

    Public Sub SelOffAll()
        For Each e In Entities
            e.Selected = False
        Next
    End Sub

    ''' <summary>Selects the top-level entities that pass the filter; True when any is selected.</summary>
    Public Function SelectAll(mode As Integer) As Boolean
        For Each e In TopLevel()
            Dim v As String = Nothing
            If FilterName Is Nothing OrElse (e.Props.TryGetValue(FilterName, v) AndAlso v = FilterValue) Then e.Selected = True
        Next
        Return Selection().Count > 0
    End Function

    Public Function DeselectAll(mode As Integer) As Boolean
        SelOffAll()
        Return True
    End Function

    Public Function GetSelCount() As Integer
        Return Selection().Count
    End Function

    Public Function GetSelAt(n As Integer) As Integer
        Return Selection()(n)
    End Function

    ''' <summary>Deletes the selected entities (a block with its members).</summary>
    Public Function CmdSDel() As Boolean
        For Each i In Selection()
            Delete(Entities(i))
        Next
        Return True
    End Function

    Private Sub Delete(e As DraftEntity)
        e.Deleted = True
        e.Selected = False
        If e.Kind = "Block" Then e.Members.ForEach(Sub(m) Delete(Entities(m)))
    End Sub

    ''' <summary>Lower-left and upper-right corners of the selected entities' extent; False when nothing is selected.</summary>
    Public Function GetSelRect(minPt() As Double, maxPt() As Double) As Boolean
        Dim box = NewBox()
        For Each i In Selection()
            GrowBox(box, Entities(i))
        Next
        If box(0) > box(2) Then Return False
        minPt(0) = box(0) : minPt(1) = box(1) : maxPt(0) = box(2) : maxPt(1) = box(3)
        Return True
    End Function

    Private Shared Function NewBox() As Double()
        Return {Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue}
    End Function

    Private Shared Sub GrowBox(box() As Double, pts As IList(Of Double), Optional r As Double = 0)
        For k = 0 To pts.Count - 2 Step 2
            box(0) = Math.Min(box(0), pts(k) - r) : box(1) = Math.Min(box(1), pts(k + 1) - r)
            box(2) = Math.Max(box(2), pts(k) + r) : box(3) = Math.Max(box(3), pts(k + 1) + r)
        Next
    End Sub

    ''' <summary>Grows box by an entity's extent: circles, arcs and ellipses by their radius round the centre, blocks by their members.</summary>
    Private Sub GrowBox(box() As Double, e As DraftEntity)
        Select Case e.Kind
            Case "Circle", "Arc"
                GrowBox(box, e.Points.Take(2).ToList(), e.Num(0))
            Case "Oval", "Earc"
                GrowBox(box, e.Points.Take(2).ToList(), Math.Max(e.Num(0), e.Num(1)))
            Case Else
                GrowBox(box, e.Points)
        End Select
        If e.Kind = "Block" Then e.Members.ForEach(Sub(m) GrowBox(box, Entities(m)))
    End Sub

    ' --- properties and filter ---
    ''' <summary>Sets the items on every selected entity; 1 when any was selected, else 0.</summary>
    Public Function SSetPropArray(props As PropArray) As Integer
        Dim sel = Selection()
        sel.ForEach(Sub(i) Entities(i).SetPropArray(props))
        Return If(sel.Count > 0, 1, 0)
    End Function

    Public Function SetSFilterProp(name As String, value As String) As Boolean
        FilterName = name
        FilterValue = value
        Return True
    End Function

    Public Sub ClearSFilter()
        FilterName = Nothing
        FilterValue = Nothing
    End Sub

    ''' <summary>Removes the property from the selected entities; returns how many had it.</summary>
    Public Function SDelPropItem(name As String) As Integer
        Return Selection().Where(Function(i) Entities(i).Props.Remove(name)).Count()
    End Function

    ' --- edits of the selection ---
    ''' <summary>Copies the selection once per target point (x, y pairs in targets), moved from base to it.</summary>
    Public Function CmdSCopyPaMlti(base() As Double, targets() As Double, n As Integer) As Boolean
        Dim sel = Selection()
        For k = 0 To n - 1
            For Each i In sel
                Append(Tree(Entities(i)), targets(k * 2) - base(0), targets(k * 2 + 1) - base(1))
            Next
        Next
        Return True
    End Function

    Public Function CmdSMovePaMlti(base() As Double, target() As Double) As Boolean
        For Each i In Selection()
            Tree(Entities(i)).ForEach(Sub(e) e.Shift(target(0) - base(0), target(1) - base(1)))
        Next
        Return True
    End Function

    ''' <summary>An entity and, for a block, its members at every depth.</summary>
    Private Function Tree(e As DraftEntity) As List(Of DraftEntity)
        Dim all As New List(Of DraftEntity) From {e}
        If e.Kind = "Block" Then e.Members.ForEach(Sub(m) all.AddRange(Tree(Entities(m))))
        Return all
    End Function

    ''' <summary>Places the text of dimension index (mode, point, direction).</summary>
    Public Function CmdChxDimTxPosAt(index As Integer, mode As Integer, n As Integer, pnt() As Double, dir As Integer) As Integer
        Dim e = GetEntObjAt(index)
        If e Is Nothing Then Return 0
        e.Attr("DimTxPos") = Str(New Double() {mode, n, pnt(0), pnt(1), dir})
        Return 1
    End Function

    ''' <summary>Sets the text of the selected dimensions; returns how many.</summary>
    Public Function CmdSChxDimStr(text As String) As Integer
        Dim dims = Selection().Where(Function(i) Entities(i).Kind.StartsWith("Dimn")).ToList()
        dims.ForEach(Sub(i) Entities(i).Attr("DimStr") = text)
        Return dims.Count
    End Function

    ' --- copying in: appended WorkDB, opened files, copies ---
    ''' <summary>Adds copies of items shifted by dx, dy; members and owners among items point to the copies.</summary>
    Friend Sub Append(items As List(Of DraftEntity), dx As Double, dy As Double)
        Dim map As New Dictionary(Of Integer, Integer)
        Dim made As New List(Of DraftEntity)
        For Each src In items
            Dim e = src.CloneAs(Entities.Count)
            e.Shift(dx, dy)
            map(src.Index) = e.Index
            Entities.Add(e)
            made.Add(e)
        Next
        For k = 0 To made.Count - 1
            Dim m = made(k).Members
            For j = 0 To m.Count - 1
                If map.ContainsKey(m(j)) Then m(j) = map(m(j))
            Next
            made(k).Owner = If(map.ContainsKey(items(k).Owner), map(items(k).Owner), -1)
        Next
    End Sub

    ' --- text form (SavePic / OpenFile) ---
    ''' <summary>
    ''' One line per live entity, tab-separated: index, kind, then p=x,y for each point (less base), v=value for
    ''' each value, m=index for each member, @name=value for each attribute, #name=value for each property.
    ''' Backslash, tab, CR and LF inside a field are written \\, \t, \r, \n.
    ''' </summary>
    Public Function WriteEntities(baseX As Double, baseY As Double) As List(Of String)
        Dim lines As New List(Of String)
        For Each e In Live()
            Dim f As New List(Of String) From {Str(e.Index), e.Kind}
            For k = 0 To e.Points.Count - 2 Step 2
                f.Add("p=" & Str(e.Points(k) - baseX) & "," & Str(e.Points(k + 1) - baseY))
            Next
            f.AddRange(e.Values.Select(Function(v) "v=" & v))
            f.AddRange(e.Members.Select(Function(m) "m=" & Str(m)))
            f.AddRange(e.Attr.Select(Function(a) "@" & a.Key & "=" & a.Value))
            f.AddRange(e.Props.Select(Function(a) "#" & a.Key & "=" & a.Value))
            lines.Add(String.Join(vbTab, f.Select(Function(s) s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n"))))
        Next
        Return lines
    End Function

    ''' <summary>Entities read from WriteEntities lines, with the indexes of the file (members not yet remapped).</summary>
    Public Shared Function ReadEntities(lines As IEnumerable(Of String)) As List(Of DraftEntity)
        Dim items As New List(Of DraftEntity)
        For Each line In lines.Where(Function(l) l <> "")
            Dim f = line.Split(CChar(vbTab)).Select(Function(s) Regex.Unescape(s)).ToList()
            Dim e As New DraftEntity With {.Index = CInt(f(0)), .Kind = f(1)}
            For Each s In f.Skip(2)
                Dim eq = s.IndexOf("="c)
                Dim key = s.Substring(1, eq - 1), val = s.Substring(eq + 1)
                Select Case s(0)
                    Case "p"c
                        e.Points.AddRange(val.Split(","c).Select(Function(d) Double.Parse(d, CultureInfo.InvariantCulture)))
                    Case "v"c
                        e.Values.Add(val)
                    Case "m"c
                        e.Members.Add(CInt(val))
                    Case "@"c
                        e.Attr(key) = val
                    Case "#"c
                        e.Props(key) = val
                End Select
            Next
            items.Add(e)
        Next
        For Each e In items.Where(Function(b) b.Kind = "Block")
            For Each m In e.Members
                items.First(Function(x) x.Index = m).Owner = e.Index
            Next
        Next
        Return items
    End Function
End Class

''' <summary>One recorded entity, as GetEntObjAt hands it out.</summary>
Public Class DraftEntity
    ''' <summary>The put member that made it, without "put" (Line, Arc, Text, DimnSstd, Fill, Block, ...).</summary>
    Public Kind As String
    Public Index As Integer
    ''' <summary>x, y pairs; moved by moves, copies and appends.</summary>
    Public ReadOnly Points As New List(Of Double)
    ''' <summary>The other values of the put call, in order, as invariant text.</summary>
    Public ReadOnly Values As New List(Of String)
    ''' <summary>Block members, hatch/paint boundary entities, the chain start of an ordinate.</summary>
    Public ReadOnly Members As New List(Of Integer)
    ''' <summary>Defaults in force when it was made, and later changes (LineStyle, DimEtc, DimScale, DimTm, DimStr, DimTxPos).</summary>
    Public ReadOnly Attr As New Dictionary(Of String, String)
    Public ReadOnly Props As New Dictionary(Of String, String)
    ''' <summary>The block it is in, or -1.</summary>
    Public Owner As Integer = -1
    Public Selected As Boolean
    Public Deleted As Boolean

    Private Shared ReadOnly Kinds As String() = {"Line", "Arc", "Circle", "Oval", "Earc", "Spln", "Llin", "Nurbs", "Text", "Ltex", "BalnEx", "Baln2Ex",
        "MakrEx", "Makr2Ex", "DimnAlen", "DimnSstd", "DimnAngl", "DimnDiam", "DimnRad", "DimnOrdd", "DimnOrddNext", "DimnCut", "Fill", "Paint"}

    ''' <summary>99 for a block, else the kind's place (from 1) in the kinds list.</summary>
    Public ReadOnly Property EntType As Integer
        Get
            Return If(Kind = "Block", 99, Array.IndexOf(Kinds, Kind) + 1)
        End Get
    End Property

    Public Property LType As Integer
        Get
            Return CInt(Attr("LineStyle"))
        End Get
        Set(value As Integer)
            Attr("LineStyle") = CStr(value)
        End Set
    End Property

    Friend Function Num(i As Integer) As Double
        Return Double.Parse(Values(i), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The numbers held under an attribute (0 for each when it is not set).</summary>
    Private Function Nums(key As String, n As Integer) As Double()
        If Not Attr.ContainsKey(key) Then Return New Double(n - 1) {}
        Return Attr(key).Split(" "c).Select(Function(d) Double.Parse(d, CultureInfo.InvariantCulture)).ToArray()
    End Function

    Private Sub SetNums(key As String, ParamArray v() As Double)
        Attr(key) = String.Join(" ", v.Select(Function(d) d.ToString("R", CultureInfo.InvariantCulture)))
    End Sub

    Public Function SetPropArray(props As PropArray) As Integer
        For Each p In props.Items
            Me.Props(p.Key) = p.Value
        Next
        Return 1
    End Function

    Public Sub GetDimEtc(ByRef prec As Short, ByRef flag As Short)
        Dim v = Nums("DimEtc", 2)
        prec = CShort(v(0)) : flag = CShort(v(1))
    End Sub

    Public Sub SetDimEtc(prec As Integer, flag As Integer)
        SetNums("DimEtc", prec, flag)
    End Sub

    Public Sub SetDimScale(scale As Double)
        SetNums("DimScale", scale)
    End Sub

    Public Sub GetDimTm(ByRef arrow1 As Short, ByRef arrow2 As Short, ByRef v As Double)
        Dim t = Nums("DimTm", 3)
        arrow1 = CShort(t(0)) : arrow2 = CShort(t(1)) : v = t(2)
    End Sub

    Public Sub SetDimTm(arrow1 As Integer, arrow2 As Integer, v As Double)
        SetNums("DimTm", arrow1, arrow2, v)
    End Sub

    Friend Sub Shift(dx As Double, dy As Double)
        For k = 0 To Points.Count - 2 Step 2
            Points(k) += dx : Points(k + 1) += dy
        Next
    End Sub

    Friend Function CloneAs(newIndex As Integer) As DraftEntity
        Dim e As New DraftEntity With {.Kind = Kind, .Index = newIndex}
        e.Points.AddRange(Points) : e.Values.AddRange(Values) : e.Members.AddRange(Members)
        For Each a In Attr : e.Attr(a.Key) = a.Value : Next
        For Each a In Props : e.Props(a.Key) = a.Value : Next
        Return e
    End Function
End Class

''' <summary>A list of entity indexes (NewIndexArray), e.g. the entities of a block to be made.</summary>
Public Class IndexArray
    Public ReadOnly Items As New List(Of Integer)

    Public Sub Add(index As Integer)
        Items.Add(index)
    End Sub

    Public Sub RemoveAll()
        Items.Clear()
    End Sub
End Class

''' <summary>A boundary for putFill/putPaint (NewSubEntGrp): entity indexes and lines of its own (x1, y1, x2, y2 each).</summary>
Public Class SubEntGrp
    Public ReadOnly Items As New List(Of Integer)
    Public ReadOnly Lines As New List(Of Double)

    Public Sub Add(index As Integer)
        Items.Add(index)
    End Sub

    ''' <summary>Adds a boundary line; returns how many pieces the group has.</summary>
    Public Function AddLine(p1() As Double, p2() As Double) As Integer
        Lines.AddRange({p1(0), p1(1), p2(0), p2(1)})
        Return Items.Count + Lines.Count \ 4
    End Function

    Public Sub RemoveAll()
        Items.Clear()
        Lines.Clear()
    End Sub
End Class
