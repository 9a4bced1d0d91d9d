Partial Module MDOutMain

    ''' <summary>
    ''' Builds a boundary group from the face loops and writes it as a pattern fill or, when hFlag
    ''' is set, as solid paint. A face with no loops writes nothing.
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
                ' A return of -1 is treated as a failed fill. Up to four more seed points are
                ' tried, each moved from the previous one. Starting at (x, y), the tries go to
                ' (x-0.001, y-0.001), (x-0.001, y+0.001), (x+0.001, y+0.001) and (x+0.001,
                ' y-0.001), the corners of a 0.002 square around the first point. If every try
                ' fails, no fill is written and no error is raised.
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
                Dim rc As Long
                ' Solid fill takes only the boundary group, so the seed point is not used here.
                rc = pDBObj.putPaint(vEntArr)
            End If
            ' The boundary group is cleared and released whether the fill worked or not.
            vEntArr.RemoveAll()
            vEntArr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sketch hatches are written first, then face hatches. Each hatch sets the database attributes
    ''' before its boundary and fill are created.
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
                ' The loop runs from 0 to UBound, so it covers every element of the returned
                ' array.
                For i As Long = 0 To UBound(vSKHatches) + 1 - 1
                    swSkHatch = vSKHatches(i)
                    ' GetHatchType returning -1 sends pattern 0 to MakeHatches instead.
                    Dim hType As Long = GetHatchType(swSkHatch.Pattern)
                    Dim hFlag As Boolean = swSkHatch.SolidFill
                    Dim ent As EntAttr
                    ent.color = swSkHatch.Color
                    ent.lineType = 0
                    ent.lineStyleIndex = 0
                    ent.lineWidth = 1
                    ' An empty layer name maps to layerID -1 and does not look up a layer.
                    If swSkHatch.Layer <> "" Then
                        lyr = lyrMgr.GetLayer(swSkHatch.Layer)
                        ent.layerID = lyr.GetID
                    Else
                        ent.layerID = -1
                    End If
                    ent.layerOverride = swSkHatch.LayerOverride
                    swFace = swSkHatch.GetFace()
                    If IsNothing(swFace) = False Then
                        ' Attributes are set only when the hatch has a face, so hatches without a
                        ' face change nothing.
                        Call PutDbAttr(ent)
                        If hType > -1 Then
                            Call MakeHatches(swFace, hType, hFlag, viewPos, viewSR, viewSR)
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
        If GetFaceHatchCnt() > 0 Then
            vFaceHatches = GetFaceHatchObj()
            If IsNothing(vFaceHatches) = False Then
                For i As Long = 0 To UBound(vFaceHatches) + 1 - 1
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
                    ' Face hatches always write a layer override of 0.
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
    ''' Rebuilds each sketch block instance from its definition's geometry at the instance position,
    ''' then writes it as a block.
    ''' </summary>
    Sub CreateBlock(ByVal viewPos As Object, viewScaleRatio As Double)
        Dim swSketch As SolidWorks.Interop.sldworks.Sketch = Nothing
        Dim swBlkInst As SolidWorks.Interop.sldworks.SketchBlockInstance = Nothing
        Dim swBlkDef As SolidWorks.Interop.sldworks.SketchBlockDefinition = Nothing
        Dim blkInstArray As Long = 0
        Dim blkDefArray As Long = 0
        Dim vBlkInsts As Object = Nothing
        Dim vBlkEnts As Object = Nothing
        Dim swMathPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim dPoint(2) As Double

        swSketch = GetSketchObj()
        If IsNothing(swSketch) = False Then
            blkInstArray = swSketch.GetSketchBlockInstanceCount
            If blkInstArray > 0 Then
                vBlkInsts = swSketch.GetSketchBlockInstances
                If IsNothing(vBlkInsts) = False Then
                    ' The loop count comes from GetSketchBlockInstanceCount, so the returned array
                    ' must hold at least that many instances.
                    For b As Long = 0 To (blkInstArray - 1)
                        swBlkInst = vBlkInsts(b)
                        swBlkDef = swBlkInst.Definition
                        vBlkEnts = pDBObj.NewIndexArray
                        swMathPoint = swBlkInst.InstancePosition
                        ' The API gives positions in metres, and these are scaled to millimetres
                        ' and moved by the view origin. For example, 0.025 m with viewPos(0) = 100
                        ' gives 125. dPoint(2) is never assigned, so it stays 0.
                        dPoint(0) = swMathPoint.ArrayData(0) * 1000 + viewPos(0)
                        dPoint(1) = swMathPoint.ArrayData(1) * 1000 + viewPos(1)
                        If IsNothing(swBlkDef) = False Then
                            If swBlkDef.GetLineCount > 0 Then
                                Call CreateBlkLines(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            If swBlkDef.GetArcCount > 0 Then
                                Call CreateBlkArcs(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            If swBlkDef.GetEllipseCount > 0 Then
                                Call CreateBlkEllipses(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            Dim noteCnt As Long = swBlkDef.GetNoteCount
                            Dim dimCnt As Long = swBlkDef.GetDisplayDimensionCount
                            If dimCnt > 0 Then
                                Call PutBlkDimensions(swBlkDef, dPoint, viewScaleRatio, viewScaleRatio, vBlkEnts)
                            End If
                            Dim numOfSpline As Integer
                            Dim pnlTop As Long
                            Dim parabolaCnt As Long
                            Dim instCnt As Long
                            Dim uPointCnt As Long
                            numOfSpline = swBlkDef.GetSplineCount(pnlTop)
                            If numOfSpline > 0 Then
                                Call CreateBlkSplines(swBlkDef, dPoint, viewScaleRatio, vBlkEnts)
                            End If
                            numOfSpline = swBlkDef.GetSplineInterpolateCount(pnlTop)
                            numOfSpline = swBlkDef.GetSplineParamsCount(pnlTop)
                            parabolaCnt = swBlkDef.GetParabolaCount()
                            instCnt = swBlkDef.GetInstanceCount()
                            uPointCnt = swBlkDef.GetUserPointsCount()
                        End If
                        ' A block is written even when the definition is Nothing, in which case
                        ' the index array is empty.
                        Call PutBlock(vBlkEnts, swBlkInst.Name, dPoint, -1)
                        ' The index array is cleared each time so entities do not carry over to
                        ' the next instance.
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
