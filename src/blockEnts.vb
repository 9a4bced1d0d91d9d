' Rebuilds the contents of a SolidWorks sketch block definition as entities in an external drawing
' database, with one routine for each geometry kind and one for display dimensions. Each routine
' reads a count and fetches the flat array the block definition returns. It walks that array in
' fixed-size records (variable-size for splines), calls PutDbAttr just before creating each
' entity, and passes each returned handle to AddBlockArray so it joins the block object blkObj.
' Every routine exits early when its count is below one.
Imports MD3DOutMAddIn.Utility
Module blockEnts
    ''' <summary>
    ''' Reads each line as a 12-value record: attribute values from offset 0, the start point from
    ''' offset 6 and the end point from offset 9. For the second line (i = 1) the record starts at
    ''' index 12, the start point at 18 and the end point at 21.
    ''' </summary>
    Public Sub CreateBlkLines(ByVal skDef As SolidWorks.Interop.sldworks.SketchBlockDefinition,
                              ByVal insPos As Object,
                              ByVal viewScaleRatio As Double,
                              ByVal blkObj As Object)
        Dim Lines As Object = Nothing

        Dim i As Integer
        Dim nLineCount As Integer
        Dim startPt As Point3
        Dim endPt As Point3
        Dim ptrBlkEnt As Long

        nLineCount = skDef.GetLineCount
        If nLineCount < 1 Then Exit Sub
        Lines = skDef.GetLines
        ' The count and the array come from separate calls, and the loop trusts the count, so the
        ' array must hold at least 12 values per counted line.
        If Not IsNothing(Lines) Then

            For i = 0 To nLineCount - 1

                Dim ea1 As EntAttr = GetEntAttr(Lines, i * 12)                'GEOM_LINE:12
                startPt = GetPoints(Lines, i * 12 + 6)
                endPt = GetPoints(Lines, i * 12 + 9)
                PutDbAttr(ea1)
                ' Placed at the instance position, as the arcs are; the Z value of each point is dropped.
                ptrBlkEnt = PutLineSC(startPt, endPt, insPos, 1)
                ' Collecting the returned handle into blkObj is what makes the new line part of
                ' the block.
                AddBlockArray(blkObj, ptrBlkEnt)

            Next i
        End If
        startPt = Nothing : endPt = Nothing

        Lines = Nothing

    End Sub

    ''' <summary>
    ''' Follows the same pattern as CreateBlkLines with 16-value arc records: attributes at 0, start
    ''' point at 6, mid point at 9, end point at 12 and a direction value at 15, so the second arc's
    ''' direction sits at index 31.
    ''' </summary>
    Public Sub CreateBlkArcs(ByVal skDef As SolidWorks.Interop.sldworks.SketchBlockDefinition,
                             ByVal viewPos As Object,
                             ByVal viewScaleRatio As Double,
                             ByVal blkObj As Object)
        Dim i As Integer
        Dim nArcCount As Integer
        Dim Arcs As Object = Nothing
        Dim startPt As Point3
        Dim midPt As Point3
        Dim endPt As Point3
        Dim rad As Double
        Dim direct As Boolean
        Dim ptrBlkEnt As Long
        Dim ea1 As EntAttr

        nArcCount = skDef.GetArcCount
        If nArcCount < 1 Then Exit Sub

        Arcs = skDef.GetArcs
        If Not IsNothing(Arcs) Then

            For i = 0 To nArcCount - 1
                ea1 = GetEntAttr(Arcs, i * 16)                'GEOM_ARC:16
                startPt = GetPoints(Arcs, i * 16 + 6)
                midPt = GetPoints(Arcs, i * 16 + 9)
                endPt = GetPoints(Arcs, i * 16 + 12)
                ' The direction value is converted to Integer before its sign is tested: a stored
                ' -1 gives direct = False, while 0 or any positive value gives True.
                Dim dirDbl As Integer = Arcs(i * 16 + 15)
                ' rad is the straight-line distance between the start and end points using X and Y
                ' only; a start of (0,0) and an end of (3,4) give 5.
                rad = Math.Sqrt(Math.Pow(startPt.x - endPt.x, 2) + Math.Pow(startPt.y - endPt.y, 2))
                direct = IIf(dirDbl < 0.0, False, True)
                PutDbAttr(ea1)
                ' The arc is placed relative to viewPos with a final argument of 1, as lines and
                ' ellipses are.
                ptrBlkEnt = PutArcSC(startPt, midPt, endPt, rad, direct, viewPos, 1)
                AddBlockArray(blkObj, ptrBlkEnt)
            Next i
        End If
        startPt = Nothing : midPt = Nothing : endPt = Nothing
        Arcs = Nothing
        ea1 = Nothing
    End Sub

    ''' <summary>
    ''' Reads 22-value ellipse records: attributes at 0, centre at 6, start at 9, maxRadPt at 12,
    ''' minRadPt at 15, startParamPt at 18 and a direction value at 21, which follows the same sign
    ''' rule as arcs.
    ''' </summary>
    Public Sub CreateBlkEllipses(ByVal skDef As SolidWorks.Interop.sldworks.SketchBlockDefinition,
                                 ByVal viewPos As Object,
                                 ByVal viewScaleRatio As Double,
                                 ByVal blkObj As Object)
        Dim i As Integer
        Dim nEllipseCount As Integer
        Dim Ellipses As Object = Nothing
        Dim ctrPt As Point3
        Dim StartPt As Point3
        Dim maxRadPt As Point3
        Dim minRadPt As Point3
        Dim startParamPt As Point3
        Dim majrRad As Double, minrRad As Double
        Dim tiltAngl As Double
        Dim direct As Boolean
        Dim ptrBlkEnt As Long
        Dim ea1 As EntAttr


        nEllipseCount = skDef.GetEllipseCount
        If nEllipseCount < 1 Then Exit Sub

        Ellipses = skDef.GetEllipses
        If Not IsNothing(Ellipses) Then

            For i = 0 To nEllipseCount - 1
                ea1 = GetEntAttr(Ellipses, i * 22)  'GEOM_ELLIPSE:#22
                ctrPt = GetPoints(Ellipses, i * 22 + 6)
                StartPt = GetPoints(Ellipses, i * 22 + 9)
                maxRadPt = GetPoints(Ellipses, i * 22 + 12)
                minRadPt = GetPoints(Ellipses, i * 22 + 15)
                startParamPt = GetPoints(Ellipses, i * 22 + 18)
                Dim dirDbl As Integer = Ellipses(i * 22 + 21)

                ' Both radii and the tilt are planar values measured from maxRadPt. majrRad is its
                ' distance to minRadPt, minrRad is its distance to startParamPt, and tiltAngl is
                ' the direction of minRadPt seen from maxRadPt, in degrees. With maxRadPt at (0,0)
                ' and minRadPt at (0,4), majrRad is 4 and tiltAngl is 90.
                majrRad = Math.Sqrt(Math.Pow(minRadPt.x - maxRadPt.x, 2) + Math.Pow(minRadPt.y - maxRadPt.y, 2))
                minrRad = Math.Sqrt(Math.Pow(startParamPt.x - maxRadPt.x, 2) + Math.Pow(startParamPt.y - maxRadPt.y, 2))
                tiltAngl = Math.Atan2((minRadPt.y - maxRadPt.y), (minRadPt.x - maxRadPt.x)) * 180 / Math.PI
                direct = IIf(dirDbl < 0.0, False, True)

                PutDbAttr(ea1)
                ptrBlkEnt = PutEllipsesSC(ctrPt, StartPt, maxRadPt, majrRad, minrRad, tiltAngl, direct, viewPos, 1)
                AddBlockArray(blkObj, ptrBlkEnt)

            Next i
        End If
        ctrPt = Nothing : StartPt = Nothing : maxRadPt = Nothing : minRadPt = Nothing : startParamPt = Nothing
        Ellipses = Nothing
        ea1 = Nothing
    End Sub

    ''' <summary>
    ''' Spline records vary in length, so a running index replaces the fixed stride used for the
    ''' other kinds. Each record starts with 6 attribute values, followed by its control point count
    ''' and then the point data handed to PutSplines together with viewScaleRatio.
    ''' </summary>
    Public Sub CreateBlkSplines(ByVal skDef As SolidWorks.Interop.sldworks.SketchBlockDefinition,
                                 ByVal viewPos As Object,
                                 ByVal viewScaleRatio As Double,
                                 ByVal blkObj As Object)
        Dim i As Long
        Dim nSplineCount As Integer, nCtrlPtCount As Integer
        Dim Splines As Object = Nothing
        Dim ptrBlkEnt As Long, index As Integer
        Dim ea1 As EntAttr

        ' GetSplineCount also fills nCtrlPtCount, but the loop overwrites it with the per-spline
        ' count read from the array.
        nSplineCount = skDef.GetSplineCount(nCtrlPtCount)
        If nSplineCount < 1 Then Exit Sub

        Splines = skDef.GetSplines2()

        index = 0

        If Not IsNothing(Splines) Then

            For i = 0 To nSplineCount - 1
                ea1 = GetEntAttr(Splines, index)
                index += 6
                ' After the 6 attribute values, index points at this spline's control point count;
                ' for the first spline that is index 6, and index then moves to 7, where its point
                ' data begins.
                nCtrlPtCount = Splines(index)
                index += 1

                ptrBlkEnt = 0

                ' Splines with fewer than two control points get no attribute write, no entity and
                ' no block entry.
                If Not nCtrlPtCount > 1 Then GoTo SkipFor

                PutDbAttr(ea1)
                ptrBlkEnt = PutSplines(viewPos, Splines, index, nCtrlPtCount, viewScaleRatio)
                AddBlockArray(blkObj, ptrBlkEnt)


