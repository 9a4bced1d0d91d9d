' Converts each drawing view, starting from the one passed in, into entities in the target
' document reached through pDBObj. The view transform gives an offset and a scale. Each view's
' flat polyline-and-curve array is decoded entity by entity into lines, arcs, ellipses, splines
' and NURBS, followed by annotations, detail circles and break lines. When gupMode is 1, the
' numbers of the entities written are collected into an index array that becomes a block named
' after the view. With cupMode 1 as well, that block is moved onto the first position of the
' entities already tagged with the view name and copied to the others. Views are visited in
' GetNextView order until none is left.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Module MDOutMain

    ''' <summary>
    ''' Walks the view chain starting at swLView. mp is added to each view's translation, and
    ''' baseScaleRatio divides both the translation and the scale. pDocObj is used only to call
    ''' OpToDefault after the selection and copy/move commands.
    ''' </summary>
    Sub OutPutDrawData(ByVal addMode As Long, ByVal gupMode As Integer, ByVal cupMode As Integer, ByVal baseScaleRatio As Double, ByRef mp() As Double, ByVal swLView As View, ByVal pDocObj As Object)
        Dim swModel As ModelDoc2
        Dim swCurve As Curve
        Dim modelType As Integer
        ' Holds the view transform; entries 0 and 1 are rewritten in place into document
        ' coordinates, and the whole array is then handed to every Put and Create helper.
        Dim vecXform As Object = Nothing
        Dim viewScale As Double
        Dim sLayerName As String

        Dim ret As Boolean
        Dim retInt As Integer
        Dim retLong As Long
        Dim retLong2 As Long
        Dim retStr As String

        Dim addflgArry As Object

        Dim myScale As Double
        Dim retDble As Double

        Dim PolyEntCount As Long
        Dim arrayCount As Long
        Dim i As Long
        Dim j As Long
        Dim eType As Integer
        Dim sPnt As Point3
        Dim ePnt As Point3
        Dim mPnt As Point3
        Dim radius As Double
        Dim lType As Long

        Dim edObj As Object = Nothing
        Dim retBlkenum As Long

        ' Scratch point: GetBlockPos fills it for each old entity, and it is later reused as the
        ' new block's insertion point.
        Dim blkCoord() As Double

        Dim selCount As Long
        ' Flat x,y pairs of the old entity positions, two values per selected entity.
        Dim selEntList() As Double

        ' Every path that moves to another view must call GetNextView first, because Continue
        ' While re-enters with whatever swLView holds; a view of Nothing ends the Sub.
        While IsNothing(swLView) = False
            SetCurrentViewObj(swLView)
            vecXform = swLView.GetXform()
            ' A zero scale entry falls back to 1, so myScale and retDble are never zero.
            If CDbl(vecXform(2)) = 0 Then
                viewScale = 1
            Else
                viewScale = vecXform(2)
            End If
            myScale = viewScale
            'set view translate
            vecXform(0) = CDbl(vecXform(0)) * 1000 / baseScaleRatio + mp(0)
            ' Both translation entries are multiplied by 1000, divided by baseScaleRatio and
            ' shifted by mp. For example, 0.1 with baseScaleRatio 2 and mp(0) 50 gives
            ' 0.1*1000/2+50 = 100.
            vecXform(1) = CDbl(vecXform(1)) * 1000 / baseScaleRatio + mp(1)

            'set Attr flag not same
            antDbAttrOld.color = -9999
            antDbAttrOld.lineStyleIndex = -9999
            antDbAttrOld.lineWidth = -9999
            antDbLayerOld = ""
            polyDbAttrOld.layerID = -9999
            polyDbAttrOld.lineColor = -9999
            polyDbAttrOld.lineFont = -9999
            polyDbAttrOld.lineStyle = -9999
            polyDbAttrOld.lineWeight = -9999.9999
            pDbAttrOld.color = -9999
            pDbAttrOld.layerID = -9999
            pDbAttrOld.lineStyleIndex = -9999
            pDbAttrOld.lineWidth = -9999

            ' Hidden views give no geometry, except that a section view still gets its section
            ' line. myScale here is still the undivided view scale, because the division by
            ' baseScaleRatio happens further down.
            If swLView.GetVisible() = False Then
                If swLView.Type = swViewType_e.swDrawingSectionView Then
                    Call PutSectionLine(vecXform, myScale, baseScaleRatio)
                End If
                swLView = swLView.GetNextView()
                If IsNothing(swLView) Then
                    Exit Sub
                Else
                    Continue While
                End If
            End If

            ' When the module-level edgMode is 1, tangent edges are switched off before any
            ' geometry is collected from the view.
            If edgMode = 1 Then swLView.SetDisplayTangentEdges2(0)
            ' These calls receive only the transform and scales, not addflgArry. They also run
            ' before the cupMode check below, so they execute even for a view that check later
            ' skips.
            Call CreateLines(vecXform, baseScaleRatio)
            Call CreateArcs(vecXform, baseScaleRatio)
            Call CreateEllipses(vecXform, baseScaleRatio)
            Call CreateSplines(vecXform, baseScaleRatio)

            ' retDble keeps the undivided scale for CreateAnnotations. With viewScale 0.5 and
            ' baseScaleRatio 2, retDble stays 0.5 while myScale becomes 0.25.
            retDble = myScale
            Call PutSectionLine(vecXform, myScale, baseScaleRatio)
            Call CreateHatchings(vecXform, myScale, baseScaleRatio)

            Dim dispMode As Long
            Dim uId As Boolean
            Dim hlrDis As Boolean
            Dim shadeEdgeFlag As Boolean
            ' The current display settings are read so SetDisplayMode3 can reapply them with the
            ' parent-display flag forced off. uId keeps the original flag so it can be restored
            ' after the polyline data has been read.
            dispMode = swLView.GetDisplayMode2
            uId = swLView.GetUseParentDisplayMode
            shadeEdgeFlag = swLView.GetDisplayEdgesInShadedMode()
            hlrDis = swLView.GetFacettedHlrDisplay
            swLView.SetDisplayMode3(False, dispMode, hlrDis, shadeEdgeFlag)

            ' From here on, myScale is the factor passed to the Put*SC helpers and to GetNurbs3
            ' and IsCloseSpline.
            myScale = viewScale / baseScaleRatio

            Dim viewName As String
            viewName = swLView.GetName2

            Call updateMsg(viewName)
            ' addflgArry stays Nothing unless gupMode is 1, and Nothing is then what every helper
            ' below receives.
            addflgArry = Nothing
            '<summary>
            'Test of View
            '</summary>
            If gupMode = 1 Then
                ' With cupMode 1, the view is processed only if the target already holds entities
                ' whose 3DView property equals this view's name. A failed filter, a failed
                ' SelectAll or an empty selection skips the view entirely.
                If cupMode = 1 Then
                    selCount = 0
                    ret = pDBObj.SetSFilterProp("3DView", viewName)
                    If ret Then
                        ret = pDBObj.SelectAll(0)
                        If ret Then
                            selCount = pDBObj.GetSelCount
                        End If
                    End If
                    If Not ret Or selCount = 0 Then
                        swLView = swLView.GetNextView()
                        If IsNothing(swLView) = False Then
                            Continue While
                        Else
                            Exit Sub
                        End If
                    End If
                End If
                ' Collects the entity numbers written for this view; it later becomes the block's
                ' contents.
                addflgArry = pDBObj.NewIndexArray()
            End If

            sLayerName = LCase(swLView.GetReferencedModelName)
            swModel = swLView.ReferencedDocument

            If IsNothing(swModel) = False Then
                modelType = swModel.GetType()
            Else
                modelType = 0
            End If
            ' Only part or assembly references are decoded. For any other type, including a
            ' missing referenced document (modelType 0), geometry is skipped, but annotations and
            ' block handling below still run.
            If modelType = swDocumentTypes_e.swDocPART Or modelType = swDocumentTypes_e.swDocASSEMBLY Then
                swLView.SetDisplayMode3(False, dispMode, hlrDis, shadeEdgeFlag)

                edObj = Nothing

                Dim polyCount As Integer
                Dim lineCount As Integer

                ' Number of entities in the flat array that GetPolyLinesAndCurves returns. A view
                ' with none is skipped entirely, so it also gets no annotations, detail circle,
                ' break line or block.
                polyCount = swLView.GetPolyLinesAndCurvesCount(1, lineCount)
                If polyCount < 1 Then
                    swLView = swLView.GetNextView()
                    If IsNothing(swLView) = False Then
                        Continue While
                    Else
                        Exit Sub
                    End If
                End If
                PolyEntCount = polyCount
                edObj = swLView.GetPolyLinesAndCurves(1)
                ' Progress-bar counters; updatePB is called once per decoded entity.
                pbMaxEnt = PolyEntCount
                pbNumEnt = 0

                ' The parent-display flag is restored as soon as the array has been fetched; the
                ' decoding below only reads edObj.
                swLView.SetDisplayMode3(uId, dispMode, hlrDis, shadeEdgeFlag)

                If IsNothing(edObj) = False Then
                    arrayCount = 0
                    ' edObj is read as one flat array through the cursor arrayCount. Each entity
                    ' begins with a type code, followed by type-specific values, attributes, lType
                    ' and a list of lType points of three values each. Every Get helper reads at
                    ' arrayCount, and each later read relies on arrayCount having moved past what
                    ' was taken.
                    For i = 0 To PolyEntCount - 1
                        eType = edObj(arrayCount)
                        arrayCount = arrayCount + 1
                        ' Reset to -1 per entity, so a type code matched by no Case adds nothing
                        ' to the block.
                        retBlkenum = -1
                        Select Case eType
                            Case 0  'line
                                retLong = GetLongValue(edObj, arrayCount)
                                Dim polyAttr As PolyEntAttr
                                polyAttr = GetPolyEntAttr(edObj, arrayCount)
                                lType = GetLongValue(edObj, arrayCount)
                                PutPolyDbAttr(polyAttr)
                                ' lType is used as the count of points that follow. When it is 2,
                                ' the two points are read directly and written as one line.
                                If lType = 2 Then
                                    sPnt = GetPolyPoints(edObj, arrayCount)
                                    ePnt = GetPolyPoints(edObj, arrayCount)
                                    retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                Else
                                    ' IsStraight classifies the point list. A result of -1 is
                                    ' drawn as a curve; 0 and any other value become a single line
                                    ' between end points chosen by getMinMax2 or getMinMax3,
                                    ' followed by an explicit skip of lType*3 values.
                                    retLong = IsStraight(edObj, arrayCount, lType)
                                    If retLong = -1 Then
                                        ' In a detail view, a curved point list is first tried as
                                        ' the detail circle against the base view. It falls back
                                        ' to a spline when there is no base view or the radius
                                        ' found is not positive.
                                        If swLView.Type = swViewType_e.swDrawingDetailView Then
                                            Dim baseView As View
                                            baseView = swLView.GetBaseView()
                                            If IsNothing(baseView) = False Then
                                                radius = GetDetailCircleData(edObj, arrayCount, lType, mPnt, sPnt, ePnt, baseView)
                                                If radius > 0 Then
                                                    Dim uv As Double
                                                    Dim uv2 As Boolean
                                                    uv = GetClockWise(mPnt, edObj, arrayCount)
                                                    ' The sign from GetClockWise sets the direction: a
                                                    ' negative value gives False, and zero or positive
                                                    ' gives True.
                                                    uv2 = IIf(uv < 0, False, True)
                                                    retBlkenum = PutArcSC(sPnt, ePnt, mPnt, radius, uv2, vecXform, myScale)
                                                    ' The arc route skips the point list here, whereas
                                                    ' no skip follows PutPolySplinesSC, which is given
                                                    ' arrayCount and lType itself.
                                                    arrayCount = arrayCount + (lType * 3)
                                                Else
                                                    retBlkenum = PutPolySplinesSC(vecXform, edObj, arrayCount, lType, addflgArry, myScale)
                                                End If
                                            Else
                                                retBlkenum = PutPolySplinesSC(vecXform, edObj, arrayCount, lType, addflgArry, myScale)
                                            End If
                                        Else
                                            retBlkenum = PutPolySplinesSC(vecXform, edObj, arrayCount, lType, addflgArry, myScale)
                                        End If
                                    ElseIf retLong = 0 Then
                                        Call getMinMax2(edObj, arrayCount, lType, sPnt, ePnt)
                                        arrayCount = arrayCount + (lType * 3)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    Else
                                        Call getMinMax3(edObj, arrayCount, lType, sPnt, ePnt)
                                        arrayCount = arrayCount + (lType * 3)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    End If
                                End If
                            Case 1  'arc
                                Dim dbl1(0 To 2) As Double
                                Dim dbl2(0 To 2) As Double
                                Dim dbl3(0 To 2) As Double
                                Dim dbl4 As Point3
                                Dim polyAttr As PolyEntAttr

                                retLong = GetLongValue(edObj, arrayCount)

                                'mpnt  center
                                mPnt = GetPolyPoints(edObj, arrayCount)
                                'spt
                                sPnt = GetPolyPoints(edObj, arrayCount)
                                ePnt = GetPolyPoints(edObj, arrayCount)
                                dbl4 = GetPolyPoints(edObj, arrayCount)
                                polyAttr = GetPolyEntAttr(edObj, arrayCount)
                                lType = GetLongValue(edObj, arrayCount)
                                PutPolyDbAttr(polyAttr)

                                ' A zero fourth point, compared after rounding to 8 places to
                                ' absorb floating noise, lets the arc be built straight from the
                                ' center and start point. The radius is their planar distance:
                                ' center (0,0) and start (3,4) give 5.
                                If Math.Round(dbl4.x, 8) = 0 And Math.Round(dbl4.y, 8) = 0 Then
                                    Dim wRadius As Double
                                    Dim rotDir As Double
                                    Dim uv As Boolean
                                    wRadius = Math.Sqrt((sPnt.x - mPnt.x) ^ 2 + (sPnt.y - mPnt.y) ^ 2)
                                    rotDir = GetClockWise(mPnt, edObj, arrayCount)
                                    uv = IIf(rotDir < 0, False, True)
                                    retBlkenum = PutArcSC(sPnt, ePnt, mPnt, wRadius, uv, vecXform, myScale)
                                    arrayCount = arrayCount + (lType * 3)
                                Else
                                    ' Otherwise the arc is rebuilt from its point list. Two points
                                    ' give a line, a curved list is fitted with GetArcData, and a
                                    ' spline is used if no positive radius results.
                                    If lType = 2 Then
                                        sPnt = GetPolyPoints(edObj, arrayCount)
                                        ePnt = GetPolyPoints(edObj, arrayCount)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    Else
                                        retLong = IsStraight(edObj, arrayCount, lType)
                                        If retLong = -1 Then
                                            radius = GetArcData(edObj, arrayCount, lType, mPnt, sPnt, ePnt)
                                            If radius > 0 Then
                                                Dim rotDir As Double
                                                Dim uv As Boolean
                                                rotDir = GetClockWise(mPnt, edObj, arrayCount)
                                                uv = IIf(rotDir < 0, False, True)
                                                retBlkenum = PutArcSC(sPnt, ePnt, mPnt, radius, uv, vecXform, myScale)
                                                arrayCount = arrayCount + (lType * 3)
                                            Else
                                                retBlkenum = PutPolySplinesSC(vecXform, edObj, arrayCount, lType, addflgArry, myScale)
                                            End If
                                        ElseIf retLong = 0 Then
                                            Call getMinMax2(edObj, arrayCount, lType, sPnt, ePnt)
                                            arrayCount = arrayCount + (lType * 3)
                                            retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                        Else
                                            Call getMinMax3(edObj, arrayCount, lType, sPnt, ePnt)
                                            arrayCount = arrayCount + (lType * 3)
                                            retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                        End If
                                    End If
                                End If
                            Case 2  'ellipse
                                Dim startAngle As Double
                                Dim endAngle As Double
                                Dim minorRad As Double
                                Dim dbl3 As Point3
                                Dim dbl4 As Point3
                                Dim rotDir As Double
                                Dim uv As Boolean
                                Dim polyAttr As PolyEntAttr

                                retLong = GetLongValue(edObj, arrayCount)

                                mPnt = GetPolyPoints(edObj, arrayCount)
                                dbl3 = GetPolyPoints(edObj, arrayCount)
                                dbl4 = GetPolyPoints(edObj, arrayCount)
                                ' Both radii are multiplied by 1000 here, while the points are
                                ' passed on to PutEllipsesSC unscaled.
                                radius = GetDoubleValue(edObj, arrayCount) * 1000.0#
                                minorRad = GetDoubleValue(edObj, arrayCount) * 1000.0#
                                sPnt = GetPolyPoints(edObj, arrayCount)
                                ePnt = GetPolyPoints(edObj, arrayCount)
                                polyAttr = GetPolyEntAttr(edObj, arrayCount)
                                lType = GetLongValue(edObj, arrayCount)
                                PutPolyDbAttr(polyAttr)

                                Dim dblMajor(0 To 2) As Double
                                Dim dblMinor(0 To 2) As Double
                                Dim dblCenter(0 To 2) As Double

                                dblMajor(0) = mPnt.x
                                dblMajor(1) = mPnt.y
                                dblMinor(0) = sPnt.x
                                dblMinor(1) = sPnt.y
                                dblCenter(0) = ePnt.x
                                dblCenter(1) = ePnt.y

                                ' The direction is taken before the angle test below, which may
                                ' override it.
                                rotDir = GetClockWise(mPnt, edObj, arrayCount)
                                ' Angles are in degrees, taken from the two direction vectors. For
                                ' example, dbl3 (0,1000) gives 90 and dbl4 (1000,0) gives 0.
                                startAngle = Math.Atan2(dbl3.y, dbl3.x) * 180 / Math.PI
                                endAngle = Math.Atan2(dbl4.y, dbl4.x) * 180 / Math.PI
                                uv = IIf(rotDir < 0, False, True)
                                ' And binds tighter than Or, so this holds when one of dbl3 and
                                ' dbl4 lies on the x axis and the other on the y axis, each of
                                ' length 1000 after rounding. Only then is a true ellipse written;
                                ' every other case goes through the point list.
                                If Math.Round(dbl3.x, 8) = 0 And Math.Round(Math.Abs(dbl3.y), 8) = 1000 And Math.Round(Math.Abs(dbl4.x), 8) = 1000 And Math.Round(dbl4.y, 8) = 0 Or Math.Round(Math.Abs(dbl3.x), 8) = 1000 And Math.Round(dbl3.y, 8) = 0 And Math.Round(dbl4.x, 8) = 0 And Math.Round(Math.Abs(dbl4.y), 8) = 1000 Then
                                    ' A zero rotation with the end vector at 90 degrees is forced
                                    ' to -1, which turns uv to False.
                                    If Math.Round(rotDir, 8) = 0 And Math.Round(endAngle, 8) = 90 Then
                                        rotDir = -1
                                        uv = IIf(rotDir < 0, False, True)
                                    End If
                                    retBlkenum = PutEllipsesSC(sPnt, ePnt, mPnt, radius, minorRad, startAngle, uv, vecXform, myScale)
                                    arrayCount = arrayCount + (lType * 3)
                                ElseIf lType = 2 Then
                                    sPnt = GetPolyPoints(edObj, arrayCount)
                                    ePnt = GetPolyPoints(edObj, arrayCount)
                                    retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                Else
                                    retLong = IsStraight(edObj, arrayCount, lType)
                                    If retLong = -1 Then
                                        ' Curved point lists of ellipses go straight to a spline,
                                        ' with no arc fitting.
                                        retBlkenum = PutPolySplinesSC(vecXform, edObj, arrayCount, lType, addflgArry, myScale)
                                    ElseIf retLong = 0 Then
                                        Call getMinMax2(edObj, arrayCount, lType, sPnt, ePnt)
                                        arrayCount = arrayCount + (lType * 3)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    Else
                                        Call getMinMax3(edObj, arrayCount, lType, sPnt, ePnt)
                                        arrayCount = arrayCount + (lType * 3)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    End If
                                End If
                            Case 3  'nurbs
                                Dim pCount As Long
                                Dim csts As Long
                                Dim polyAttr As PolyEntAttr
                                Dim nDim As Long

                                ' The first of these header reads, and the first nDim read, only
                                ' move the cursor. The values kept are the second nDim, then csts
                                ' and pCount.
                                retLong = GetLongValue(edObj, arrayCount)
                                retLong = GetLongValue(edObj, arrayCount)
                                nDim = GetLongValue(edObj, arrayCount)
                                nDim = GetLongValue(edObj, arrayCount)
                                csts = GetLongValue(edObj, arrayCount)
                                pCount = GetLongValue(edObj, arrayCount)
                                Dim cKnot(0 To 1) As Double
                                Dim cWeight(0 To 2) As Double
                                Dim wArray(0 To 1) As Double
                                ' GetNurbs3 reads the curve data at the cursor using the scale and
                                ' transform, and fills cKnot, cWeight and wArray for putNurbs.
                                Call GetNurbs3(edObj, myScale, vecXform, arrayCount, nDim, csts, pCount, cKnot, cWeight, wArray)
                                polyAttr = GetPolyEntAttr(edObj, arrayCount)
                                lType = GetLongValue(edObj, arrayCount)
                                PutPolyDbAttr(polyAttr)
                                If lType = 2 Then
                                    sPnt = GetPolyPoints(edObj, arrayCount)
                                    ePnt = GetPolyPoints(edObj, arrayCount)
                                    retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                Else
                                    retLong = IsStraight(edObj, arrayCount, lType)
                                    If retLong = -1 Then
                                        Dim backSpline As Integer
                                        ' The result of IsCloseSpline is passed as the first
                                        ' putNurbs argument.
                                        backSpline = IsCloseSpline(edObj, lType, arrayCount, myScale)
                                        ' wArray is passed only when nDim is 4; for any other
                                        ' dimension, 0 is sent in that argument.
                                        If nDim = 4 Then
                                            retBlkenum = pDBObj.putNurbs(backSpline, nDim, pCount, cKnot, csts, cWeight, wArray, 0, 0, 0, 0, 0, 0, 0)
                                        Else
                                            retBlkenum = pDBObj.putNurbs(backSpline, nDim, pCount, cKnot, csts, cWeight, 0, 0, 0, 0, 0, 0, 0, 0)
                                        End If
                                    ElseIf retLong = 0 Then
                                        Call getMinMax2(edObj, arrayCount, lType, sPnt, ePnt)
                                        arrayCount = arrayCount + (lType * 3)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    Else
                                        Call getMinMax3(edObj, arrayCount, lType, sPnt, ePnt)
                                        arrayCount = arrayCount + (lType * 3)
                                        retBlkenum = PutLineSC(sPnt, ePnt, vecXform, myScale)
                                    End If
                                End If
                                ' The arrays are dropped so the next NURBS entity starts from
                                ' fresh fixed-size arrays.
                                cKnot = Nothing
                                cWeight = Nothing
                                wArray = Nothing

                        End Select

                        ' When grouping, every entity actually written, meaning any non-negative
                        ' entity number, is added to the view's index array.
                        If gupMode = 1 Then
                            If retBlkenum > -1 Then
                                AddBlockArray(addflgArry, retBlkenum)
                            End If
                        End If

                        Call updatePB(viewName)

                    Next i
                End If
                ' The array reference is released before the next view.
                edObj = Nothing
            ElseIf modelType = swDocumentTypes_e.swDocASSEMBLY Then
                Dim swComp As Component2 = Nothing
                Dim vComps As Object = Nothing
                Dim edges As Object = Nothing
                Dim cCount As Long
                Dim cIdx As Long
                Dim bCount As Long
                Dim vCount As Long

                ' Components and, for each component, edges are taken as a count paired with an
                ' array, each indexed from zero to count minus one.
                cCount = swLView.GetVisibleComponentCount()
                vComps = swLView.GetVisibleComponents()

                For cIdx = 0 To cCount - 1
                    swComp = vComps(cIdx)
                    retStr = swComp.Name2
                    vCount = swLView.GetVisibleEntityCount2(swComp, swViewEntityType_e.swViewEntityType_Edge)
                    edges = swLView.GetVisibleEntities2(swComp, swViewEntityType_e.swViewEntityType_Edge)

                    For bCount = 0 To vCount - 1
                        Dim swEdge As Edge
                        swEdge = edges(bCount)
                        ' Each edge's curve is queried, and the curve reference is dropped at the
                        ' end of every iteration.
                        swCurve = swEdge.GetCurve
                        swEdge.GetCurveParams3()
                        swCurve.IsLine()

                        swCurve = Nothing
                    Next bCount
                    edges = Nothing
                    swComp = Nothing
                Next cIdx
                vComps = Nothing
            End If

            ' Restores the view's original parent-display flag on every path that reaches this
            ' point.
            swLView.SetDisplayMode3(uId, dispMode, hlrDis, shadeEdgeFlag)

            ' Annotations receive retDble, the scale before division by baseScaleRatio, while
            ' detail circles and break lines get baseScaleRatio alone. All three receive
            ' addflgArry.
            If swLView.GetAnnotationCount() > 0 Then
                Call CreateAnnotations(swLView, vecXform, addflgArry, retDble, baseScaleRatio)
            End If

            Call PutDetailCircle(swLView, vecXform, addflgArry, baseScaleRatio)
            Call PutBreakLine(swLView, vecXform, addflgArry, baseScaleRatio)

            ' Block phase: the collected entities become a block named after the view.
            If gupMode = 1 Then
                blkCoord = New Double(0 To 2) {}
                Dim attCol As Object = Nothing
                Dim sObj As Object = Nothing
                viewName = swLView.GetName2
                selCount = 0
                ' Initial room for 11 values, which covers 5 positions; it is enlarged when more
                ' than 5 entities are selected.
                selEntList = New Double(0 To 10) {}

                If cupMode = 1 Then
                    'Call cmd Sfilter to Identificate
                    If pDBObj.SetSFilterProp("3DView", viewName) Then
                        ret = pDBObj.SelectAll(0)
                        selCount = pDBObj.GetSelCount
                        ' For example, selCount 7 gives indices 0 to 14, and the last pair written
                        ' is 12 and 13.
                        If selCount > 5 Then ReDim selEntList(selCount * 2)
                        For j = 0 To selCount - 1
                            retLong = pDBObj.GetSelAt(j)
                            retLong2 = pDBObj.GetEntIdAt(retLong)
                            ' When no entity id is found, blkCoord keeps its previous value (zeros
                            ' on the first pass), and that value is stored for this position.
                            If retLong2 > -1 Then
                                retInt = pDBObj.GetBlockPos(retLong2, blkCoord)
                            End If
                            selEntList(j * 2) = blkCoord(0)
                            selEntList(j * 2 + 1) = blkCoord(1)
                        Next j
                        ' Every old entity of this view is retagged 3DView=Delete, so it no longer
                        ' matches a filter on this view's name.
                        attCol = mdAppObj.NewPropArray
                        retInt = attCol.AddItem("3DView", "Delete")
                        retInt = pDBObj.SSetPropArray(attCol)
                        ret = pDBObj.DeselectAll(0)
                        pDBObj.SelOffAll()
                        attCol = Nothing
                    End If
                    pDBObj.ClearSFilter()
                    pDocObj.OpToDefault()
                End If
                ' Call cmd SCopy
                If cupMode = 0 Or cupMode = 1 And selCount > 0 Then
                    attCol = mdAppObj.NewPropArray
                    If IsNothing(attCol) = False Then
                        ' The new entities are marked M-Draf3D=1, but only when AddItem returns 1.
                        retInt = attCol.AddItem("M-Draf3D", "1")
                        If retInt = 1 Then
                            ret = pDBObj.SelOnArray(addflgArry, True)
                            retInt = pDBObj.SSetPropArray(attCol)
                            pDBObj.SelOffAll()
                        End If
                    End If
                    attCol = Nothing
                    pDocObj.OpToDefault()

                    ' The block is inserted at the view's translated origin.
                    blkCoord(0) = vecXform(0)
                    blkCoord(1) = vecXform(1)
                    ' PutBlock turns the collected entities into a block. The index array is then
                    ' emptied, and the block's number and name are stored at slot viewNum, which
                    ' then advances by one.
                    retBlkenum = PutBlock(addflgArry, viewName, blkCoord, -1)
                    addflgArry.RemoveAll()
                    blkENumArry(viewNum) = retBlkenum
                    blkNameArry(viewNum) = viewName
                    viewNum = viewNum + 1

                    sObj = pDBObj.GetEntObjAt(retBlkenum)
                    If IsNothing(sObj) = False Then
                        retInt = sObj.EntType
                        ' Only when the entity type reported is 99 is the block tagged with the
                        ' view name and, for cupMode 1, placed over the old positions.
                        If retInt = 99 Then
                            ret = pDBObj.SelOnEnt(retBlkenum)
                            attCol = mdAppObj.NewPropArray
                            retInt = attCol.AddItem("3DView", viewName)
                            retInt = sObj.SetPropArray(attCol)
                            attCol = Nothing
                            If cupMode = 1 Then
                                'Call cmd SMove
                                Dim refPnts() As Double
                                ' refPnts gets the first saved position, and refPnts2 holds the
                                ' rest. For example, selCount 3 gives refPnts2(0..4), filled from
                                ' selEntList(2..5).
                                refPnts = New Double(0 To 2) {}
                                refPnts(0) = selEntList(0)
                                refPnts(1) = selEntList(1)
                                If selCount > 1 Then
                                    Dim refPnts2() As Double
                                    Dim k As Integer
                                    ReDim refPnts2(0 To (selCount - 1) * 2)
                                    For k = 0 To selCount - 2
                                        refPnts2(k * 2) = selEntList((k + 1) * 2)
                                        refPnts2(k * 2 + 1) = selEntList((k + 1) * 2 + 1)
                                    Next k
                                    ' The copies are made from blkCoord before the move, while the
                                    ' new block still sits there.
                                    ret = pDBObj.CmdSCopyPaMlti(blkCoord, refPnts2, CInt(selCount - 1))
                                    refPnts2 = Nothing
                                End If
                                ret = pDBObj.CmdSMovePaMlti(blkCoord, refPnts)
                                refPnts = Nothing
                            End If
                            pDocObj.OpToDefault()
                        End If
                        sObj = Nothing
                    End If
                    ' Selection and filter are cleared on every path through this branch, so the
                    ' next view starts with no leftover state.
                    pDBObj.SelOffAll()
                    pDBObj.ClearSFilter()
                    pDocObj.OpToDefault()
                End If
                ' Per-view arrays are released; addflgArry is recreated for the next view when
                ' gupMode is 1.
                selEntList = Nothing
                blkCoord = Nothing
                addflgArry = Nothing
                attCol = Nothing
                sObj = Nothing
            End If
            swModel = Nothing
            swLView = swLView.GetNextView()
            ' The Nothing assignments above only drop references; forcing a collection after each
            ' view lets the runtime release those COM wrappers before the next view is processed.
            System.GC.Collect()
            If IsNothing(swLView) = True Then Exit While
        End While
    End Sub
End Module
