' Converts the hatches and block instances of a drawing view's sketch into entities written
' through pDBObj. CreateHatchings reads the sketch hatches first and then the face hatches. For
' each one it writes the colour and layer with PutDbAttr, and only after that calls MakeHatches
' for its face. MakeHatches has CreateEdges write every loop edge into a fresh boundary group and
' pick a seed point. It then asks pDBObj for a patterned fill at that seed, retrying around it on
' failure, or for a solid paint. CreateBlock collects each block instance's lines, arcs, ellipses,
' dimensions and splines, placed at the instance position, into an index array that PutBlock
' writes as one block.
Partial Module MDOutMain

    ''' <summary>
    ''' A face with no loops writes nothing. With hFlag False the boundary group gets a patterned
    ''' fill of type hType, seeded at the point CreateEdges picks. With hFlag True the same group is
    ''' painted solid, which needs no seed.
    ''' </summary>
    Sub MakeHatches(ByVal swFace As SolidWorks.Interop.sldworks.Face2, ByVal hType As Long, ByVal hFlag As Boolean, ByVal viewPos As Object, ByVal viewSR As Double, ByVal baseSR As Double)
        Dim vEntArr As Object = Nothing
        Dim dHatchPt(2) As Double

        If swFace.GetLoopCount() > 0 Then
            vEntArr = pDBObj.NewSubEntGrp()
            If hType > -1 Then
                CreateEdges(swFace, vEntArr, dHatchPt, viewPos, viewSR, baseSR)
            Else
                CreateEdges(swFace, vEntArr, dHatchPt, viewPos, viewSR, baseSR)
            End If
            If hFlag = False Then
                Dim rc As Long
                ' A return of -1 is taken as failure, and each retry moves the seed before calling
                ' putFill again. From a seed of (10, 20) the tries are (10, 20), (9.999, 19.999),
                ' (9.999, 20.001), (10.001, 20.001) and (10.001, 19.999): the first point and then
                ' the corners of a 0.002 square around it. If all five fail, nothing more is
                ' tried.
                rc = pDBObj.putFill(0, hType, dHatchPt, vEntArr)
                If rc = -1 Then
                    dHatchPt(0) = dHatchPt(0) - 0.001
                    dHatchPt(1) = dHatchPt(1) - 0.001
                    rc = pDBObj.putFill(0, hType, dHatchPt, vEntArr)
                End If
                If rc = -1 Then
                    dHatchPt(0) = dHatchPt(0)
                    dHatchPt(1) = dHatchPt(1) + 0.002
                    rc = pDBObj.putFill(0, hType, dHatchPt, vEntArr)
                End If
                If rc = -1 Then
                    dHatchPt(0) = dHatchPt(0) + 0.002
                    dHatchPt(1) = dHatchPt(1)
                    rc = pDBObj.putFill(0, hType, dHatchPt, vEntArr)
                End If
                If rc = -1 Then
                    dHatchPt(0) = dHatchPt(0)
                    dHatchPt(1) = dHatchPt(1) - 0.002
                    rc = pDBObj.putFill(0, hType, dHatchPt, vEntArr)
                End If
            Else
                pDBObj.putPaint(vEntArr)
            End If
            ' The group is emptied and released once per face, so each face gets its own boundary.
            vEntArr.RemoveAll()
            vEntArr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes every edge of every loop of the face as an entity and adds each one to the boundary
    ''' group. dHatchPt is set to a point on the outer loop: the middle of its first edge when that
    ''' is a line, otherwise the edge's start; MakeHatches tries the points around it.
    ''' </summary>
    Sub CreateEdges(ByVal swFace As SolidWorks.Interop.sldworks.Face2, ByVal vEntArr As Object, ByRef dHatchPt() As Double, ByVal viewPos As Object, ByVal viewSR As Double, ByVal baseSR As Double)
        Dim swLoop As SolidWorks.Interop.sldworks.Loop2 = Nothing
        Dim swEdge As SolidWorks.Interop.sldworks.Edge = Nothing
        Dim swCurve As SolidWorks.Interop.sldworks.Curve = Nothing
        Dim swCurvePData As SolidWorks.Interop.sldworks.CurveParamData = Nothing
        Dim vEdges As Object = Nothing
        Dim vParams As Object = Nothing
        Dim edgeXform As Object = Nothing
        Dim cmSp(2) As Double, cmEp(2) As Double, cmCp(2) As Double
        Dim sp As Point3, ep As Point3, cp As Point3
        Dim iType As Integer
        Dim dAxZ As Double
        Dim lEnt As Long
        Dim bSeed As Boolean = False

        ' The first nine values of edgeXform are read as a 3x3 matrix stored by rows. A direction
        ' (a, b, c) maps to a*m(0)+b*m(3)+c*m(6) for sheet x, uses m(1), m(4), m(7) for y and
        ' m(2), m(5), m(8) for z. Only the z column decides an arc's sense.
        edgeXform = GetXFormObj()
        swLoop = swFace.GetFirstLoop()
        While Not IsNothing(swLoop)
            vEdges = swLoop.GetEdges()
            If Not IsNothing(vEdges) Then
                ' Every edge of every loop, outer or inner, lands in the same group passed in by
                ' MakeHatches.
                For i As Long = 0 To UBound(vEdges)
                    swEdge = vEdges(i)
                    swCurve = swEdge.GetCurve
                    swCurvePData = swEdge.GetCurveParams3
                    ' Start and end are those of the curve, so arcs and ellipses run from start to
                    ' end in the curve's own direction whatever the edge's sense.
                    GetSPEP2(swCurvePData, viewSR, baseSR, cmSp, cmEp)
                    sp.x = cmSp(0) : sp.y = cmSp(1)
                    ep.x = cmEp(0) : ep.y = cmEp(1)
                    iType = GetCurveType2(swCurvePData.CurveType, swCurve)
                    ' Curve types other than the four below leave lEnt at -1, and that value still
                    ' goes to AddBlockArray.
                    lEnt = -1
                    Select Case iType
                        Case 3001   'line
                            lEnt = PutLineAn(sp.x, sp.y, ep.x, ep.y, viewSR)
                        Case 3002   'circle: centre 0-2, axis 3-5, radius 6
                            vParams = swCurve.CircleParams
                            GetCP(vParams, viewSR, baseSR, cmCp)
                            cp.x = cmCp(0) : cp.y = cmCp(1)
                            ' The curve turns counter-clockwise about its axis, so it runs
                            ' counter-clockwise on the sheet when the turned axis points out of it.
                            dAxZ = vParams(3) * edgeXform(2) + vParams(4) * edgeXform(5) + vParams(5) * edgeXform(8)
                            ' The radius is scaled by 1000, so 0.025 becomes 25. A turned axis of
                            ' (0, 0, 1) gives dAxZ = 1 and a counter-clockwise arc, while (0, 0,
                            ' -1) gives a clockwise one.
                            lEnt = PutArcAn(sp, ep, cp, vParams(6) * 1000, dAxZ > 0, viewSR)
                        Case 3003   'ellipse: centre 0-2, major radius 3, major axis 4-6, minor radius 7, minor axis 8-10
                            vParams = swCurve.GetEllipseParams
                            GetCP(vParams, viewSR, baseSR, cmCp)
                            cp.x = cmCp(0) : cp.y = cmCp(1)
                            Dim dMx As Double, dMy As Double
                            ' dMx and dMy are the major axis turned onto the sheet, and Atan2
                            ' gives its angle, converted to degrees. An axis turning to (0, 1)
                            ' gives 90, and one turning to (-1, 0) gives 180.
                            dMx = vParams(4) * edgeXform(0) + vParams(5) * edgeXform(3) + vParams(6) * edgeXform(6)
                            dMy = vParams(4) * edgeXform(1) + vParams(5) * edgeXform(4) + vParams(6) * edgeXform(7)
                            ' The ellipse's normal is major axis x minor axis.
                            dAxZ = (vParams(5) * vParams(10) - vParams(6) * vParams(9)) * edgeXform(2) +
                                   (vParams(6) * vParams(8) - vParams(4) * vParams(10)) * edgeXform(5) +
                                   (vParams(4) * vParams(9) - vParams(5) * vParams(8)) * edgeXform(8)
                            ' Both radii are scaled by 1000 like the circle's, and dAxZ > 0 marks
                            ' the ellipse as running counter-clockwise on the sheet.
                            lEnt = PutEllipsesAn(sp, ep, cp, vParams(3) * 1000, vParams(7) * 1000,
                                                 Math.Atan2(dMy, dMx) * 180 / Math.PI, dAxZ > 0, viewSR)
                        Case 3005   'B-curve
                            Dim iDim As Integer, numCPnt As Integer, numKnots As Integer
                            Dim knArry() As Double = Nothing, pntArry() As Double = Nothing, dwArry() As Double = Nothing
                            Dim backSpline As Integer
                            vParams = swCurve.GetBCurveParams(False)
                            ' Scale 1 keeps the control points at the same scale as the ends
                            ' from GetSPEP2 and the centres from GetCP.
                            GetNurbs(vParams, 1, baseSR, iDim, numCPnt, numKnots, knArry, pntArry, dwArry)
                            ' 7 is a closed spline and 6 an open one, as IsCloseSpline returns.
                            If (Math.Round(sp.x, 8) = Math.Round(ep.x, 8)) And (Math.Round(sp.y, 8) = Math.Round(ep.y, 8)) Then
                                ' The ends are compared after rounding to 8 places, so ends closer
                                ' than about 5e-9 count as meeting. For example, sp =
                                ' (12.000000001, 3) and ep = (12, 3) give 7.
                                backSpline = 7
                            Else
                                backSpline = 6
                            End If
                            ' With four values per control point the weights in dwArry are passed;
                            ' otherwise 0 goes in their place.
                            If iDim = 4 Then
                                lEnt = pDBObj.putNurbs(backSpline, iDim, numKnots, knArry, numCPnt, pntArry, dwArry, 0, 0, 0, 0, 0, 0, 0)
                            Else
                                lEnt = pDBObj.putNurbs(backSpline, iDim, numKnots, knArry, numCPnt, pntArry, 0, 0, 0, 0, 0, 0, 0, 0)
                            End If
                    End Select
                    AddBlockArray(vEntArr, lEnt)

                    ' Only the first edge met on an outer loop sets the seed, and bSeed stops
                    ' later edges from moving it. If no outer loop has an edge, dHatchPt stays as
                    ' MakeHatches passed it.
                    If bSeed = False And swLoop.IsOuter() Then
                        If iType = 3001 Then
                            ' A line from (0, 0) to (10, 4) gives a seed of (5, 2). For arcs,
                            ' ellipses and splines the start point is used as it stands.
                            dHatchPt(0) = (sp.x + ep.x) / 2
                            dHatchPt(1) = (sp.y + ep.y) / 2
                        Else
                            dHatchPt(0) = sp.x
                            dHatchPt(1) = sp.y
                        End If
                        bSeed = True
                    End If
                    swCurvePData = Nothing
                    swCurve = Nothing
                    swEdge = Nothing
                Next
                vEdges = Nothing
            End If
            ' GetNext returns Nothing after the last loop, which ends the walk.
            swLoop = swLoop.GetNext()
        End While
        vParams = Nothing
        edgeXform = Nothing
    End Sub

    ''' <summary>
    ''' A pattern that GetHatchType maps to -1 is passed to MakeHatches as pattern 0. An empty layer
    ''' name gives a layer ID of -1; otherwise the ID comes from the named layer in the layer
    ''' manager.
    ''' </summary>
    Sub CreateHatchings(ByVal viewPos As Object, viewSR As Double, baseSR As Double)
        Dim lyrMgr As SolidWorks.Interop.sldworks.LayerMgr = Nothing
        Dim lyr As SolidWorks.Interop.sldworks.Layer = Nothing
        Dim swSketch As SolidWorks.Interop.sldworks.Sketch = Nothing
        Dim swSkHatch As SolidWorks.Interop.sldworks.SketchHatch = Nothing
        Dim vSKHatches As Object = Nothing
        Dim swFace As SolidWorks.Interop.sldworks.Face2 = Nothing
        Dim vFaceHatches As Object = Nothing
        Dim swFaceHatch As SolidWorks.Interop.sldworks.FaceHatch = Nothing

        lyrMgr = GetLayerMgrObj()
        swSketch = GetSketchObj()
        If IsNothing(swSketch) = False Then
            vSKHatches = swSketch.GetSketchHatches()
            If IsNothing(vSKHatches) = False Then
                For i As Long = 0 To UBound(vSKHatches)
                    swSkHatch = vSKHatches(i)
                    Dim hType As Long = GetHatchType(swSkHatch.Pattern)
                    Dim hFlag As Boolean = swSkHatch.SolidFill
                    Dim ent As EntAttr
                    ent.color = swSkHatch.Color
                    ent.lineType = 0
                    ent.lineStyleIndex = 0
                    ent.lineWidth = 1
                    If swSkHatch.Layer <> "" Then
                        lyr = lyrMgr.GetLayer(swSkHatch.Layer)
                        ent.layerID = lyr.GetID
                    Else
                        ent.layerID = -1
                    End If
                    ' Sketch hatches keep their own LayerOverride, while face hatches below always
                    ' use 0.
                    ent.layerOverride = swSkHatch.LayerOverride
                    swFace = swSkHatch.GetFace()
                    ' A hatch with no face writes neither attributes nor entities, so PutDbAttr is
                    ' only called when a fill will follow.
                    If IsNothing(swFace) = False Then
                        Call PutDbAttr(ent)
                        If hType > -1 Then
                            Call MakeHatches(swFace, hType, hFlag, viewPos, viewSR, baseSR)
                        Else
                            Call MakeHatches(swFace, 0, hFlag, viewPos, viewSR, baseSR)
                        End If
                        swFace = Nothing
                    End If
                    swSkHatch = Nothing
                Next
            End If
            swSketch = Nothing
        End If
        ' Face hatches are fetched only when GetFaceHatchCnt reports at least one.
        If GetFaceHatchCnt() > 0 Then
            vFaceHatches = GetFaceHatchObj()
            If IsNothing(vFaceHatches) = False Then
                For i As Long = 0 To UBound(vFaceHatches)
                    swFaceHatch = vFaceHatches(i)
                    Dim hType As Long = GetHatchType(swFaceHatch.Pattern)
                    Dim hFlag As Boolean = swFaceHatch.SolidFill
                    Dim ent As EntAttr
                    ent.color = swFaceHatch.Color
                    ent.lineType = 0
                    ent.lineStyleIndex = 0
                    ent.lineWidth = 1
                    If swFaceHatch.Layer <> "" Then
                        lyr = lyrMgr.GetLayer(swFaceHatch.Layer)
                        ent.layerID = lyr.GetID
                    Else
                        ent.layerID = -1
                    End If
                    ent.layerOverride = 0
                    swFace = swFaceHatch.Face
                    If IsNothing(swFace) = False Then
                        Call PutDbAttr(ent)
                        If hType > -1 Then
                            Call MakeHatches(swFace, hType, hFlag, viewPos, viewSR, baseSR)
                        Else
                            Call MakeHatches(swFace, 0, hFlag, viewPos, viewSR, baseSR)
                        End If
                        swFace = Nothing
                    End If
                    swSkHatch = Nothing
                Next
                swSketch = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each instance gets a fresh index array, filled with the definition's entities placed at the
    ''' instance's insertion point. The array is then written by PutBlock under the instance's name.
    ''' </summary>
    Sub CreateBlock(ByVal viewPos As Object, viewScaleRatio As Double)
        Dim swSketch As SolidWorks.Interop.sldworks.Sketch = Nothing
        Dim swBlkInst As SolidWorks.Interop.sldworks.SketchBlockInstance = Nothing
        Dim swBlkDef As SolidWorks.Interop.sldworks.SketchBlockDefinition = Nothing
        Dim blkInstCnt As Long = 0
        Dim blkDefArray As Long = 0
        Dim vBlkInsts As Object = Nothing
        Dim vBlkEnts As Object = Nothing
        Dim swMathPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim dPoint(2) As Double

        swSketch = GetSketchObj()
        If IsNothing(swSketch) = False Then
            blkInstCnt = swSketch.GetSketchBlockInstanceCount
            If blkInstCnt > 0 Then
                vBlkInsts = swSketch.GetSketchBlockInstances
                If IsNothing(vBlkInsts) = False Then
                    ' The loop count comes from GetSketchBlockInstanceCount, not from the bounds
                    ' of vBlkInsts.
                    For b As Long = 0 To (blkInstCnt - 1)
                        swBlkInst = vBlkInsts(b)
                        swBlkDef = swBlkInst.Definition
                        vBlkEnts = pDBObj.NewIndexArray
                        swMathPoint = swBlkInst.InstancePosition
                        ' The instance position is scaled by 1000 and shifted by viewPos. An
                        ' instance at (0.05, 0.02) in a view at (100, 200) gives an insertion
                        ' point of (150, 220).
                        dPoint(0) = swMathPoint.ArrayData(0) * 1000 + viewPos(0)
                        dPoint(1) = swMathPoint.ArrayData(1) * 1000 + viewPos(1)
                        If IsNothing(swBlkDef) = False Then
                            ' Each entity kind is written only when the definition reports at
                            ' least one of it, and all of them go into the same vBlkEnts.
                            If swBlkDef.GetLineCount > 0 Then
                                Call CreateBlkLines(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            If swBlkDef.GetArcCount > 0 Then
                                Call CreateBlkArcs(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            If swBlkDef.GetEllipseCount > 0 Then
                                Call CreateBlkEllipses(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            swBlkDef.GetNoteCount()
                            Dim dimCnt As Long = swBlkDef.GetDisplayDimensionCount
                            If dimCnt > 0 Then
                                Call PutBlkDimensions(swBlkDef, dPoint, viewScaleRatio, viewScaleRatio, vBlkEnts)
                            End If
                            Dim numOfSpline As Integer
                            Dim pnlTop As Long
                            numOfSpline = swBlkDef.GetSplineCount(pnlTop)
                            If numOfSpline > 0 Then
                                Call CreateBlkSplines(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            numOfSpline = swBlkDef.GetSplineInterpolateCount(pnlTop)
                            numOfSpline = swBlkDef.GetSplineParamsCount(pnlTop)
                            swBlkDef.GetParabolaCount()
                            swBlkDef.GetInstanceCount()
                            swBlkDef.GetUserPointsCount()
                        End If
                        ' PutBlock runs even when the instance has no definition, in which case
                        ' vBlkEnts is still empty.
                        Call PutBlock(vBlkEnts, swBlkInst.Name, dPoint, -1)
                        ' The array is emptied and released once per instance, so no entities
                        ' carry over to the next block.
                        vBlkEnts.RemoveAll
                        vBlkEnts = Nothing
                        swBlkDef = Nothing
                        swBlkInst = Nothing
                    Next
                    vBlkInsts = Nothing
                End If
            End If
            swSketch = Nothing
        End If
    End Sub

End Module
