' Writes the sketch segments currently selected in the SolidWorks model out through pDBObj and the
' Put* routines, each with the offset of the drawing view that holds it. GetSelectEntities drives
' the work. It reads the first view's scale ratio and position, then walks the selection by index
' and hands each sketch segment to PutSketchEntity, together with its view's offset and the scale
' rate. PutSketchEntity branches on the segment type and converts the API's meter coordinates to
' millimeters. For lines, arcs and ellipses it first uses GetSegRecord to find the segment's
' record in its sketch's list, so that GetSelEntAttr can read the drawing attributes that
' PutDbAttr receives before the geometry call. Splines skip the attribute step, add the view
' offset to each point themselves and go straight to pDBObj.putSpln.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst.swSelectType_e
Imports SolidWorks.Interop.swconst.swSketchSegments_e

Module SelectOut

''' <summary>
''' Reads the first six values of a segment record as Long: indices 0 to 5 fill color, line type,
''' line style index, line width, layer ID and layer override, in that order. Its input is the
''' result of GetSegRecord, so when no record matched, these six values come from the first record
''' of the whole list. CLng rounds a fractional value to the nearest integer, and halves go to the
''' even neighbour.
''' </summary>
Function GetSelEntAttr(ByVal skObj As Object) As EntAttr
    Dim attr As EntAttr

    attr.color = CLng(skObj(0))
    attr.lineType = CLng(skObj(1))
    attr.lineStyleIndex = CLng(skObj(2))
    attr.lineWidth = CLng(skObj(3))
    attr.layerID = CLng(skObj(4))
    attr.layerOverride = CLng(skObj(5))

    GetSelEntAttr = attr
End Function
''' <summary>
''' The record of one segment in its sketch's list of lines, arcs or ellipses: records of recLen
''' values whose start point is at 6 and end point at 9. The record whose points are the segment's,
''' to 8 decimals, is copied out; when none is, the list itself (its first record) is returned.
''' </summary>
Function GetSegRecord(ByVal skList As Object, ByVal recLen As Integer, ByVal sp As SketchPoint, ByVal ep As SketchPoint) As Object
    ' r steps through the start index of each record. The bound UBound - recLen + 1 is the last
    ' index where a whole record can begin. For a 24-value line list (UBound 23, recLen 12), r
    ' takes 0 and then 12, and a trailing partial record is never examined.
    For r As Integer = 0 To UBound(skList) - recLen + 1 Step recLen
        ' Both sides are rounded to 8 decimals so that tiny floating-point differences don't block
        ' a match. The sketch points are compared in raw API units, before any ×1000 scaling. Only
        ' the start and end X and Y are compared, so when two records share both end points, the
        ' first one in the list is returned.
        If Math.Round(skList(r + 6), 8) = Math.Round(sp.X, 8) And Math.Round(skList(r + 7), 8) = Math.Round(sp.Y, 8) And
           Math.Round(skList(r + 9), 8) = Math.Round(ep.X, 8) And Math.Round(skList(r + 10), 8) = Math.Round(ep.Y, 8) Then
            ' rec has upper bound recLen - 1, which gives exactly recLen slots, so the copy fills
            ' it completely. Its index 0 is the record's first value, which is where GetSelEntAttr
            ' starts reading.
            Dim rec(recLen - 1) As Object
            Array.Copy(skList, r, rec, 0, recLen)
            Return rec
        End If
    Next
    Return skList
