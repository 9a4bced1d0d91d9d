' Exports the annotation geometry of a SolidWorks drawing view into the output database held by
' pDBObj: detail circles, break lines and the section line. Each routine reads geometry from the
' SolidWorks API in meters and converts it to millimetres by multiplying by 1000, usually also
' dividing by a scale ratio. It sets the current entity attributes with PutDbAttr ahead of the
' entities they apply to, then writes entities through PutArcAn, PutLineAn, PutLineSC,
' PutPolySplinesSC or CreateText. Break lines and section lines collect the returned entity
' indices in an index array from pDBObj.NewIndexArray and group them into a named block with
' PutBlock, while detail circle entities are written without a block.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdimxpert
Imports MD3DOutMAddIn.Utility
Partial Module MDOutMain

#Region "Public Module"
#Region "Put detail circle"
    ''' <summary>
    ''' Writes each detail circle of swAView: its profile as arcs when the display value is 1 or as
    ''' lines when it is 0, then its label text. Profile points are converted to mm and shifted by
    ''' viewPos(0) and viewPos(1) without dividing by viewScaleRatio, and viewScaleRatio is passed
    ''' on to the writers. Example: a start X of 0.025 m with viewPos(0) = 100 gives spoint.x = 125.
    ''' </summary>
    Public Sub PutDetailCircle(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        Dim swDetCir As DetailCircle
        Dim swSketSeg As SketchSegment = Nothing
        Dim swText As TextFormat
        Dim detailCircleCount As Integer
        Dim numStyles As Integer
        Dim vDetailCircles As Object = Nothing
        'Create a default Db attr for the drawing view display object which has general properties.
        Dim defaultDbAttr As EntAttr
        Dim dcStyle As Long
        Dim dcDisplay As Long
        Dim profileItemsCount As Long
        Dim EntArray As Object = Nothing
        Dim startPoint As SketchPoint = Nothing, endPoint As SketchPoint = Nothing, centerPoint As SketchPoint = Nothing
        Dim spoint, epoint As Point3, midPoint As Point3
        Dim radius As Double
        Dim clockWise As Boolean
        Dim locX As Double, locY As Double
        Dim label As String
        Dim textInfo(2) As Double

        ' GetDetailCircleCount2 returns the count and fills numStyles by reference; a count of
        ' zero skips all output.
        detailCircleCount = swAView.GetDetailCircleCount2(numStyles)

        'For each detail circle
        If detailCircleCount >= 1 Then
            vDetailCircles = swAView.GetDetailCircles()
            ' If GetDetailCircles returns Nothing, the routine ends without writing anything.
            If (IsNothing(vDetailCircles) = True) Then Exit Sub

            'Set the defaultDbAttr
            defaultDbAttr.color = 0
            ' These default attributes are shared by every profile entity and label of every
            ' detail circle: color 0, layer -1 with layerOverride 1, and line style, type and
            ' width 0.
            defaultDbAttr.layerID = -1
            defaultDbAttr.layerOverride = 1
            defaultDbAttr.lineStyleIndex = 0
            defaultDbAttr.lineType = 0
            defaultDbAttr.lineWidth = 0

            ' The loop bound comes from the count rather than from the array length, so
            ' vDetailCircles must hold detailCircleCount items.
            For i As Integer = 0 To (detailCircleCount - 1)

                swDetCir = vDetailCircles(i)
                dcStyle = swDetCir.GetStyle()       '  swDetCircleStyle_e
                dcDisplay = swDetCir.GetDisplay()
                profileItemsCount = swDetCir.GetProfileItemsCount()

                'segments 
                If profileItemsCount > 0 Then
                    EntArray = swDetCir.GetProfileItems()

                    For j As Integer = 0 To (profileItemsCount - 1)
                        swSketSeg = EntArray(j)
                        ' Display value 1 treats every profile item as an arc and value 0 takes
                        ' only line segments, so any other display value draws no profile, only
                        ' the label.
                        If dcDisplay = 1 Then
                            Dim sc As SolidWorks.Interop.sldworks.SketchArc
                            sc = CType(swSketSeg, SketchArc)
                            startPoint = sc.GetStartPoint2()
                            endPoint = sc.GetEndPoint2()
                            centerPoint = sc.GetCenterPoint2()
                            radius = sc.GetRadius()
                            ' The radius is converted from meters to mm; unlike the points, it
                            ' gets no viewPos offset.
                            radius *= 1000
                            spoint.x = startPoint.X * 1000 + viewPos(0)
                            spoint.y = startPoint.Y * 1000 + viewPos(1)
                            epoint.x = endPoint.X * 1000 + viewPos(0)
                            epoint.y = endPoint.Y * 1000 + viewPos(1)
                            midPoint.x = centerPoint.X * 1000 + viewPos(0)
                            midPoint.y = centerPoint.Y * 1000 + viewPos(1)
                            ' Arcs are always passed as clockwise, whatever the orientation of the
                            ' sketch arc.
                            clockWise = True
                            Call PutDbAttr(defaultDbAttr)
                            Call PutArcAn(spoint, epoint, midPoint, radius, clockWise, viewScaleRatio)
                        ElseIf dcDisplay = 0 Then
                            ' Only swSketchLINE segments are written in this mode; other segment
                            ' types are passed over.
                            Select Case swSketSeg.GetType()
                                Case swSketchSegments_e.swSketchLINE
                                    Dim sl As SolidWorks.Interop.sldworks.SketchLine
                                    sl = CType(swSketSeg, SketchLine)
                                    startPoint = sl.GetStartPoint2()
                                    endPoint = sl.GetEndPoint2()
                                    spoint.x = startPoint.X * 1000 + viewPos(0)
                                    spoint.y = startPoint.Y * 1000 + viewPos(1)
                                    epoint.x = endPoint.X * 1000 + viewPos(0)
                                    epoint.y = endPoint.Y * 1000 + viewPos(1)
                                    Call PutDbAttr(defaultDbAttr)
                                    Call PutLineAn(spoint.x, spoint.y, epoint.x, epoint.y, viewScaleRatio)

                            End Select
                        End If
                    Next
                End If

                'Text	
                swText = swDetCir.GetTextFormat()
                swDetCir.GetLabelPosition(locX, locY)       ' Return the label position
                label = swDetCir.GetLabel()

                'SolidWorks gives the text position in meters with base 0 at lower left of sheet, so mult by 1000 for mm 
                textInfo(0) = locX * 1000 / viewScaleRatio
                ' Unlike the profile points, the label position gets no viewPos offset and is
                ' divided by viewScaleRatio, and textInfo(2) stays 0. Example: locX = 0.2 m at a
                ' ratio of 2 gives 100.
                textInfo(1) = locY * 1000 / viewScaleRatio
                ' An empty label produces no text entity.
                If label.Length > 0 Then
                    Call PutDbAttr(defaultDbAttr)
                    Call CreateText(Nothing, swText, label, textInfo, 1, viewScaleRatio, Nothing)
                End If
                swText = Nothing
            Next
            swDetCir = Nothing
            vDetailCircles = Nothing

            EntArray = Nothing
        End If 'detailCircleCount

    End Sub
#End Region
#Region "Put Break Line"

    ''' <summary>
    ''' Writes the break lines of a broken view. GetBreakLineInfo2 returns one flat array that is
    ''' read with a running cursor, totalDbIndex. Each break line starts with a 10-value header,
    ''' followed by data whose layout and length depend on the header's kind and counts. The
    ''' entities of each break line are grouped into one "BreakLine" block.
    ''' </summary>
    Public Sub PutBreakLine(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        Dim breaklineCount As Integer
        Dim sketchSegmentCount As Integer
        Dim breakLineInfo As Object = Nothing
        Dim totalDbIndex As Long = 0
        Dim entsAtt As EntAttr
        Dim infoCount As Long, segCount As Long, solidCount As Long, pntCount As Long
        'break circle info
        Dim bloArray As Object = Nothing, breakPointFlag As Boolean = Nothing, lastBP As Point3, nextBP As Point3, blkpos(2) As Double
        Dim midpoint As Point3
        Dim j As Integer
        Dim layID As Integer
        Dim pRadius As Double
        Dim entDbIndex As Long

        ' A view that is not broken produces nothing.
        If swAView.IsBroken() Then
            breaklineCount = swAView.GetBreakLineCount2(sketchSegmentCount)

            If breaklineCount >= 1 Then
                breakLineInfo = swAView.GetBreakLineInfo2()
                totalDbIndex = 0
                For i As Integer = 0 To (breaklineCount - 1)
                    ' Header layout: [0] the kind of data, [1..6] color, line type, style index,
                    ' width, layer ID and layer override, and [7], [8], [9] the item counts used
                    ' by kinds 1/2/4, kind 3 and kind 5 respectively.
                    infoCount = breakLineInfo(totalDbIndex)
                    entsAtt.color = breakLineInfo(totalDbIndex + 1)
                    entsAtt.lineType = breakLineInfo(totalDbIndex + 2)
                    entsAtt.lineStyleIndex = breakLineInfo(totalDbIndex + 3)
                    entsAtt.lineWidth = breakLineInfo(totalDbIndex + 4)
                    entsAtt.layerID = breakLineInfo(totalDbIndex + 5)
                    entsAtt.layerOverride = breakLineInfo(totalDbIndex + 6)
                    solidCount = breakLineInfo(totalDbIndex + 7)
                    segCount = breakLineInfo(totalDbIndex + 8)
                    pntCount = breakLineInfo(totalDbIndex + 9)
                    totalDbIndex = totalDbIndex + 10

                    ' A fresh index array for each break line collects the entity indices for its
                    ' block.
                    bloArray = pDBObj.NewIndexArray

                    Select Case (infoCount)

                        ' Kind 3 holds arcs of 10 values each: [0] a flag (1 is passed as
                        ' clockwise), [1..3] start xyz, [4..6] end xyz, [7..9] center xyz. The z
                        ' values are ignored.
                        Case 3 ' special case swBreakLineInfo_CircleSegments
                            For j = 0 To (segCount - 1)
                                If CDbl(breakLineInfo(totalDbIndex + (j * 10) + 0)) = 1 Then   ' arc flag, clockwise
                                    breakPointFlag = True
                                Else
                                    breakPointFlag = False
                                End If
                                lastBP.x = CDbl(breakLineInfo(totalDbIndex + (j * 10) + 1)) * 1000 / viewScaleRatio
                                lastBP.y = CDbl(breakLineInfo(totalDbIndex + (j * 10) + 2)) * 1000 / viewScaleRatio
                                nextBP.x = CDbl(breakLineInfo(totalDbIndex + (j * 10) + 4)) * 1000 / viewScaleRatio
                                nextBP.y = CDbl(breakLineInfo(totalDbIndex + (j * 10) + 5)) * 1000 / viewScaleRatio
                                midpoint.x = CDbl(breakLineInfo(totalDbIndex + (j * 10) + 7)) * 1000 / viewScaleRatio
                                midpoint.y = CDbl(breakLineInfo(totalDbIndex + (j * 10) + 8)) * 1000 / viewScaleRatio
                                ' The radius is the distance from start to center after scaling.
                                ' Example: a start of (30,40) and a center of (0,0) give 50.
                                pRadius = Math.Sqrt(Math.Pow((lastBP.x - midpoint.x), 2) + Math.Pow((lastBP.y - midpoint.y), 2))
                                Call PutDbAttr(entsAtt)
                                entDbIndex = PutArcAn(lastBP, nextBP, midpoint, pRadius, breakPointFlag, viewScaleRatio)
                                Call AddBlockArray(bloArray, entDbIndex)
                                ' The block insertion point ends up at the start of the last item
                                ' written, and blkpos(2) stays 0.
                                blkpos(0) = lastBP.x
                                blkpos(1) = lastBP.y
                            Next j
                            ' Skipping this break line's arc data puts the cursor on the next
                            ' header.
                            totalDbIndex = totalDbIndex + 10 * segCount
                        ' Kinds 1, 2 and 4 hold straight lines of 6 values each (start xyz, end
                        ' xyz), counted by solidCount.
                        Case 1, 2, 4
                            For j = 0 To (solidCount - 1)
                                lastBP.x = CDbl(breakLineInfo(totalDbIndex + (j * 6) + 0)) * 1000 / viewScaleRatio
                                lastBP.y = CDbl(breakLineInfo(totalDbIndex + (j * 6) + 1)) * 1000 / viewScaleRatio
                                nextBP.x = CDbl(breakLineInfo(totalDbIndex + (j * 6) + 3)) * 1000 / viewScaleRatio
                                nextBP.y = CDbl(breakLineInfo(totalDbIndex + (j * 6) + 4)) * 1000 / viewScaleRatio

                                Call PutDbAttr(entsAtt)
                                entDbIndex = PutLineAn(lastBP.x, lastBP.y, nextBP.x, nextBP.y, viewScaleRatio)
                                Call AddBlockArray(bloArray, entDbIndex)
                                blkpos(0) = lastBP.x
                                blkpos(1) = lastBP.y
                            Next
                            totalDbIndex = totalDbIndex + (6 * solidCount)
                        Case 5
                            ' The offsets are zeroed before PutPolySplinesSC; when viewPos is an
                            ' array, these writes also change the caller's array.
                            viewPos(0) = 0.0
                            viewPos(1) = 0.0
                            For j = 0 To (pntCount - 1)
                                ' Each spline entry starts with a layer ID followed by an x,y
                                ' pair. The loop itself moves the cursor only past the layer ID,
                                ' and PutPolySplinesSC reads the rest of the entry starting at
                                ' totalDbIndex.
                                layID = breakLineInfo(totalDbIndex)
                                totalDbIndex = totalDbIndex + 1
                                lastBP.x = CDbl(breakLineInfo(totalDbIndex)) * 1000 / viewScaleRatio
                                lastBP.y = CDbl(breakLineInfo(totalDbIndex + 1)) * 1000 / viewScaleRatio

                                Call PutDbAttr(entsAtt)
                                ' bloArray is passed in as well as receiving the returned index,
                                ' and the scale is given as the reciprocal 1/viewScaleRatio.
                                entDbIndex = PutPolySplinesSC(viewPos, breakLineInfo, totalDbIndex, layID, bloArray, 1 / viewScaleRatio)
                                Call AddBlockArray(bloArray, entDbIndex)
                                blkpos(0) = lastBP.x
                                blkpos(1) = lastBP.y
                            Next
                    End Select

                    ' A block is written for every break line, whatever its kind; blkpos keeps its
                    ' previous value when no item of this line set it.
                    entDbIndex = PutBlock(bloArray, "BreakLine", blkpos, -1)
                    bloArray.RemoveAll()
                Next i
                bloArray = Nothing
                breakLineInfo = Nothing
            End If 'breaklineCount
        End If

    End Sub

#End Region
#Region "Section Line"
    ''' <summary>
    ''' Writes the section line from GetSectionObj, with its two arrows and two labels, as one
    ''' "SectionLine" block, each arrow nested as an "Arrow" block. Nothing is written when there is
    ''' no section object, the view is hidden, or the line info is Nothing. Line segments are scaled
    ''' through the view transform by viewSR/baseSR, while arrows and labels are divided by baseSR.
    ''' </summary>
    Public Sub PutSectionLine(ByVal viewPos As Object, ByVal viewSR As Double, ByVal baseSR As Double)
        Dim swText As TextFormat = Nothing
        Dim swSection As DrSection
        Dim oDoView As SolidWorks.Interop.sldworks.View
        Dim SecInfo As Object = Nothing
        Dim arrowInfo As Object = Nothing
        Dim lsTyp As Long
        Dim lnTxt As Object = Nothing
        Dim scXform As Object = Nothing
        Dim SectionViewString As String = Nothing
        Dim secArrowHeight As Double
        Dim secArrowWt As Double
        Dim textInfo(2) As Double
        Dim hsecpSC() As Double = New Double(4) {}
        Dim spntSC As Point3, epntSC As Point3
        Dim entsAtt As EntAttr
        Dim lnDbRec As Long, lineCnt As Long
        Dim tpntSC As Point3, bpntSC As Point3
        Dim bloArray As Object = Nothing, blockIndex As Long
        Dim arrowArray As Object = Nothing

        swSection = GetSectionObj()
        If IsNothing(swSection) = True Then Exit Sub
        'o---------------------------------------------------o
        'o            Get the Section view information      o
        'o---------------------------------------------------o
        oDoView = swSection.GetView()

        '------ Begin working in this view ------
        If oDoView.GetVisible() = False Then
            oDoView = Nothing
            swSection = Nothing
            Exit Sub
        End If

        ' Entries 0 and 1 of the view transform are converted to mm and divided by baseSR; the
        ' other entries reach PutLineSC unchanged.
        scXform = oDoView.GetXform()

        scXform(0) = CDbl(scXform(0)) * 1000 / baseSR
        scXform(1) = CDbl(scXform(1)) * 1000 / baseSR

        ' A display setting of 0 uses the configured section line style; any other value draws
        ' continuous lines.
        lsTyp = GetSectionViewLSDisplay()
        If lsTyp = 0 Then
            lsTyp = GetSectionLineStyle()

        Else
            lsTyp = swLineStyles_e.swLineCONTINUOUS
        End If

        SecInfo = swSection.GetLineInfo() ' obtains information about a section line.
        lnTxt = swSection.GetTextInfo() ' obtains information about the section view label.
        arrowInfo = swSection.GetArrowInfo() ' obtains information about the section arrows.

        If (IsNothing(SecInfo)) Then

            oDoView = Nothing
            swSection = Nothing
            Exit Sub
        End If
        'Get Bidimension from line points

        If IsNothing(SecInfo) = False Then

            ' Each section line segment takes six values (start xyz, end xyz). Example: 12 values
            ' (UBound 11) give 2 segments.
            lineCnt = CLng((UBound(SecInfo) + 1) / 6)

            entsAtt.color = 0
            entsAtt.layerID = -1
            entsAtt.layerOverride = 1
            entsAtt.lineStyleIndex = 0
            entsAtt.lineType = 0
            entsAtt.lineWidth = 0
            ' The attributes are set once for all segments; each written entity's line type is
            ' then overridden with lsTyp.
            Call PutDbAttr(entsAtt)

            bloArray = pDBObj.NewIndexArray

            For ii As Long = 0 To lineCnt - 1
                ' Segment points are only converted to mm here; PutLineSC applies scXform and the
                ' ratio viewSR/baseSR.
                spntSC.x = CDbl(SecInfo(ii * 6 + 0)) * 1000
                spntSC.y = CDbl(SecInfo(ii * 6 + 1)) * 1000
                epntSC.x = CDbl(SecInfo(ii * 6 + 3)) * 1000
                epntSC.y = CDbl(SecInfo(ii * 6 + 4)) * 1000
                lnDbRec = PutLineSC(spntSC, epntSC, scXform, viewSR / baseSR)
                pDBObj.GetEntObjAt(lnDbRec).LType = lsTyp
                Call AddBlockArray(bloArray, lnDbRec)
                ' textInfo holds the last segment end as the block position unless the arrows or
                ' labels below overwrite it.
                textInfo(0) = epntSC.x / baseSR
                textInfo(1) = epntSC.y / baseSR
            Next ii
            ' Reapplies the default attributes before the arrows and labels.
            entsAtt.lineType = 0
            Call PutDbAttr(entsAtt)

            If IsNothing(arrowInfo) = False Then
                'Get the Section arrows

                secArrowHeight = GetSWDblVal(28) * 1000 / baseSR
                ' The head width, like the height above, comes from GetSWDblVal and is scaled like
                ' the arrow points.
                secArrowWt = GetSWDblVal(27) * 1000 / baseSR

                arrowArray = pDBObj.NewIndexArray

                ' First arrow: arrowInfo [0..2] and [3..5] are its two ends; the shaft runs from
                ' tpntSC to bpntSC and the head is drawn at bpntSC.
                tpntSC.x = CDbl(arrowInfo(0)) * 1000 / baseSR
                tpntSC.y = CDbl(arrowInfo(1)) * 1000 / baseSR
                bpntSC.x = CDbl(arrowInfo(3)) * 1000 / baseSR
                bpntSC.y = CDbl(arrowInfo(4)) * 1000 / baseSR
                lnDbRec = PutLineAn(tpntSC.x, tpntSC.y, bpntSC.x, bpntSC.y, baseSR)
                Call AddBlockArray(arrowArray, lnDbRec)
                ' GetSecArrowPnt fills hsecpSC(0..3) with two points, each of which is then joined
                ' to bpntSC to form the head.
                Call GetSecArrowPnt(tpntSC, bpntSC, hsecpSC, secArrowHeight, secArrowWt)
                lnDbRec = PutLineAn(hsecpSC(0), hsecpSC(1), bpntSC.x, bpntSC.y, baseSR)
                Call AddBlockArray(arrowArray, lnDbRec)
                lnDbRec = PutLineAn(hsecpSC(2), hsecpSC(3), bpntSC.x, bpntSC.y, baseSR)
                Call AddBlockArray(arrowArray, lnDbRec)
                textInfo(0) = bpntSC.x
                textInfo(1) = bpntSC.y
                ' Each arrow becomes its own "Arrow" block placed at bpntSC, and that block's
                ' index goes into the section line block.
                blockIndex = PutBlock(arrowArray, "Arrow", textInfo, -1)
                arrowArray.RemoveAll()
                Call AddBlockArray(bloArray, blockIndex)
                arrowArray = Nothing

                arrowArray = pDBObj.NewIndexArray
                ' The second arrow uses the same layout from arrowInfo [6..10].
                tpntSC.x = CDbl(arrowInfo(6)) * 1000 / baseSR
                tpntSC.y = CDbl(arrowInfo(7)) * 1000 / baseSR
                bpntSC.x = CDbl(arrowInfo(9)) * 1000 / baseSR
                bpntSC.y = CDbl(arrowInfo(10)) * 1000 / baseSR
                lnDbRec = PutLineAn(tpntSC.x, tpntSC.y, bpntSC.x, bpntSC.y, baseSR)
                Call AddBlockArray(arrowArray, lnDbRec)
                Call GetSecArrowPnt(tpntSC, bpntSC, hsecpSC, secArrowHeight, secArrowWt)
                lnDbRec = PutLineAn(hsecpSC(0), hsecpSC(1), bpntSC.x, bpntSC.y, baseSR)
                Call AddBlockArray(arrowArray, lnDbRec)
                lnDbRec = PutLineAn(hsecpSC(2), hsecpSC(3), bpntSC.x, bpntSC.y, baseSR)
                Call AddBlockArray(arrowArray, lnDbRec)
                textInfo(0) = bpntSC.x
                textInfo(1) = bpntSC.y
                blockIndex = PutBlock(arrowArray, "Arrow", textInfo, -1)
                arrowArray.RemoveAll()
                Call AddBlockArray(bloArray, blockIndex)
                arrowArray = Nothing
            End If
            'Get the label text details
            If IsNothing(lnTxt) = False Then

                ' Both label positions, lnTxt [0..1] and [3..4], get the same label text and text
                ' format.
                swText = swSection.GetTextFormat()
                SectionViewString = swSection.GetLabel

                'SolidWorks gives the text position in meters with base 0 at lower left of sheet, so mult by 1000 for mm
                textInfo(0) = CDbl(lnTxt(0)) * 1000 / baseSR
                textInfo(1) = CDbl(lnTxt(1)) * 1000 / baseSR
                lnDbRec = CreateText(Nothing, swText, SectionViewString, textInfo, 3, baseSR, Nothing)
                Call AddBlockArray(bloArray, lnDbRec)
                'and again
                textInfo(0) = CDbl(lnTxt(3)) * 1000 / baseSR
                textInfo(1) = CDbl(lnTxt(4)) * 1000 / baseSR
                lnDbRec = CreateText(Nothing, swText, SectionViewString, textInfo, 3, baseSR, Nothing)
                Call AddBlockArray(bloArray, lnDbRec)
                swText = Nothing
            End If

            ' The block is placed at the last value of textInfo: the second label position when
            ' labels exist, otherwise the second arrow's bpntSC, otherwise the last segment end.
            blockIndex = PutBlock(bloArray, "SectionLine", textInfo, -1)
            bloArray.RemoveAll()
            bloArray = Nothing
            SecInfo = Nothing
            arrowInfo = Nothing
            lnTxt = Nothing
        End If

        oDoView = Nothing
        swSection = Nothing
    End Sub
#End Region

#End Region

End Module