SkipFor:

            Next i
        End If
        Splines = Nothing
        ea1 = Nothing
    End Sub

    ''' <summary>
    ''' Converts each display dimension of the block into a linear, angular, radius or diameter
    ''' dimension in the drawing database. Points come from the dimension's reference points and the
    ''' text position from its display data, both multiplied by 1000 to turn the metres the
    ''' SolidWorks API reports into millimetres.
    ''' </summary>
    Public Sub PutBlkDimensions(ByVal skDef As SolidWorks.Interop.sldworks.SketchBlockDefinition,
                                ByVal viewPos As Object,
                                ByVal viewSR As Double,
                                ByVal baseSR As Double,
                                ByVal blkObj As Object)

        Dim swDispDim As SolidWorks.Interop.sldworks.DisplayDimension = Nothing
        Dim swDim As SolidWorks.Interop.sldworks.Dimension = Nothing
        Dim swMathPt As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim nDispDimCount As Integer
        Dim Dimns As Object = Nothing
        Dim type As Integer
        Dim dimPrec As Long

        Dim i As Integer
        Dim v3 As Point3, v8 As Point3, v7 As Point3, v4 As Point3, v5 As Point3

        Dim dblp(2) As Double, dbln(2) As Double, dbld(2) As Double, dblm(2) As Double, dblc(2) As Double
        Dim drx As Double
        Dim DimPosn As Object

        Dim TextPosn As Object = Nothing
        Dim TextRefPosn As Object = Nothing
        Dim BlockBase As Double

        nDispDimCount = skDef.GetDisplayDimensionCount
        If nDispDimCount < 1 Then Exit Sub

        Dimns = skDef.GetDisplayDimensions
        ' BlockBase, taken from baseSR, is passed to ReplaceDText twice for every dimension kind.
        BlockBase = baseSR

        If Not IsNothing(Dimns) Then
            For i = 0 To nDispDimCount - 1
                swDispDim = Dimns(i)
                ' Type2 selects the branch below; any type without a matching Case adds nothing to
                ' the block.
                type = swDispDim.Type2
                swDim = swDispDim.GetDimension2(0)                              'dimension
                Dim swDispData As SolidWorks.Interop.sldworks.DisplayData = swDispDim.GetDisplayData                    'Display data

                ' array of a dimension line’s end points
                DimPosn = swDim.ReferencePoints

                ' text position
                TextPosn = swDispData.GetTextPositionAtIndex(0)             'seems to be on top if the actual dimension

                ' text reference point
                TextRefPosn = swDispData.GetTextRefPositionAtIndex(0)

                ' A primary precision of -2 makes dimPrec start from pDimPrec. Each branch then
                ' replaces it with its own default (pDimLin, pDimAng, pDimRad or pDimDia) under
                ' the same test.
                If swDispDim.GetPrimaryPrecision2 = -2 Then
                    dimPrec = pDimPrec
                End If

                'check for radial dimensions, with useful precision or only one unit
                Dim ph As Long  'pointer handle to dimension
                Select Case type

                    ' Unknown, reference geometry and hole callout types are matched here only so
                    ' that they produce nothing.
                    Case 1 'Unknown
                    Case 4 'Reference geometry
                    Case 10 'Hole callout
                    Case MD3DIMTYPE.MD3_LINEARDIM    'linear
                        swMathPt = DimPosn(0)       'start posn 
                        ' Only X and Y are copied, and the factor 1000 makes a value of 0.025
                        ' become 25.
                        dblp(0) = CDbl(swMathPt.ArrayData(0)) * 1000
                        dblp(1) = CDbl(swMathPt.ArrayData(1)) * 1000

                        swMathPt = DimPosn(1)       'end posn 1
                        dbln(0) = CDbl(swMathPt.ArrayData(0)) * 1000
                        dbln(1) = CDbl(swMathPt.ArrayData(1)) * 1000

                        dbld(0) = CDbl(TextPosn(0)) * 1000               'text posn UL
                        dbld(1) = CDbl(TextPosn(1)) * 1000

                        dblm(0) = v5.x
                        dblm(1) = v5.y


                        ' The mode argument comes from comparing the two points after rounding to
                        ' 8 decimals, which absorbs tiny floating-point differences: equal Y gives
                        ' 1, otherwise equal X gives 2, otherwise 3. Points (10,5) and (40,5) give
                        ' 1, (10,5) and (10,30) give 2, and (10,5) and (40,30) give 3.
                        If Math.Round(dblp(1), 8) = Math.Round(dbln(1), 8) Then                  'measuring horizontally
                            ph = pDBObj.putDimnSstd(dblp, dbln, dbld, dbld, 1)
                        Else
                            If Math.Round(dblp(0), 8) = Math.Round(dbln(0), 8) Then         'measuring vertically
                                ph = pDBObj.putDimnSstd(dblp, dbln, dbld, dbld, 2)
                            Else
                                ph = pDBObj.putDimnSstd(dblp, dbln, dbld, dbld, 3)
                            End If
                        End If

                        If swDispDim.GetPrimaryPrecision2 = -2 Then
                            dimPrec = pDimLin
                        End If
                        ' ReplaceDText needs the handle just created, so it must run after
                        ' putDimnSstd and before the handle is added to the block.
                        ReplaceDText(swDispDim, ph, dbld, dimPrec, BlockBase, BlockBase)         'viewscratio
                        AddBlockArray(blkObj, ph)

                    Case MD3DIMTYPE.MD3_ANGLEDIM     'angular
                        ' Angular reference points are read out of order: point 1 is the vertex,
                        ' point 0 the first end and point 2 the second end. putDimnAngl receives
                        ' them as second end, vertex and first end, followed by the text position.
                        swMathPt = DimPosn(1)       'center of angle'seems to be the 2nd array
                        dblp(0) = CDbl(swMathPt.ArrayData(0)) * 1000       'vertex point
                        dblp(1) = CDbl(swMathPt.ArrayData(1)) * 1000
                        v3.x = CDbl(swMathPt.ArrayData(0)) * 1000       'vertex point
                        v3.y = CDbl(swMathPt.ArrayData(1)) * 1000

                        swMathPt = DimPosn(0)       'end posn 1
                        dbln(0) = CDbl(swMathPt.ArrayData(0)) * 1000
                        dbln(1) = CDbl(swMathPt.ArrayData(1)) * 1000
                        v8.x = CDbl(swMathPt.ArrayData(0)) * 1000    'end posn 1
                        v8.y = CDbl(swMathPt.ArrayData(1)) * 1000

                        swMathPt = DimPosn(2)       'end posn 2
                        dblc(0) = CDbl(swMathPt.ArrayData(0)) * 1000
                        dblc(1) = CDbl(swMathPt.ArrayData(1)) * 1000
                        v7.x = CDbl(swMathPt.ArrayData(0)) * 1000       'end posn 2
                        v7.y = CDbl(swMathPt.ArrayData(1)) * 1000

                        dbld(0) = CDbl(TextPosn(0)) * 1000               'text posn UL
                        dbld(1) = CDbl(TextPosn(1)) * 1000
                        v4.x = CDbl(TextPosn(0)) * 1000               'text posn UL
                        v4.y = CDbl(TextPosn(1)) * 1000

                        ph = pDBObj.putDimnAngl(dblc, dblp, dbln, dbld)    'entity handle to dimension
                        If swDispDim.GetPrimaryPrecision2 = -2 Then
                            dimPrec = pDimAng
                        End If
                        ReplaceDText(swDispDim, ph, dbld, dimPrec, BlockBase, BlockBase)         'viewscratio
                        AddBlockArray(blkObj, ph)

                    Case MD3DIMTYPE.MD3_RADDIM    'radial
                        swMathPt = DimPosn(0)       'start posn 
                        dblp(0) = CDbl(swMathPt.ArrayData(0)) * 1000
                        dblp(1) = CDbl(swMathPt.ArrayData(1)) * 1000

                        swMathPt = DimPosn(1)       'end posn 1
                        dbln(0) = CDbl(swMathPt.ArrayData(0)) * 1000
                        dbln(1) = CDbl(swMathPt.ArrayData(1)) * 1000

                        dbld(0) = CDbl(TextPosn(0)) * 1000               'text posn UL
                        dbld(1) = CDbl(TextPosn(1)) * 1000

                        swMathPt = DimPosn(2)       'ctr posn 2
                        ' Radius and diameter dimensions use coordinates relative to the centre,
                        ' which is reference point 2. dblc is the end point minus the centre and
                        ' dbld the text position minus the centre, so an end at (30,10) with its
                        ' centre at (20,10) gives dblc = (10,0).
                        dblc(0) = dbln(0) - CDbl(swMathPt.ArrayData(0)) * 1000
                        dblc(1) = dbln(1) - CDbl(swMathPt.ArrayData(1)) * 1000

                        dbld(0) = CDbl(TextPosn(0)) * 1000 - CDbl(swMathPt.ArrayData(0)) * 1000
                        dbld(1) = CDbl(TextPosn(1)) * 1000 - CDbl(swMathPt.ArrayData(1)) * 1000


                        ' The size is the distance of reference point 0 from the centre, so 12.5
                        ' gives a radius of 12.5 and a diameter of 25.
                        drx = GetVecLen(dblp(0) - CDbl(swMathPt.ArrayData(0)) * 1000, dblp(1) - CDbl(swMathPt.ArrayData(1)) * 1000)
                        ' Diametric dimensions go to putDimnDiam with the doubled size and take
                        ' pDimDia as their default precision; all others go to putDimnRad with
                        ' pDimRad.
                        If swDispDim.Diametric Then
                            drx = drx * 2.0
                            ph = pDBObj.putDimnDiam(dblc, dbld, drx)
                            If swDispDim.GetPrimaryPrecision2 = -2 Then
                                dimPrec = pDimDia
                            End If
                        Else
                            ph = pDBObj.putDimnRad(dblc, dbld, drx)
                            If swDispDim.GetPrimaryPrecision2 = -2 Then
                                dimPrec = pDimRad
                            End If
                        End If

                        ReplaceDText(swDispDim, ph, dbld, dimPrec, BlockBase, BlockBase)         'viewscratio

                        AddBlockArray(blkObj, ph)
                End Select
            Next i

        End If 'isNothing

        ' Local arrays and COM references are released once every dimension has been written.
        Erase dblp, dbln, dbld, dblm, dblc

        v3 = Nothing : v8 = Nothing : v7 = Nothing : v4 = Nothing : v5 = Nothing
        DimPosn = Nothing
        TextPosn = Nothing
        TextRefPosn = Nothing
        Dimns = Nothing
        swMathPt = Nothing
        swDim = Nothing
        swDispDim = Nothing

    End Sub
End Module