End Function
''' <summary>
''' Dispatches one selected sketch segment on its swSketchSegments_e type code and sends its
''' geometry out in millimeters. Lines, arcs and ellipses set attributes with PutDbAttr and then
''' call their Put*SC routine, passing viewPos and the literal 1. Splines instead add viewPos[0] and
''' viewPos[1] to every point before calling pDBObj.putSpln.
''' </summary>
Sub PutSketchEntity(ByVal skObj As SolidWorks.Interop.sldworks.SketchSegment, ByVal viewPos As Object, ByVal viewScaleRatio As Double)
    Dim skSketch As SolidWorks.Interop.sldworks.Sketch = Nothing
    Dim StartPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
    Dim EndPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
    Dim centerPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
    Dim MajorPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
    Dim MinorPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
    Dim selObjType As Integer
    Dim i As Integer

    ' GetType is called through the ISketchSegment interface so that it returns the sketch-segment
    ' type code. A plain call would resolve to .NET's Object.GetType, which returns a System.Type.
    selObjType = CType(skObj, SolidWorks.Interop.sldworks.ISketchSegment).GetType
    ' The owning sketch is needed to look up the segment's attribute record in its line, arc or
    ' ellipse list.
    skSketch = skObj.GetSketch

    Dim swMathUtil As SolidWorks.Interop.sldworks.MathUtility = swAppObj.GetMathUtility

    ' These Point3 values hold millimeter coordinates, and each branch sets only their x and y.
    Dim sp1 As Point3, sp2 As Point3, cp As Point3, mp As Point3, p3pnt As Point3
    Dim radius As Double
    Dim ccw As Boolean
    Dim rtnVal As Boolean
    Dim segAttr As EntAttr

    Select Case selObjType
        Case swSketchLINE 'SketchLine; 0
            Dim skLine As SolidWorks.Interop.sldworks.SketchLine = CType(skObj, SolidWorks.Interop.sldworks.SketchLine)
            ' The attributes are those of this line's record in the owning sketch's line list.
            segAttr = GetSelEntAttr(GetSegRecord(skSketch.GetLines2(1), 12, skLine.GetStartPoint2, skLine.GetEndPoint2))

            StartPoint = skLine.GetStartPoint2
            EndPoint = skLine.GetEndPoint2

            ' The API reports lengths in meters, so multiplying by 1000 gives millimeters: a start
            ' point at X = 0.025 becomes sp1.x = 25.
            sp1.x = StartPoint.X * 1000 : sp1.y = StartPoint.Y * 1000
            sp2.x = EndPoint.X * 1000 : sp2.y = EndPoint.Y * 1000

            '★**************************************************************
            PutDbAttr(segAttr)
            ' viewPos is the view offset array built in GetSelectEntities; its elements 0 and 1
            ' were already multiplied by 1000 and divided by the view's xform element 2. PutDbAttr
            ' is called just before this, the same order as in the arc and ellipse branches.
            PutLineSC(sp1, sp2, viewPos, 1)

        Case swSketchARC 'SketchArc; 1
            Dim skArc As SolidWorks.Interop.sldworks.SketchArc = CType(skObj, SolidWorks.Interop.sldworks.SketchArc)
            ' Like the line branch, the attributes come from this arc's record in the sketch's
            ' arc list.
            segAttr = GetSelEntAttr(GetSegRecord(skSketch.GetArcs2, 16, skArc.GetStartPoint2, skArc.GetEndPoint2))

            StartPoint = skArc.GetStartPoint2
            EndPoint = skArc.GetEndPoint2
            centerPoint = skArc.GetCenterPoint2
            ' GetRadius is also in meters, so it is scaled like the points: a radius of 0.01
            ' becomes 10.
            radius = skArc.GetRadius * 1000

            sp1.x = StartPoint.X * 1000 : sp1.y = StartPoint.Y * 1000
            sp2.x = EndPoint.X * 1000 : sp2.y = EndPoint.Y * 1000
            cp.x = centerPoint.X * 1000 : cp.y = centerPoint.Y * 1000
            ' As in the ellipse branch, only a negative rotation direction counts as clockwise.
            ccw = IIf(skArc.GetRotationDir < 0, False, True)

            '★**************************************************************
            PutDbAttr(segAttr)
            ' Start and end points alone leave open which way the arc runs around its center. ccw
            ' settles this: IIf returns an Object that converts to Boolean, so a direction of -1
            ' gives False and 0 or 1 gives True.
            PutArcSC(sp1, sp2, cp, radius, ccw, viewPos, 1)

        Case swSketchELLIPSE   'SketchEllipse; 2
            Dim skEllipse As SolidWorks.Interop.sldworks.SketchEllipse = CType(skObj, SolidWorks.Interop.sldworks.SketchEllipse)
            ' The attributes come from this ellipse's record in the sketch's ellipse list.
            segAttr = GetSelEntAttr(GetSegRecord(skSketch.GetEllipses3, 22, skEllipse.GetStartPoint2, skEllipse.GetEndPoint2))

            StartPoint = skEllipse.GetStartPoint2
            EndPoint = skEllipse.GetEndPoint2
            centerPoint = skEllipse.GetCenterPoint2
            ' The major and minor points are used only through their distance and direction from
            ' the center, which yield the radii and the axis angle below.
            MajorPoint = skEllipse.GetMajorPoint2
            MinorPoint = skEllipse.GetMinorPoint2
            sp1.x = StartPoint.X * 1000 : sp1.y = StartPoint.Y * 1000
            sp2.x = EndPoint.X * 1000 : sp2.y = EndPoint.Y * 1000
            cp.x = centerPoint.X * 1000 : cp.y = centerPoint.Y * 1000
            mp.x = MajorPoint.X * 1000 : mp.y = MajorPoint.Y * 1000
            ' p3pnt holds the minor-axis point in millimeters.
            p3pnt.x = MinorPoint.X * 1000 : p3pnt.y = MinorPoint.Y * 1000

            Dim rotDir As Integer = skEllipse.GetRotationDir
            ' Each radius is the straight-line distance from the center to its axis point, in
            ' millimeters. A center at (0, 0) with the major point at (30, 40) gives majorRadius =
            ' 50.
            Dim majorRadius As Double = Math.Sqrt((mp.x - cp.x) ^ 2 + (mp.y - cp.y) ^ 2)
            Dim minorRadius As Double = Math.Sqrt((p3pnt.x - cp.x) ^ 2 + (p3pnt.y - cp.y) ^ 2)
            ' Atan2 returns the major axis direction in radians, from -π to π, which is converted
            ' to degrees. The (30, 40) offset gives about 53.13, and a major point directly left
            ' of the center gives 180.
            Dim ellipseAngle As Double = System.Math.Atan2(mp.y - cp.y, mp.x - cp.x) * 180 / Math.PI
            ' Same rule as the arc: rotDir -1 gives False, and 0 or 1 gives True.
            ccw = IIf(rotDir < 0, False, True)

            '★**************************************************************
            PutDbAttr(segAttr)
            ' Unlike the arc branch, the ellipse passes derived radii and an angle rather than the
            ' raw axis points.
            PutEllipsesSC(sp1, sp2, cp, majorRadius, minorRadius, ellipseAngle, ccw, viewPos, 1)

        Case swSketchSPLINE 'SketchSpline; 3
            Dim splinePoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
            Dim splinePoints As Object = Nothing
            Dim skSpline As SolidWorks.Interop.sldworks.SketchSpline = CType(skObj, SolidWorks.Interop.sldworks.SketchSpline)
            Dim pointArray() As Double, openArray() As Double
            ' GetPointCount sizes both arrays. GetPoints2 supplies the points as SketchPoint
            ' objects indexed from 0.
            Dim pointCount As Long = skSpline.GetPointCount

            splinePoints = skSpline.GetPoints2
            ' pointArray stores x, y pairs interleaved, so point i occupies indices 2i and 2i+1.
            ' ReDim takes an upper bound, not a length.
            ReDim pointArray(pointCount * 2)
            ' openArray receives every point except the last, for the closed case below: with 5
            ' points it holds the pairs of points 0 to 3.
            ReDim openArray((pointCount - 1) * 2)

            For i = 0 To pointCount - 1
                splinePoint = splinePoints(i)
                ' Here the view offset is added directly rather than passed on as in the other
                ' branches. A point at X = 0.01 in a view whose offset element 0 is 50 becomes 10
                ' + 50 = 60.
                pointArray(i * 2) = splinePoint.X * 1000 + CDbl(viewPos(0))
                pointArray(i * 2 + 1) = splinePoint.Y * 1000 + CDbl(viewPos(1))
                ' The last point is left out of openArray.
                If i < pointCount - 1 Then
                    openArray(i * 2) = pointArray(i * 2)
                    openArray(i * 2 + 1) = pointArray(i * 2 + 1)
                End If
            Next i

            ' The spline counts as closed when its last point equals its first to 8 decimals,
            ' compared after the offset was added. A closed spline is sent without its repeated
            ' end point, as pointCount - 1 pairs from openArray with flag 1. Otherwise every point
            ' goes out with flag 0. For 5 points where point 4 repeats point 0, putSpln receives 4
            ' points.
            If Math.Round(pointArray(0), 8) = Math.Round(pointArray(pointCount * 2 - 2), 8) And Math.Round(pointArray(1), 8) = Math.Round(pointArray(pointCount * 2 - 1), 8) Then
                pDBObj.putSpln(pointCount - 1, openArray, 1)
            Else
                pDBObj.putSpln(pointCount, pointArray, 0)
            End If

            ' The arrays and point references are set to Nothing once putSpln has been called.
            pointArray = Nothing
            openArray = Nothing
            splinePoints = Nothing
            splinePoint = Nothing

        Case swSketchTEXT 'SketchText; 4
            Dim skText As SolidWorks.Interop.sldworks.SketchText = CType(skObj, SolidWorks.Interop.sldworks.SketchText)
            Dim textPos As Object = skText.GetCoordinates
            Dim skTextFormat As SolidWorks.Interop.sldworks.TextFormat = skText.GetTextFormat

        Case swSketchPARABOLA 'SketchParabola; 5
            Dim skParabola As SolidWorks.Interop.sldworks.SketchParabola = CType(skObj, SolidWorks.Interop.sldworks.SketchParabola)

    End Select

    ' Every branch ends here. Assigning Nothing to the Point3 and EntAttr variables resets all
    ' their fields to defaults, and the SketchPoint and Sketch references are cleared.
    sp1 = Nothing : sp2 = Nothing : cp = Nothing : mp = Nothing : p3pnt = Nothing
    segAttr = Nothing
    StartPoint = Nothing : EndPoint = Nothing : centerPoint = Nothing : MajorPoint = Nothing : MinorPoint = Nothing
    skSketch = Nothing
