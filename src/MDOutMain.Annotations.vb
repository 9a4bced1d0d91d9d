' Converts annotations of a SolidWorks drawing view into drawing entities in pDBObj. It covers
' surface finish symbols, cosmetic threads and dowel pin symbols, walking each kind with GetFirst…
' and GetNext. Coordinates are read from the API's double arrays and multiplied by 1000 / the
' scale ratio, so a point at 0.05 m with a ratio of 2 lands at 25. Geometry is written through
' PutLineAn, PutArcAn, PutArrowHead, CreateText and pDBObj.putSpln, and each returned reference is
' gathered with AddBlockArray. CreateAnnotations is the entry point; it runs every annotation
' writer for one view in a fixed order.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdocumentmgr

Partial Module MDOutMain
    '**********
    'Public Sub PutSFSymbol
    'Desc. : Abstract SFSymbols from view
    '**********
    Public Sub PutSFSymbol(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        ' Each surface finish symbol becomes its own block. Its lines, arcs, arrow heads and texts
        ' are collected in pLnIdx, wrapped by PutBlock as an "SF" block, and that block is then
        ' added to the view block.
        Dim swSFSymbol As SFSymbol = Nothing
        Dim swAnnot As Annotation = Nothing
        Dim swText As TextFormat = Nothing
        Dim sfLineCode As LineCodeInfo
        Dim lct As Long, iat As Long
        Dim lctLdr As Long, lctArw As Long
        Dim pLine As Object = Nothing, swArc As Object = Nothing, pTxtPos As Object = Nothing
        Dim dSrc(2) As Double, dDst(2) As Double
        Dim swSrcArc As Point3, swCntArc As Point3, swDstArc As Point3
        Dim dArcRad As Double
        Dim lDefArc As Boolean
        Dim pLnIdx As Object
        Dim lStyle As Long
        Dim iAnnLdr As Long, iMltJogLdr As Long
        Dim iDirLay As Long
        Dim iCntTexts As Long
        Dim iRefPos As Integer
        Dim lTxtJust As Integer
        Dim sTxt As String
        Dim lWdRef As Long

        swSFSymbol = swAView.GetFirstSFSymbol
        If IsNothing(swSFSymbol) Then
            Exit Sub
        End If
        While Not IsNothing(swSFSymbol)
            swAnnot = swSFSymbol.GetAnnotation

            sfLineCode.nOriantation = swSFSymbol.Orientation
            sfLineCode.Angle = swSFSymbol.GetAngle
            sfLineCode.AllAround = swSFSymbol.GetSymbolAllAround
            sfLineCode.Type = swSFSymbol.GetSymbol

            ' A new index array is made for each symbol and emptied and released at the end of the
            ' pass, so entities of one symbol never reach the next symbol's block.
            pLnIdx = pDBObj.NewIndexArray
            'Start Put Blocks
            lct = swSFSymbol.GetLineCount  ' for Lines Count
            ' Called once per symbol, before any of its lines, arcs, arrow heads or texts are
            ' written.
            PutAnnotDbAttr(swAnnot)  'for Color
            For iat = 0 To lct - 1
                pLine = swSFSymbol.GetLineAtIndex(iat)
                ' In this symbol's line array the start x,y sit at elements 1-2 and the end x,y at
                ' 4-5. For example, pLine(1) = 0.01 with a ratio of 1 gives 10.
                dSrc(0) = CDbl(pLine(1)) * 1000 / viewScaleRatio
                dSrc(1) = CDbl(pLine(2)) * 1000 / viewScaleRatio
                dDst(0) = CDbl(pLine(4)) * 1000 / viewScaleRatio
                dDst(1) = CDbl(pLine(5)) * 1000 / viewScaleRatio
                lStyle = 2
                lWdRef = PutLineAn(dSrc(0), dSrc(1), dDst(0), dDst(1), viewScaleRatio)
                Call AddBlockArray(pLnIdx, lWdRef)
            Next

            lct = swSFSymbol.GetArcCount  ' for Arcs Count
            For iat = 0 To lct - 1
                swArc = swSFSymbol.GetArcAtIndex(iat)
                ' The symbol's own arc array puts the start at 1-2, the end at 4-5, the centre at
                ' 7-8 and the direction flag at 10. This layout differs from the display-data
                ' arrays read for threads and dowels.
                swSrcArc.x = CDbl(swArc(1)) * 1000 / viewScaleRatio
                swSrcArc.y = CDbl(swArc(2)) * 1000 / viewScaleRatio

                swDstArc.x = CDbl(swArc(4)) * 1000 / viewScaleRatio
                swDstArc.y = CDbl(swArc(5)) * 1000 / viewScaleRatio

                swCntArc.x = CDbl(swArc(7)) * 1000 / viewScaleRatio
                swCntArc.y = CDbl(swArc(8)) * 1000 / viewScaleRatio

                ' The radius is the distance from start to centre; a start at (10,0) with the
                ' centre at (0,0) gives 10.
                dArcRad = Math.Sqrt((swSrcArc.x - swCntArc.x) ^ 2 + (swSrcArc.y - swCntArc.y) ^ 2)

                lDefArc = swArc(10)

                lWdRef = PutArcAn(swSrcArc, swDstArc, swCntArc, dArcRad, lDefArc, viewScaleRatio)
                Call AddBlockArray(pLnIdx, lWdRef)
            Next

            'For Leader
            lctLdr = swSFSymbol.GetLeaderCount

            iAnnLdr = swAnnot.GetLeaderCount
            iMltJogLdr = swAnnot.GetMultiJogLeaderCount
            lStyle = swAnnot.GetLeaderStyle

            If lctLdr > 0 And iAnnLdr > 0 Then
                For iat = 0 To lctLdr - 1
                    pLine = swSFSymbol.GetLeaderAtIndex(iat)
                Next
            End If

            lctArw = swSFSymbol.GetArrowHeadCount

            ' Arrow heads are written only when the annotation has no multi-jog leaders; with one
            ' or more, this symbol gets none.
            If iMltJogLdr = 0 Then
                For iat = 0 To lctArw - 1
                    lWdRef = PutArrowHead(swSFSymbol.GetArrowHeadAtIndex(iat), swAnnot, viewScaleRatio)
                    Call AddBlockArray(pLnIdx, lWdRef)
                Next
            End If

            iDirLay = swSFSymbol.GetDirectionOfLay
            iCntTexts = swSFSymbol.GetTextCount
            If iCntTexts > 0 Then

                ' The annotation's first text format is used for every text of the symbol.
                swText = swAnnot.GetTextFormat(0)
                For iat = 0 To iCntTexts - 1


                    '''''''''''''''''' Creating text in drawing view
                    sTxt = swSFSymbol.GetTextAtIndex(iat)
                    iRefPos = swSFSymbol.GetTextRefPositionAtIndex(iat)

                    pTxtPos = swSFSymbol.GetTextPositionAtIndex(iat)
                    ' dSrc is reused for the text position. After the loop it holds the last
                    ' text's position, which PutBlock takes as the insertion point. With no texts,
                    ' it still holds the start of the last line written above.
                    dSrc(0) = CDbl(pTxtPos(0)) * 1000 / viewScaleRatio
                    dSrc(1) = CDbl(pTxtPos(1)) * 1000 / viewScaleRatio

                    ' GetTextJust turns the reference position into the justification passed to
                    ' CreateText.
                    lTxtJust = GetTextJust(iRefPos)
                    ' Empty strings are skipped, so no text entity or block entry is made for
                    ' them.
                    If sTxt.Length > 0 Then
                        lWdRef = CreateText(swAnnot, swText, sTxt, dSrc, lTxtJust, viewScaleRatio, pLnIdx)
                        Call AddBlockArray(pLnIdx, lWdRef)
                    End If
                Next
                swText = Nothing
            End If

            ' The block gathers everything in pLnIdx and is placed at dSrc, as explained at the
            ' text loop.
            lWdRef = PutBlock(pLnIdx, "SF", dSrc, -1)
            Call pLnIdx.RemoveAll
            ' With no view block, the SF block is still written but is not added to any view
            ' block.
            If Not IsNothing(viewBlkObj) Then
                Call AddBlockArray(viewBlkObj, lWdRef)
            End If
            pLnIdx = Nothing

            swSFSymbol = swSFSymbol.GetNext
        End While

        pTxtPos = Nothing
        swArc = Nothing
        pLine = Nothing
        swText = Nothing
        swAnnot = Nothing
        swSFSymbol = Nothing
    End Sub

    '**********
    'Public Sub PutCThread
    'Desc. : Abstract cosmetic threads from view
    '**********
    Public Sub PutCThread(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        ' For each cosmetic thread, every arc of its display data is written. It goes out either
        ' as a true arc or as a spline through points spaced 10° apart, and each result is added
        ' to viewBlkObj when one is given.
        Dim swCThread As CThread = Nothing
        Dim swDispData As DisplayData = Nothing
        Dim swAnnote As Annotation = Nothing
        Dim swXFormObj As Object = Nothing
        Dim i As Integer
        Dim lCtRegArc As Integer, iRegArc As Integer
        Dim swRegArc As Object = Nothing
        Dim swBasPt As Point3 = Nothing
        Dim swSrcPt As Point3, swDstPt As Point3, swCntPt As Point3
        Dim dSrcAng As Double, dDstAng As Double, dDltAng As Double
        Dim dArcRad As Double
        Dim dDltPx As Double, dDltPy As Double
        Dim dArcDlt As Double
        Dim lCtLine As Long, lLastPnt As Long, iInitAng As Integer
        Dim dNewPntsCrd() As Double
        Dim lRval As Long
        Dim lDefArc As Boolean
        Dim isCallout As Boolean

        swCThread = swAView.GetFirstCThread

        If IsNothing(swCThread) Then
            Exit Sub
        End If

        ' The transform is fetched once for all threads. Its elements 0, 1, 3 and 4 act as a 2x2
        ' matrix applied to every point offset from the arc centre.
        swXFormObj = GetXFormObj()

        While Not IsNothing(swCThread)
            swDispData = swCThread.GetDisplayData

            swAnnote = swCThread.GetAnnotation

            If Not IsNothing(swDispData) Then
                lCtRegArc = swDispData.GetArcCount
                If lCtRegArc > 0 Then
                    For iRegArc = 0 To lCtRegArc - 1
                        swRegArc = swDispData.GetArcAtIndex2(iRegArc)
                        ' Elements 4–5 give the start, 7–8 the end and 10–11 the centre (swCntPt),
                        ' all scaled by 1000 / viewScaleRatio.
                        swSrcPt.x = swRegArc(4) * 1000 / viewScaleRatio
                        swSrcPt.y = swRegArc(5) * 1000 / viewScaleRatio

                        swDstPt.x = swRegArc(7) * 1000 / viewScaleRatio
                        swDstPt.y = swRegArc(8) * 1000 / viewScaleRatio

                        swCntPt.x = swRegArc(10) * 1000 / viewScaleRatio
                        swCntPt.y = swRegArc(11) * 1000 / viewScaleRatio

                        dArcRad = Math.Sqrt((swSrcPt.x - swCntPt.x) ^ 2 + (swSrcPt.y - swCntPt.y) ^ 2)

                        'calc
                        If Math.Round(swRegArc(13), 8) = 0 And Math.Round(swRegArc(14), 8) = 0 Then
                            ' Reached when elements 13 and 14 both round to zero at 8 places. The
                            ' arc is then written directly, with its direction taken from element
                            ' 16; otherwise it is approximated by points below.
                            lDefArc = swRegArc(16)
                            Call PutAnnotDbAttr(swAnnote)  'for Color & Line Name
                            lRval = PutArcAn(swSrcPt, swDstPt, swCntPt, dArcRad, lDefArc, viewScaleRatio)
                        Else
                            If Math.Round(swSrcPt.x, 8) = Math.Round(swDstPt.x, 8) And Math.Round(swSrcPt.y, 8) = Math.Round(swDstPt.y, 8) Then
                                ' Start and end match to 8 places, so the arc is treated as a full
                                ' circle: 36 points from angle 0 in 10° steps covers 360°.
                                lCtLine = 36
                                iInitAng = 1

                                dSrcAng = 0.0
                                dDltAng = 10.0 * Math.PI / 180.0 '10 degs Angle Division
                            Else
                                'Angle Start
                                dDltPx = swSrcPt.x - swCntPt.x
                                dDltPy = swSrcPt.y - swCntPt.y
                                ' The start and end angles are measured around the centre with
                                ' AngleCalc, in radians, since the code compares them against 2π.
                                dSrcAng = AngleCalc(dDltPx, dDltPy)

                                'Angle End
                                dDltPx = swDstPt.x - swCntPt.x
                                dDltPy = swDstPt.y - swCntPt.y
                                dDstAng = AngleCalc(dDltPx, dDltPy)

                                dDltAng = 10.0 * Math.PI / 180.0 '10 degs Angle Division
                                ' Equal start and end angles are also treated as a full circle.
                                If dSrcAng - dDstAng = 0 Then
                                    lCtLine = 36
                                    iInitAng = 1
                                Else
                                    ' When the start angle is past the end, 2π is added to the end
                                    ' so the sweep is positive. For example, a start of 6.0 and an
                                    ' end of 0.5 become 6.0 and 6.78, a sweep of about 0.78 rad.
                                    If dSrcAng > dDstAng Then
                                        dDstAng = dDstAng + 2 * Math.PI
                                    End If

                                    ' The point count is the ceiling of sweep / 10° plus the end
                                    ' point. A 95° sweep gives 9.5, so there are 11 points: 0° to
                                    ' 90° in 10° steps, then the exact end point.
                                    dArcDlt = (dDstAng - dSrcAng) / dDltAng
                                    lCtLine = Int(dArcDlt)
                                    If dArcDlt - lCtLine > 0 Then
                                        lCtLine = lCtLine + 1
                                    End If
                                    lCtLine = lCtLine + 1
                                    iInitAng = 0
                                End If
                            End If
                            ' A full circle takes all lCtLine points from Polar3. A partial arc
                            ' takes points 0 to lCtLine-2 from Polar3, and the last slot gets the
                            ' exact end point below. ReDim(n) makes n+1 elements, so one element
                            ' beyond the used 2*lCtLine stays spare.
                            If iInitAng = 1 Then
                                lLastPnt = lCtLine - 1
                                ReDim dNewPntsCrd(lCtLine * 2)
                            Else
                                lLastPnt = lCtLine - 2
                                ReDim dNewPntsCrd(lCtLine * 2)
                            End If

                            For i = 0 To lLastPnt
                                ' Polar3 gives an offset at the arc's radius and the stepped
                                ' angle. The offset is passed through the transform and then
                                ' shifted by the centre.
                                swBasPt = Polar3(dArcRad, dSrcAng + dDltAng * i)

                                dDltPx = swBasPt.X * swXFormObj(0) + swBasPt.Y * swXFormObj(3)
                                dDltPy = swBasPt.X * swXFormObj(1) + swBasPt.Y * swXFormObj(4)

                                dNewPntsCrd(i * 2) = dDltPx + swCntPt.x
                                dNewPntsCrd(i * 2 + 1) = dDltPy + swCntPt.y
                            Next

                            If iInitAng = 0 Then
                                ' Writing the exact end point keeps the last segment from
                                ' overshooting. In the 95° case the points run 0° to 90°, and the
                                ' last one is placed at 95°.
                                dDltPx = (swDstPt.x - swCntPt.x) * swXFormObj(0) + (swDstPt.y - swCntPt.y) * swXFormObj(3)
                                dDltPy = (swDstPt.x - swCntPt.x) * swXFormObj(1) + (swDstPt.y - swCntPt.y) * swXFormObj(4)
                                dNewPntsCrd((lCtLine - 1) * 2) = dDltPx + swCntPt.x
                                dNewPntsCrd((lCtLine - 1) * 2 + 1) = dDltPy + swCntPt.y
                            End If

                            Call PutAnnotDbAttr(swAnnote)  'for Color & Line Name
                            If iInitAng = 1 Then
                                ' The full-circle case passes 1 as the last argument and the
                                ' open-arc case passes 0.
                                lRval = pDBObj.putSpln(lCtLine, dNewPntsCrd, 1)
                            Else
                                lRval = pDBObj.putSpln(lCtLine, dNewPntsCrd, 0)
                            End If
                            dNewPntsCrd = Nothing
                        End If

                        If Not IsNothing(viewBlkObj) Then
                            Call AddBlockArray(viewBlkObj, lRval)
                        End If
                        swRegArc = Nothing
                    Next
                End If
            End If
            isCallout = swCThread.ThreadCallout

            swCThread = swCThread.GetNext()
            ' The jump to cleanup ends the loop the same way the While test would.
            If IsNothing(swCThread) Then
                GoTo errorCatch
            End If
        End While

errorCatch:
        swAnnote = Nothing
        swDispData = Nothing
        swCThread = Nothing
        swXFormObj = Nothing
    End Sub

    '**********
    'Public Sub PutDowelSym
    'Desc. : Abstract dowel pin symbols from view
    '**********
    Public Sub PutDowelSym(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        ' Each dowel pin symbol is written from its annotation's display data: its lines, then its
        ' arcs, each added to the view block when one is given.
        Dim swDowelSym As DowelSymbol = Nothing
        Dim swAnnot As Annotation = Nothing
        Dim swDispData As DisplayData = Nothing
        Dim pLine As Object = Nothing, swArc As Object = Nothing
        Dim dSrc(2) As Double, dDst(2) As Double
        Dim swSrcPt As Point3, swDstPt As Point3, swCntPt As Point3
        Dim dArcRad As Double
        Dim lDefArc As Boolean
        Dim iat As Long
        Dim lWdRef As Long

        swDowelSym = swAView.GetFirstDowelSymbol
        While Not IsNothing(swDowelSym)
            swAnnot = swDowelSym.GetAnnotation
            ' A symbol whose annotation gives no display data is skipped whole. Otherwise the
            ' attribute call is made once, before its lines and arcs.
            swDispData = swAnnot.GetDisplayData
            If Not IsNothing(swDispData) Then
                PutAnnotDbAttr(swAnnot)  'for Color & Line Name
                For iat = 0 To swDispData.GetLineCount - 1
                    pLine = swDispData.GetLineAtIndex3(iat)
                    ' Elements 4-5 and 7-8 are the start and end x,y, in metres on the sheet.
                    dSrc(0) = CDbl(pLine(4)) * 1000 / viewScaleRatio
                    dSrc(1) = CDbl(pLine(5)) * 1000 / viewScaleRatio
                    dDst(0) = CDbl(pLine(7)) * 1000 / viewScaleRatio
                    dDst(1) = CDbl(pLine(8)) * 1000 / viewScaleRatio
                    lWdRef = PutLineAn(dSrc(0), dSrc(1), dDst(0), dDst(1), viewScaleRatio)
                    Call AddBlockArray(viewBlkObj, lWdRef)
                Next
                For iat = 0 To swDispData.GetArcCount - 1
                    swArc = swDispData.GetArcAtIndex2(iat)
                    ' Start at 4-5, end at 7-8, centre at 10-11 and the direction at 16, as for
                    ' cosmetic threads.
                    swSrcPt.x = CDbl(swArc(4)) * 1000 / viewScaleRatio
                    swSrcPt.y = CDbl(swArc(5)) * 1000 / viewScaleRatio
                    swDstPt.x = CDbl(swArc(7)) * 1000 / viewScaleRatio
                    swDstPt.y = CDbl(swArc(8)) * 1000 / viewScaleRatio
                    swCntPt.x = CDbl(swArc(10)) * 1000 / viewScaleRatio
                    swCntPt.y = CDbl(swArc(11)) * 1000 / viewScaleRatio
                    ' As for threads, the radius is the distance from the start point to the
                    ' centre.
                    dArcRad = Math.Sqrt((swSrcPt.x - swCntPt.x) ^ 2 + (swSrcPt.y - swCntPt.y) ^ 2)
                    lDefArc = swArc(16)
                    lWdRef = PutArcAn(swSrcPt, swDstPt, swCntPt, dArcRad, lDefArc, viewScaleRatio)
                    Call AddBlockArray(viewBlkObj, lWdRef)
                Next
            End If
            swDowelSym = swDowelSym.GetNext
        End While

        pLine = Nothing
        swArc = Nothing
        swDispData = Nothing
        swAnnot = Nothing
        swDowelSym = Nothing
    End Sub

    '**********
    'Desc. : Create annotations of view
    'Arg. : ByVal swAView As View, ByVal viewPos, ByVal viewBlkObj, ByVal viewSR As Double, ByVal baseSR As Double
    '**********
    Public Sub CreateAnnotations(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewSR As Double, ByVal baseSR As Double)
        Dim edAnnTxtRelSR As Double

        'Texts
        edAnnTxtRelSR = baseSR

        ' Texts are written first and dimensions last. Every writer except centre marks, centre
        ' lines and dimensions receives baseSR as its scale ratio. Those writers therefore divide
        ' their coordinates by baseSR even when the view's own ratio, viewSR, differs.
        PutTexts(swAView, viewBlkObj, edAnnTxtRelSR)
        PutCenterMark(swAView, viewPos, viewBlkObj, viewSR, baseSR)
        PutCenterLine(swAView, viewPos, viewBlkObj, viewSR, baseSR)
        PutTableAnnotation(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutGtol(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutDatumTag(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutDatumTargetSym(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutDowelSym(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutMultiJogLeader(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutWeldSymbol(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutSFSymbol(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutCThread(swAView, viewPos, viewBlkObj, edAnnTxtRelSR)
        PutDimensions(swAView, viewBlkObj, viewSR, baseSR)
    End Sub
End Module