End Sub
''' <summary>
''' Exports the current selection, and does nothing unless GetFstView returns a view. It derives a
''' scale rate from that view's ScaleRatio and hands it to pDBObj.SetEnvPscale. It also builds a
''' fallback offset from the view's xform before walking the selection. Only sketch segments are
''' written, through PutSketchEntity; every other selection type is only printed to the debug output
''' with its index and type code.
''' </summary>
Sub GetSelectEntities()
    Dim skView As SolidWorks.Interop.sldworks.View = Nothing, skNView As SolidWorks.Interop.sldworks.View = Nothing
    Dim swSelMgr As SelectionMgr = Nothing
    Dim i As Integer, SelCount As Integer, selType As Long
    Dim selXform As Object = Nothing, skXform As Object = Nothing, vPscale As Object = Nothing
    Dim scRatio(2) As Double

    ' The selection manager comes from the model object returned by GetModelObj.
    swSelMgr = GetModelObj.SelectionManager

    ' A mark of -1 counts selections with any mark. The same -1 is passed to every per-index query
    ' below so that the indices refer to the same items.
    SelCount = swSelMgr.GetSelectedObjectCount2(-1)

    skView = GetFstView()           '2019.05.05
    If Not (IsNothing(skView)) Then

        ' The first view is made current before any item is handled. An item without a view of its
        ' own leaves whichever view was set last.
        SetCurrentViewObj(skView)

        ' ScaleRatio gives the view scale as a numerator and denominator, so a 1:2 view returns
        ' (1, 2).
        vPscale = skView.ScaleRatio
        scRatio(0) = vPscale(0)
        scRatio(1) = vPscale(1)

        ' A zero denominator is replaced by 1 to avoid dividing by zero, so (3, 0) is treated as
        ' 3:1.
        If scRatio(1) = 0 Then
            scRatio(1) = 1
        End If

        Dim xformScale As Double
        Dim scaleRate As Double
        ' A 1:2 view gives scaleRate 0.5, and a 2:1 view gives 2.
        scaleRate = scRatio(0) / scRatio(1)

        ' A zero numerator would give 0, so it is replaced by 1 and SetEnvPscale is never handed
        ' zero.
        If scaleRate = 0 Then scaleRate = 1

        pDBObj.SetEnvPscale(scaleRate)

        ' Elements 0 and 1 of this xform array are rescaled below, and element 2 is used as their
        ' divisor.
        skXform = skView.GetXform
        Dim p3PntR As Point3, p3PntS As Point3, p3PntZ As Point3

        ' A zero element 2 is treated as 1 to avoid dividing by zero.
        If CDbl(skXform(2)) = 0 Then
            xformScale = 1
        Else
            xformScale = CDbl(skXform(2))
        End If

        ' Elements 0 and 1 are changed in place to millimeters and divided by element 2. For
        ' example, (0.1, 0.05) with element 2 = 2 becomes (50, 25). This array is the offset used
        ' for items that have no view of their own.
        skXform(0) = CDbl(skXform(0)) * 1000 / xformScale   '2019.04.11
        skXform(1) = CDbl(skXform(1)) * 1000 / xformScale   '2019.04.11

        ' The loop starts at 1 because SelectionMgr indexes selected objects from 1.
        If SelCount > 0 Then
            For i = 1 To SelCount
                ' Writes blank lines so that each item's debug output stands apart.
                Debug.Print(vbCrLf)
                selType = swSelMgr.GetSelectedObjectType3(i, -1)
                ' Each item's own view is looked up, so a segment gets that view's offset and the
                ' current view follows it.
                skNView = swSelMgr.GetSelectedObjectsDrawingView2(i, -1)
                If Not (IsNothing(skNView)) Then
                    SetCurrentViewObj(skNView)
                    selXform = skNView.GetXform        '2019.04.11

                    ' Same zero guard and millimeter conversion as for the first view.
                    If CDbl(selXform(2)) = 0 Then
                        xformScale = 1
                    Else
                        xformScale = CDbl(selXform(2))
                    End If
                    selXform(0) = CDbl(selXform(0)) * 1000 / xformScale   '2019.04.11
                    selXform(1) = CDbl(selXform(1)) * 1000 / xformScale   '2019.04.11
                Else
                    ' Without a view of its own, the item uses the first view's already converted
                    ' offset, and selXform then refers to the same array as skXform. A later item
                    ' that has a view rebinds selXform to the result of its own GetXform call, so
                    ' skXform's values stay as they are.
                    selXform = skXform     '2019.04.11
                End If

                ' Only swSelSKETCHSEGS leads to output. Every other listed type, and any code that
                ' reaches Case Else, only writes its index and type to the debug output.
                Select Case selType
                    Case swSelEDGES 'swSelEDGES (1) - Edges 
                        Debug.Print("i = " & i & ", selType = swSelEDGES" & "(" & selType & ")")

                    Case swSelFACES 'swSelFACES (2) - Faces 
                        Debug.Print("i = " & i & ", selType = swSelFACES" & "(" & selType & ")")

                    Case swSelVERTICES 'swSelVERTICES (3) - Vertices 
                        Debug.Print("i = " & i & ", selType = swSelVERTICES" & "(" & selType & ")")

                    Case swSelDATUMPLANES 'swSelDATUMPLANES (4) - Datum planes 
                        Debug.Print("i = " & i & ", selType = swSelDATUMPLANES" & "(" & selType & ")")

                    Case swSelDATUMAXES 'swSelDATUMAXES (5) - Datum axes 
                        Debug.Print("i = " & i & ", selType = swSelDATUMAXES" & "(" & selType & ")")

                    Case swSelDATUMPOINTS 'swSelDATUMPOINTS (6) - Construction geometry points 
                        Debug.Print("i = " & i & ", selType = swSelDATUMPOINTS" & "(" & selType & ")")

                    Case swSelOLEITEMS 'swSelOLEITEMS (7) - OLE items 
                        Debug.Print("i = " & i & ", selType = swSelOLEITEMS" & "(" & selType & ")")

                    Case swSelATTRIBUTES 'swSelATTRIBUTES (8) - Attributes 
                        Debug.Print("i = " & i & ", selType = swSelATTRIBUTES" & "(" & selType & ")")

                    Case swSelSKETCHES 'swSelSKETCHES (9) - Sketches 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHES" & "(" & selType & ")")

                    Case swSelSKETCHSEGS 'swSelSKETCHSEGS (10) - Sketch segments 
                        Dim skSkSegment As SolidWorks.Interop.sldworks.SketchSegment = Nothing

                        ' The object is fetched with the same index and -1 mark that reported
                        ' swSelSKETCHSEGS, so it can be typed as a SketchSegment.
                        skSkSegment = swSelMgr.GetSelectedObject6(i, -1)
                        ' selXform here is the offset array of the segment's own view, or of the
                        ' first view as a fallback, not the segment itself.
                        PutSketchEntity(skSkSegment, selXform, scaleRate) '2019.04.11

                    Case swSelSKETCHPOINTS 'swSelSKETCHPOINTS (11) - Sketch points 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHPOINTS" & "(" & selType & ")")

                    Case swSelDRAWINGVIEWS 'swSelDRAWINGVIEWS (12) - Views 
                        Debug.Print("i = " & i & ", selType = swSelDRAWINGVIEWS" & "(" & selType & ")")

                    Case swSelGTOLS 'swSelGTOLS (13) - Geometric tolerance 
                        Debug.Print("i = " & i & ", selType = swSelGTOLS" & "(" & selType & ")")

                    Case swSelDIMENSIONS 'swSelDIMENSIONS (14) - Dimensions 
                        Debug.Print("i = " & i & ", selType = swSelDIMENSIONS" & "(" & selType & ")")

                    Case swSelNOTES 'swSelNOTES (15) - Notes 
                        Debug.Print("i = " & i & ", selType = swSelNOTES" & "(" & selType & ")")

                    Case swSelSECTIONLINES 'swSelSECTIONLINES (16) - Section lines 
                        Debug.Print("i = " & i & ", selType = swSelSECTIONLINES" & "(" & selType & ")")

                    Case swSelDETAILCIRCLES 'swSelDETAILCIRCLES (17) - Detail circles 
                        Debug.Print("i = " & i & ", selType = swSelDETAILCIRCLES" & "(" & selType & ")")

                    Case swSelSECTIONTEXT 'swSelSECTIONTEXT (18) - Section arrow text 
                        Debug.Print("i = " & i & ", selType = swSelSECTIONTEXT" & "(" & selType & ")")

                    Case swSelSHEETS 'swSelSHEETS (19) - Sheets 
                        Debug.Print("i = " & i & ", selType = swSelSHEETS" & "(" & selType & ")")

                    Case swSelCOMPONENTS 'swSelCOMPONENTS (20) - Components 
                        Debug.Print("i = " & i & ", selType = swSelCOMPONENTS" & "(" & selType & ")")

                    Case swSelMATES 'swSelMATES (21) - Mates 
                        Debug.Print("i = " & i & ", selType = swSelMATES" & "(" & selType & ")")

                    Case swSelBODYFEATURES 'swSelBODYFEATURES (22) - Body features 
                        Debug.Print("i = " & i & ", selType = swSelBODYFEATURES" & "(" & selType & ")")

                    Case swSelREFCURVES 'swSelREFCURVES (23) - Intersection curves 
                        Debug.Print("i = " & i & ", selType = swSelREFCURVES" & "(" & selType & ")")

                    ' Segments from external sketches arrive under this separate code and are only
                    ' logged, not passed to PutSketchEntity.
                    Case swSelEXTSKETCHSEGS 'swSelEXTSKETCHSEGS (24) - Sketch segments for sketches external to part 
                        Debug.Print("i = " & i & ", selType = swSelEXTSKETCHSEGS" & "(" & selType & ")")

                    Case swSelEXTSKETCHPOINTS 'swSelEXTSKETCHPOINTS (25) - Sketch points for sketches external to part 
                        Debug.Print("i = " & i & ", selType = swSelEXTSKETCHPOINTS" & "(" & selType & ")")

                    Case swSelHELIX 'swSelHELIX (26) - Helix 
                        Debug.Print("i = " & i & ", selType = swSelHELIX" & "(" & selType & ")")

                    Case swSelREFSURFACES 'swSelREFSURFACES (27) - Reference surfaces 
                        Debug.Print("i = " & i & ", selType = swSelREFSURFACES" & "(" & selType & ")")

                    Case swSelCENTERMARKS 'swSelCENTERMARKS (28) - Center marks 
                        Debug.Print("i = " & i & ", selType = swSelCENTERMARKS" & "(" & selType & ")")

                    Case swSelINCONTEXTFEAT 'swSelINCONTEXTFEAT (29) - In-context folder 
                        Debug.Print("i = " & i & ", selType = swSelINCONTEXTFEAT" & "(" & selType & ")")

                    Case swSelMATEGROUP 'swSelMATEGROUP (30) - Mate reference, or assembly/parent mate reference, or mate error 
                        Debug.Print("i = " & i & ", selType = swSelMATEGROUP" & "(" & selType & ")")

                    Case swSelBREAKLINES 'swSelBREAKLINES (31) - Break lines for section views 
                        Debug.Print("i = " & i & ", selType = swSelBREAKLINES" & "(" & selType & ")")

                    Case swSelINCONTEXTFEATS 'swSelINCONTEXTFEATS (32) - In-context folders 
                        Debug.Print("i = " & i & ", selType = swSelINCONTEXTFEATS" & "(" & selType & ")")

                    Case swSelMATEGROUPS 'swSelMATEGROUPS (33) - Mate reference groups (assembly-level) 
                        Debug.Print("i = " & i & ", selType = swSelMATEGROUPS" & "(" & selType & ")")

                    Case swSelSKETCHTEXT 'swSelSKETCHTEXT (34) - Sketch text 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHTEXT" & "(" & selType & ")")

                    Case swSelSFSYMBOLS 'swSelSFSYMBOLS (35) - Surface finish symbols 
                        Debug.Print("i = " & i & ", selType = swSelSFSYMBOLS" & "(" & selType & ")")

                    Case swSelDATUMTAGS 'swSelDATUMTAGS (36) - Datum tags 
                        Debug.Print("i = " & i & ", selType = swSelDATUMTAGS" & "(" & selType & ")")

                    Case swSelCOMPPATTERN 'swSelCOMPPATTERN (37) - Component pattern 
                        Debug.Print("i = " & i & ", selType = swSelCOMPPATTERN" & "(" & selType & ")")

                    Case swSelWELDS 'swSelWELDS (38) - Weldments 
                        Debug.Print("i = " & i & ", selType = swSelWELDS" & "(" & selType & ")")

                    Case swSelCTHREADS 'swSelCTHREADS (39) - Note Threads 
                        Debug.Print("i = " & i & ", selType = swSelCTHREADS" & "(" & selType & ")")

                    Case swSelDTMTARGS 'swSelDTMTARGS (40) - Dimension target points 
                        Debug.Print("i = " & i & ", selType = swSelDTMTARGS" & "(" & selType & ")")

                    Case swSelPOINTREFS 'swSelPOINTREFS (41) - Point References 
                        Debug.Print("i = " & i & ", selType = swSelPOINTREFS" & "(" & selType & ")")

                    Case swSelDCABINETS 'swSelDCABINETS (42) - DriveWorksXpress folder 
                        Debug.Print("i = " & i & ", selType = swSelDCABINETS" & "(" & selType & ")")

                    Case swSelEXPLVIEWS 'swSelEXPLVIEWS (43) - Exploded views 
                        Debug.Print("i = " & i & ", selType = swSelEXPLVIEWS" & "(" & selType & ")")

                    Case swSelEXPLSTEPS 'swSelEXPLSTEPS (44) - Explode steps 
                        Debug.Print("i = " & i & ", selType = swSelEXPLSTEPS" & "(" & selType & ")")

                    Case swSelEXPLLINES 'swSelEXPLLINES (45) - Explode step lines 
                        Debug.Print("i = " & i & ", selType = swSelEXPLLINES" & "(" & selType & ")")

                    Case swSelSILHOUETTES 'swSelSILHOUETTES (46) - Silhouette 
                        Debug.Print("i = " & i & ", selType = swSelSILHOUETTES" & "(" & selType & ")")

                    Case swSelCONFIGURATIONS 'swSelCONFIGURATIONS (47) - Configurations 
                        Debug.Print("i = " & i & ", selType = swSelCONFIGURATIONS" & "(" & selType & ")")

                    Case swSelOBJHANDLES 'swSelOBJHANDLES (48) - Object Handles 
                        Debug.Print("i = " & i & ", selType = swSelOBJHANDLES" & "(" & selType & ")")

                    Case swSelARROWS 'swSelARROWS (49) - Arrows 
                        Debug.Print("i = " & i & ", selType = swSelARROWS" & "(" & selType & ")")

                    Case swSelZONES 'swSelZONES (50) - Custom zones 
                        Debug.Print("i = " & i & ", selType = swSelZONES" & "(" & selType & ")")

                    Case swSelREFEDGES 'swSelREFEDGES (51) - Reference edges 
                        Debug.Print("i = " & i & ", selType = swSelREFEDGES" & "(" & selType & ")")

                    Case swSelREFFACES 'swSelREFFACES (52) - Reference faces 
                        Debug.Print("i = " & i & ", selType = swSelREFFACES" & "(" & selType & ")")

                    Case swSelREFSILHOUETTE 'swSelREFSILHOUETTE (53) - Reference silhouette 
                        Debug.Print("i = " & i & ", selType = swSelREFSILHOUETTE" & "(" & selType & ")")

                    Case swSelBOMS 'swSelBOMS (54) - Sections 
                        Debug.Print("i = " & i & ", selType = swSelBOMS" & "(" & selType & ")")

                    Case swSelEQNFOLDER 'swSelEQNFOLDER (55) - Equations Folder 
                        Debug.Print("i = " & i & ", selType = swSelEQNFOLDER" & "(" & selType & ")")

                    Case swSelSKETCHHATCH 'swSelSKETCHHATCH (56) - Composite curve of a sketch hatch in a part 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHHATCH" & "(" & selType & ")")

                    Case swSelIMPORTFOLDER 'swSelIMPORTFOLDER (57) - Imported features folder 
                        Debug.Print("i = " & i & ", selType = swSelIMPORTFOLDER" & "(" & selType & ")")

                    Case swSelVIEWERHYPERLINK 'swSelVIEWERHYPERLINK (58) - Viewer hyperlink 
                        Debug.Print("i = " & i & ", selType = swSelVIEWERHYPERLINK" & "(" & selType & ")")

                    Case swSelMIDPOINTS 'swSelMIDPOINTS (59) - Midpoints 
                        Debug.Print("i = " & i & ", selType = swSelMIDPOINTS" & "(" & selType & ")")

                    Case swSelCUSTOMSYMBOLS 'swSelCUSTOMSYMBOLS (60) - Custom symbols 
                        Debug.Print("i = " & i & ", selType = swSelCUSTOMSYMBOLS" & "(" & selType & ")")

                    Case swSelCOORDSYS 'swSelCOORDSYS (61) - Coordinate system 
                        Debug.Print("i = " & i & ", selType = swSelCOORDSYS" & "(" & selType & ")")

                    Case swSelDATUMLINES 'swSelDATUMLINES (62) - Construction geometry lines 
                        Debug.Print("i = " & i & ", selType = swSelDATUMLINES" & "(" & selType & ")")

                    Case swSelROUTECURVES 'swSelROUTECURVES (63) - Routing curves
                        Debug.Print("i = " & i & ", selType = swSelROUTECURVES" & "(" & selType & ")")

                    Case swSelBOMTEMPS 'swSelBOMTEMPS (64) - Data source links 
                        Debug.Print("i = " & i & ", selType = swSelBOMTEMPS" & "(" & selType & ")")

                    Case swSelROUTEPOINTS 'swSelROUTEPOINTS (65) - Routing point 
                        Debug.Print("i = " & i & ", selType = swSelROUTEPOINTS" & "(" & selType & ")")

                    Case swSelCONNECTIONPOINTS 'swSelCONNECTIONPOINTS (66) - Routing connection point 
                        Debug.Print("i = " & i & ", selType = swSelCONNECTIONPOINTS" & "(" & selType & ")")

                    Case swSelROUTESWEEPS 'swSelROUTESWEEPS (67) - Routing sweep 
                        Debug.Print("i = " & i & ", selType = swSelROUTESWEEPS" & "(" & selType & ")")

                    Case swSelPOSGROUP 'swSelPOSGROUP (68) - MBD position group 
                        Debug.Print("i = " & i & ", selType = swSelPOSGROUP" & "(" & selType & ")")

                    Case swSelBROWSERITEM 'swSelBROWSERITEM (69) - Routing folder 
                        Debug.Print("i = " & i & ", selType = swSelBROWSERITEM" & "(" & selType & ")")

                    Case swSelFABRICATEDROUTE 'swSelFABRICATEDROUTE (70) - Routing fabricated route 
                        Debug.Print("i = " & i & ", selType = swSelFABRICATEDROUTE" & "(" & selType & ")")

                    Case swSelSKETCHPOINTFEAT 'swSelSKETCHPOINTFEAT (71) - SketchPoint feature
                        Debug.Print("i = " & i & ", selType = swSelSKETCHPOINTFEAT" & "(" & selType & ")")

                    Case swSelCOMPSDONTOVERRIDE 'swSelCOMPSDONTOVERRIDE (72)
                        Debug.Print("i = " & i & ", selType = swSelCOMPSDONTOVERRIDE" & "(" & selType & ")")

                    Case swSelLIGHTS 'swSelLIGHTS (73) - Light(s) 
                        Debug.Print("i = " & i & ", selType = swSelLIGHTS" & "(" & selType & ")")

                    Case swSelWIREBODIES 'swSelWIREBODIES (74) - All solid, surface or wire bodies 
                        Debug.Print("i = " & i & ", selType = swSelWIREBODIES" & "(" & selType & ")")

                    Case swSelSURFACEBODIES 'swSelSURFACEBODIES (75) - All surface bodies 
                        Debug.Print("i = " & i & ", selType = swSelSURFACEBODIES" & "(" & selType & ")")

                    Case swSelSOLIDBODIES 'swSelSOLIDBODIES (76) - All solid bodies 
                        Debug.Print("i = " & i & ", selType = swSelSOLIDBODIES" & "(" & selType & ")")

                    Case swSelFRAMEPOINT 'swSelFRAMEPOINT (77) - Frame points 
                        Debug.Print("i = " & i & ", selType = swSelFRAMEPOINT" & "(" & selType & ")")

                    Case swSelSURFBODIESFIRST 'swSelSURFBODIESFIRST (78) - Surface first  
                        Debug.Print("i = " & i & ", selType = swSelSURFBODIESFIRST" & "(" & selType & ")")

                    Case swSelMANIPULATORS 'swSelMANIPULATORS (79) - Sweep manipulators 
                        Debug.Print("i = " & i & ", selType = swSelMANIPULATORS" & "(" & selType & ")")

                    Case swSelPICTUREBODIES 'swSelPICTUREBODIES (80) - Picture bodies 
                        Debug.Print("i = " & i & ", selType = swSelPICTUREBODIES" & "(" & selType & ")")

                    Case swSelSOLIDBODIESFIRST 'swSelSOLIDBODIESFIRST (81) - Solid bodies first 
                        Debug.Print("i = " & i & ", selType = swSelSOLIDBODIESFIRST" & "(" & selType & ")")

                    Case swSelLEADERS 'swSelLEADERS (84) - Leaders 
                        Debug.Print("i = " & i & ", selType = swSelLEADERS" & "(" & selType & ")")

                    Case swSelSKETCHBITMAP 'swSelSKETCHBITMAP (85) - Sketch pictures 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHBITMAP" & "(" & selType & ")")

                    Case swSelDOWELSYMS 'swSelDOWELSYMS (86) - Dowel pins 
                        Debug.Print("i = " & i & ", selType = swSelDOWELSYMS" & "(" & selType & ")")

                    Case swSelEXTSKETCHTEXT 'swSelEXTSKETCHTEXT (88) - External Sketch Text 
                        Debug.Print("i = " & i & ", selType = swSelEXTSKETCHTEXT" & "(" & selType & ")")

                    Case swSelBLOCKINST 'swSelBLOCKINST (93) - Block instance 
                        Debug.Print("i = " & i & ", selType = swSelBLOCKINST" & "(" & selType & ")")

                    Case swSelFTRFOLDER 'swSelFTRFOLDER (94) - Solid body material folder or material body part surface finish folder 
                        Debug.Print("i = " & i & ", selType = swSelFTRFOLDER" & "(" & selType & ")")

                    Case swSelSKETCHREGION 'swSelSKETCHREGION (95) - Sketch region 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHREGION" & "(" & selType & ")")

                    Case swSelSKETCHCONTOUR 'swSelSKETCHCONTOUR (96) - Sketch contour 
                        Debug.Print("i = " & i & ", selType = swSelSKETCHCONTOUR" & "(" & selType & ")")

                    Case swSelBOMFEATURES 'swSelBOMFEATURES (97) - Bill of Materials 
                        Debug.Print("i = " & i & ", selType = swSelBOMFEATURES" & "(" & selType & ")")

                    Case swSelANNOTATIONTABLES 'swSelANNOTATIONTABLES (98) - Annotation Table 
                        Debug.Print("i = " & i & ", selType = swSelANNOTATIONTABLES" & "(" & selType & ")")

                    Case swSelBLOCKDEF 'swSelBLOCKDEF (99) - Block definition 
                        Debug.Print("i = " & i & ", selType = swSelBLOCKDEF" & "(" & selType & ")")

                    Case swSelCENTERMARKSYMS 'swSelCENTERMARKSYMS (100) - Center mark 
                        Debug.Print("i = " & i & ", selType = swSelCENTERMARKSYMS" & "(" & selType & ")")

                    Case swSelSIMULATION 'swSelSIMULATION (101) - Contains Simulation node entities 
                        Debug.Print("i = " & i & ", selType = swSelSIMULATION" & "(" & selType & ")")

                    Case swSelSIMELEMENT 'swSelSIMELEMENT (102) - Meshed entity 
                        Debug.Print("i = " & i & ", selType = swSelSIMELEMENT" & "(" & selType & ")")

                    Case swSelCENTERLINES 'swSelCENTERLINES (103) - Center line 
                        Debug.Print("i = " & i & ", selType = swSelCENTERLINES" & "(" & selType & ")")

                    Case swSelHOLETABLEFEATS 'swSelHOLETABLEFEATS (104) - Hole table features 
                        Debug.Print("i = " & i & ", selType = swSelHOLETABLEFEATS" & "(" & selType & ")")

                    Case swSelHOLETABLEAXES 'swSelHOLETABLEAXES (105) - Hole table axes (axis locations) 
                        Debug.Print("i = " & i & ", selType = swSelHOLETABLEAXES" & "(" & selType & ")")

                    Case swSelWELDMENT 'swSelWELDMENT (106) - Weldments 
                        Debug.Print("i = " & i & ", selType = swSelWELDMENT" & "(" & selType & ")")

                    Case swSelSUBWELDFOLDER 'swSelSUBWELDFOLDER (107) - Sub-weldment folder 
                        Debug.Print("i = " & i & ", selType = swSelSUBWELDFOLDER" & "(" & selType & ")")

                    Case swSelEXCLUDEMANIPULATORS 'swSelEXCLUDEMANIPULATORS (111) - Enables you to exclude one or more manipulators 
                        Debug.Print("i = " & i & ", selType = swSelEXCLUDEMANIPULATORS" & "(" & selType & ")")

                    Case swSelREVISIONTABLE 'swSelREVISIONTABLE (113) - Revision table(s) 
                        Debug.Print("i = " & i & ", selType = swSelREVISIONTABLE" & "(" & selType & ")")

                    Case swSelSUBSKETCHINST 'swSelSUBSKETCHINST (114) - Sub-sketch instance 
                        Debug.Print("i = " & i & ", selType = swSelSUBSKETCHINST" & "(" & selType & ")")

                    Case swSelWELDMENTTABLEFEATS 'swSelWELDMENTTABLEFEATS (116) - weldment table feature 
                        Debug.Print("i = " & i & ", selType = swSelWELDMENTTABLEFEATS" & "(" & selType & ")")

                    Case swSelBODYFOLDER 'swSelBODYFOLDER (118) - Body folder 
                        Debug.Print("i = " & i & ", selType = swSelBODYFOLDER" & "(" & selType & ")")

                    Case swSelREVISIONTABLEFEAT 'swSelREVISIONTABLEFEAT (119) - Revision table feature 
                        Debug.Print("i = " & i & ", selType = swSelREVISIONTABLEFEAT" & "(" & selType & ")")

                    Case swSelSUBATOMFOLDER 'swSelSUBATOMFOLDER (121) - Sub-component folder 
                        Debug.Print("i = " & i & ", selType = swSelSUBATOMFOLDER" & "(" & selType & ")")

                    Case swSelWELDBEADS 'swSelWELDBEADS (122) - Weld beads 
                        Debug.Print("i = " & i & ", selType = swSelWELDBEADS" & "(" & selType & ")")

                    Case swSelEMBEDLINKDOC 'swSelEMBEDLINKDOC (123) - Embedded or linked documents 
                        Debug.Print("i = " & i & ", selType = swSelEMBEDLINKDOC" & "(" & selType & ")")

                    Case swSelJOURNAL 'swSelJOURNAL (124) - journal 
                        Debug.Print("i = " & i & ", selType = swSelJOURNAL" & "(" & selType & ")")

                    Case swSelDOCSFOLDER 'swSelDOCSFOLDER (125) - Documents folder 
                        Debug.Print("i = " & i & ", selType = swSelDOCSFOLDER" & "(" & selType & ")")

                    Case swSelCOMMENTSFOLDER 'swSelCOMMENTSFOLDER (126) - Comments folder 
                        Debug.Print("i = " & i & ", selType = swSelCOMMENTSFOLDER" & "(" & selType & ")")

                    Case swSelCOMMENT 'swSelCOMMENT (127) - Comment 
                        Debug.Print("i = " & i & ", selType = swSelCOMMENT" & "(" & selType & ")")

                    Case swSelCAMERAS 'swSelCAMERAS (136) - Cameras 
                        Debug.Print("i = " & i & ", selType = swSelCAMERAS" & "(" & selType & ")")

                    Case swSelMATESUPPLEMENT 'swSelMATESUPPLEMENT (138) - Additional information for a mate 
                        Debug.Print("i = " & i & ", selType = swSelMATESUPPLEMENT" & "(" & selType & ")")

                    Case swSelANNOTATIONVIEW 'swSelANNOTATIONVIEW (139) - Annotation view 
                        Debug.Print("i = " & i & ", selType = swSelANNOTATIONVIEW" & "(" & selType & ")")

                    Case swSelGENERALTABLEFEAT 'swSelGENERALTABLEFEAT (142) - Table Feature 
                        Debug.Print("i = " & i & ", selType = swSelGENERALTABLEFEAT" & "(" & selType & ")")

                    Case swSelSUBSKETCHDEF 'swSelSUBSKETCHDEF (154) - Represents a SubSketch definition
                        Debug.Print("i = " & i & ", selType = swSelSUBSKETCHDEF" & "(" & selType & ")")

                    ' The negative codes -3, -2 and -1 are matched like the others and are
                    ' likewise only logged.
                    Case swSelEVERYTHING 'swSelEVERYTHING (-3) - Everything 
                        Debug.Print("i = " & i & ", selType = swSelEVERYTHING" & "(" & selType & ")")

                    Case swSelLOCATIONS 'swSelLOCATIONS (-2) - Locations 
                        Debug.Print("i = " & i & ", selType = swSelLOCATIONS" & "(" & selType & ")")

                    Case swSelUNSUPPORTED 'swSelUNSUPPORTED (-1) - Unsupported 
                        Debug.Print("i = " & i & ", selType = swSelUNSUPPORTED" & "(" & selType & ")")

                    ' Catches type codes with no named case; the message then shows only the
                    ' numeric code.
                    Case Else
                        Debug.Print("i = " & i & ", selType = " & selType)

                End Select
            Next i
        End If

        ' Local arrays and references are cleared at the end of the view branch. When GetFstView
        ' returned Nothing, none of this runs and nothing is sent out.
        scRatio = Nothing
        p3PntR = Nothing : p3PntS = Nothing : p3PntZ = Nothing

        skView = Nothing
        skNView = Nothing
        selXform = Nothing : skXform = Nothing
        swSelMgr = Nothing
    End If
End Sub

End Module
