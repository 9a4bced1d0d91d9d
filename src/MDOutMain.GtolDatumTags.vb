' Exports the geometric tolerance frames and datum tags of one drawing view as output entities,
' grouped into one block per annotation. Each routine walks the view's linked list of annotations
' and reads their arcs, lines, triangles, text and leaders. Every coordinate is scaled from model
' meters by 1000 / viewScaleRatio, and each piece is handed to shared helpers such as PutArcAn,
' PutLineAn and CreateText, whose returned ids are collected in an index array from pDBObj. That
' array is passed to PutBlock and then cleared, and the block id is appended to viewBlkObj when
' one is supplied. Option Strict Off lets the code index the Object arrays returned by the
' SolidWorks API late-bound.
Option Strict Off
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Partial Module MDOutMain

    ''' <summary>
    ''' Emits one "GTOL" block per geometric tolerance in swAView. viewPos is not read here, and
    ''' viewBlkObj may be Nothing, in which case blocks are still built but not collected.
    ''' </summary>
    Public Sub PutGtol(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)

        Dim swAGtol As SolidWorks.Interop.sldworks.Gtol = Nothing
        Dim swFrame As SolidWorks.Interop.sldworks.Frame
        Dim swAnnot As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim myTextFormat As SolidWorks.Interop.sldworks.TextFormat = Nothing

        Dim leaderCount As Long
        Dim hasLeader As Long
        Dim hasExtraLeader As Long
        Dim leadCnt As Long
        Dim leaderSide As Long
        Dim isAttached As Boolean
        Dim hasAllaround As Boolean
        Dim leaderInfo As Object = Nothing
        Dim attachPos As Object = Nothing
        Dim arrowHeadInfo As Object = Nothing
        Dim frameCount As Long
        Dim between2PointsText(2) As String
        Dim leaderStyle As Long
        Dim arcPt1 As Point3
        Dim arcPt2 As Point3
        Dim arcPt3 As Point3
        ' Receives leader values: elements 0 to 5 for an attached gtol, and 6 to 8 as well when it
        ' also has an extra leader; element 9 is never written.
        Dim swProp(9) As Double
        Dim annoLeaderCount As Long

        Dim swGtolText As String = Nothing
        Dim swTextPosition As Object = Nothing
        Dim iRefAttachPosition As Long
        Dim swLinePosition As Object = Nothing
        Dim cffArcArray As Object = Nothing
        Dim iLineExists As Long
        Dim linePt1(2) As Double
        Dim linePt2(2) As Double
        Dim jt As Integer
        Dim textCreate As Long
        Dim i As Long

        Dim leaderRadius As Double
        Dim arcDirection As Boolean
        Dim midArc As Long

        Dim myGtolArray As Object = Nothing
        Dim textData As Long
        Dim wBlock As Long
        Dim inv As Boolean
        Dim dist_String As String

        swAGtol = swAView.GetFirstGTOL()

        ' With no gtol in the view there is nothing to emit, so the routine returns before any
        ' index array is made.
        If IsNothing(swAGtol) Then Exit Sub

        Do While Not IsNothing(swAGtol)
            hasAllaround = swAGtol.GetAllAround()

            ' Leader state is reset on each pass so a detached gtol does not inherit the counts of
            ' the previous one.
            hasLeader = 0
            leadCnt = 0
            isAttached = swAGtol.IsAttached()
            hasExtraLeader = swAGtol.HasExtraLeader()

            ' hasLeader encodes 0 for detached, 2 for attached and 3 for attached with an extra
            ' leader; leadCnt is the matching number of trailing lines left out of the line loop
            ' below.
            If isAttached Then
                hasLeader = 2
                leadCnt = 1
                ' The Boolean from HasExtraLeader is stored in a Long (True becomes -1), so this
                ' test is simply non-zero.
                If hasExtraLeader Then
                    hasLeader = 3
                    leadCnt = 2
                End If
                attachPos = swAGtol.GetAttachPos()
            End If

            leaderSide = swAGtol.GetLeaderSide()
            leaderCount = swAGtol.GetLeaderCount()
            leaderInfo = swAGtol.GetLeaderInfo()

            ' leaderInfo is indexed only for attached gtols, and its first six elements are
            ' converted to Double.
            If hasLeader > 0 Then
                For i = 0 To 5
                    swProp(i) = CDbl(leaderInfo(i))
                Next
            End If

            If hasLeader = 3 Then
                For i = 6 To 8
                    swProp(i) = leaderInfo(i)
                Next
            End If
            arrowHeadInfo = swAGtol.GetArrowHeadInfo()

            frameCount = swAGtol.GetFrameCount()
            Dim frameSymbols As Object
            Dim frameDiaSymbols As Object
            For i = 1 To frameCount
                frameSymbols = swAGtol.GetFrameSymbols2(i)
                frameDiaSymbols = swAGtol.GetFrameDiameterSymbols(i)
                If (IsNothing(frameSymbols)) Then
                End If
            Next

            Dim cffHeightNone As Double = swAGtol.GetHeight()

            Dim cffFrameValues As Object
            For i = 1 To frameCount
                cffFrameValues = swAGtol.GetFrameValues(i)
            Next

            If (swAGtol.GetBetweenTwoPoints()) Then
                between2PointsText(0) = swAGtol.GetBetweenTwoPointsText(0)
                between2PointsText(1) = swAGtol.GetBetweenTwoPointsText(1)

            End If
            Dim startBlock As Object = Nothing
            ' A fresh index array per gtol collects every entity id emitted for it and becomes the
            ' member list later passed to PutBlock.
            startBlock = pDBObj.NewIndexArray()

            Dim myTx As String = swAGtol.GetTextFont()

            Dim cffTextCount As Long = swAGtol.GetTextCount()

            Dim ffPoints As Object = swAGtol.GetTextPoint()

            swAnnot = swAGtol.GetAnnotation
            ' Only the annotation's first text format is used for all of its text strings.
            myTextFormat = swAnnot.GetTextFormat(0)

            For i = 0 To cffTextCount - 1
                swGtolText = swAGtol.GetTextAtIndex(i)
                Dim bottomAngle As Double = swAGtol.GetTextAngleAtIndex(i)
                swTextPosition = swAGtol.GetTextPositionAtIndex(i)
                Dim textHeight As Double = swAGtol.GetTextHeightAtIndex(i)
                iRefAttachPosition = swAGtol.GetTextRefPositionAtIndex(i)
                inv = swAGtol.GetTextInvertAtIndex(i)
                ' Model coordinates are meters: a text at x = 0.05 in a view with scale ratio 2
                ' lands at 0.05 * 1000 / 2 = 25.
                linePt1(0) = (swTextPosition(0) * 1000 / viewScaleRatio)
                linePt1(1) = (swTextPosition(1) * 1000 / viewScaleRatio)

                ' GetTextJust turns the text's reference attach position into the justification
                ' passed to CreateText.
                jt = GetTextJust(iRefAttachPosition)
                ' Empty strings are skipped so no zero-length text is created, but linePt1 has
                ' still been overwritten with their position.
                If swGtolText.Length > 0 Then

                    textCreate = CreateText(swAnnot, myTextFormat, swGtolText, linePt1, jt, viewScaleRatio, startBlock)
                    AddBlockArray(startBlock, textCreate)
                End If
            Next

            myTextFormat = Nothing

            Dim geoLeaderNum As Long
            geoLeaderNum = swAnnot.GetLeaderCount()
            leaderStyle = swAnnot.GetLeaderStyle()

            ' The leader count and style come from the annotation, while each leader is fetched
            ' from the gtol with GetLeaderAtIndex2 and drawn by PutAnnoLeader into the same block.
            If geoLeaderNum > 0 Then
                For i = 0 To geoLeaderNum - 1
                    textCreate = PutAnnoLeader(swAGtol.GetLeaderAtIndex2(i), leaderStyle, swAnnot, viewScaleRatio)
                    AddBlockArray(startBlock, textCreate)
                Next
            End If

            For i = 0 To swAGtol.GetArcCount() - 1
                cffArcArray = swAGtol.GetArcAtIndex(i)

                ' Each arc array holds three points with x and y at offsets 1-2, 4-5 and 7-8, and
                ' a direction flag at offset 10.
                arcPt1.x = (cffArcArray(1) * 1000 / viewScaleRatio)
                arcPt1.y = (cffArcArray(2) * 1000 / viewScaleRatio)
                arcPt2.x = (cffArcArray(4) * 1000 / viewScaleRatio)
                arcPt2.y = (cffArcArray(5) * 1000 / viewScaleRatio)
                arcPt3.x = (cffArcArray(7) * 1000 / viewScaleRatio)
                arcPt3.y = (cffArcArray(8) * 1000 / viewScaleRatio)

                ' The radius is the distance from the first to the third point; for example, (30,
                ' 40) and (0, 0) give sqrt(900 + 1600) = 50.
                leaderRadius = Math.Sqrt(((arcPt1.x - arcPt3.x) ^ 2) + ((arcPt1.y - arcPt3.y) ^ 2))
                arcDirection = cffArcArray(10)
                ' PutAnnotDbAttr is called with the annotation before every arc and every line is
                ' emitted, here and in the line loop.
                PutAnnotDbAttr(swAnnot)
                textCreate = PutArcAn(arcPt1, arcPt2, arcPt3, leaderRadius, arcDirection, viewScaleRatio)
                AddBlockArray(startBlock, textCreate)
            Next

            ' The loop stops leadCnt lines short of the count. With 6 lines and an attached gtol
            ' that has an extra leader, leadCnt is 2 and only indexes 0 to 3 are emitted; a
            ' detached gtol emits all of its lines.
            For i = 0 To swAGtol.GetLineCount() - 1 - leadCnt
                iLineExists = 1
                swLinePosition = swAGtol.GetLineAtIndex(i)
                ' Line arrays follow the arc layout: start x and y at offsets 1-2, end x and y at
                ' offsets 4-5.
                linePt1(0) = (swLinePosition(1) * 1000 / viewScaleRatio)
                linePt1(1) = (swLinePosition(2) * 1000 / viewScaleRatio)
                linePt2(0) = (swLinePosition(4) * 1000 / viewScaleRatio)
                linePt2(1) = (swLinePosition(5) * 1000 / viewScaleRatio)
                PutAnnotDbAttr(swAnnot)
                textCreate = PutLineAn(linePt1(0), linePt1(1), linePt2(0), linePt2(1), viewScaleRatio)
                AddBlockArray(startBlock, textCreate)
            Next

            For i = 0 To swAGtol.GetTriangleCount() - 1
                Dim cffTri As Object = swAGtol.GetTriangleAtIndex(i)
            Next

            For i = 0 To swAGtol.GetArrowHeadCount() - 1
                Dim cffAHead As Object = swAGtol.GetArrowHeadAtIndex(i)
            Next

            Dim isCompositeFrame As Boolean = swAGtol.GetCompositeFrame()
            Dim strDatumIdentifier As String = swAGtol.GetDatumIdentifier()
            Dim ptnDefaultBkHght As Double = 0

            Dim val4Options As String = ""
            swAGtol.GetPTZHeight2(1, 1, inv, val4Options)
            ' linePt1 is the insertion point and holds whatever was written to it last: the start
            ' of the last emitted line, otherwise the last text position, otherwise values left
            ' from an earlier gtol or zeros.
            textCreate = PutBlock(startBlock, "GTOL", linePt1, -1)

            ' The array is cleared only after PutBlock has consumed it; clearing first would hand
            ' PutBlock an empty member list.
            startBlock.RemoveAll()
            If Not IsNothing(viewBlkObj) Then
                AddBlockArray(viewBlkObj, textCreate)
            End If

            startBlock = Nothing

            ' Advances along the view's gtol chain, and Nothing ends the loop.
            swAGtol = swAGtol.GetNextGTOL()
            If IsNothing(swAGtol) Then
                Exit Do
            End If

        Loop
        ' References to the COM objects and arrays are dropped once the walk ends.
        myGtolArray = Nothing
        arrowHeadInfo = Nothing
        leaderInfo = Nothing
        swTextPosition = Nothing
        cffArcArray = Nothing
        swLinePosition = Nothing
        myTextFormat = Nothing
        swAnnot = Nothing
        swAGtol = Nothing
    End Sub

    ''' <summary>
    ''' Emits one "Datum" block per datum tag in swAView, inserted at the annotation position.
    ''' viewPos is not read, and viewBlkObj may be Nothing.
    ''' </summary>
    Public Sub PutDatumTag(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        Dim swDatumTag As SolidWorks.Interop.sldworks.DatumTag = Nothing
        Dim vObj As Object = Nothing
        Dim swTextPosition As Object = Nothing
        Dim swAnnotation As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim myTextFormat As SolidWorks.Interop.sldworks.TextFormat = Nothing
        Dim myDatum As Object = Nothing
        Dim myDatumPos(2) As Double
        Dim lineStart(2) As Double
        Dim lineEnd(2) As Double
        Dim secondLineEnd(2) As Double
        Dim datumType As Integer
        Dim i As Long
        Dim datumAr As Long
        Dim lineAr As Long
        Dim triangleAr As Long
        Dim arrowAr As Long
        Dim textNum As Long

        Dim arcPosArr As Object = Nothing
        Dim linePosArr As Object = Nothing
        Dim trianglePosArr As Object = Nothing
        Dim arrowPos As Object = Nothing
        Dim textPos As Object = Nothing

        Dim datumArcPt1 As Point3
        Dim datumArcPt2 As Point3
        Dim datumArcPt3 As Point3
        Dim datumArcRadius As Double
        Dim datumArcDirection As Boolean
        Dim datumArcMCount As Long

        Dim myDatumGroup As Object = Nothing

        Dim textJust As Long
        Dim textCreate As Long
        Dim textHeight As Double
        Dim inv As Boolean
        Dim bottomAngle As Double
        Dim refAttachPosition As Long
        Dim textString As String

        Dim textData As Long

        swDatumTag = swAView.GetFirstDatumTag()

        If (IsNothing(swDatumTag)) Then
            Exit Sub
        End If
        datumType = 0
        Do While (Not IsNothing(swDatumTag))
            datumType = swDatumTag.GetDisplayStyle()

            If (datumType = 1) Then
                Dim attachpoint As Boolean = swDatumTag.Shoulder

            ElseIf (datumType = 2) Then
                Dim lp As Long = swDatumTag.LeaderOrientation
            End If

            swAnnotation = swDatumTag.GetAnnotation()
            vObj = swAnnotation.GetPosition()

            ' The annotation position, scaled like every other coordinate, becomes the block
            ' insertion point, unlike PutGtol, which reuses the last line or text point.
            myDatumPos(0) = CDbl(vObj(0)) * 1000 / viewScaleRatio
            myDatumPos(1) = CDbl(vObj(1)) * 1000 / viewScaleRatio

            Dim filledTriangle As Boolean = swDatumTag.FilledTriangle

            Dim forceShoulder As Boolean = swDatumTag.ForcedShoulder

            Dim datLabel As String = swDatumTag.GetLabel()

            Dim datumArcCount As Long = swDatumTag.GetArcCount()
            Dim datumLineCount As Long = swDatumTag.GetLineCount()
            Dim datumTriangleCount As Long = swDatumTag.GetTriangleCount()
            Dim datumArrowCount As Long = swDatumTag.GetArrowHeadCount()
            Dim textCount As Long = swDatumTag.GetTextCount()

            Dim startBlock As Object = Nothing
            ' A new index array per tag keeps each datum's entities in its own block.
            startBlock = pDBObj.NewIndexArray()

            For i = 0 To datumArcCount - 1

                arcPosArr = swDatumTag.GetArcAtIndex(i)

                ' Arc arrays use the same layout as in PutGtol: points at offsets 1-2, 4-5 and
                ' 7-8, and the direction flag at offset 10.
                datumArcPt1.x = CDbl(arcPosArr(1)) * 1000 / viewScaleRatio
                datumArcPt1.y = CDbl(arcPosArr(2)) * 1000 / viewScaleRatio
                datumArcPt2.x = CDbl(arcPosArr(4)) * 1000 / viewScaleRatio
                datumArcPt2.y = CDbl(arcPosArr(5)) * 1000 / viewScaleRatio
                datumArcPt3.x = CDbl(arcPosArr(7)) * 1000 / viewScaleRatio
                datumArcPt3.y = CDbl(arcPosArr(8)) * 1000 / viewScaleRatio

                datumArcRadius = Math.Sqrt(((datumArcPt1.x - datumArcPt3.x) ^ 2) + ((datumArcPt1.y - datumArcPt3.y) ^ 2))
                datumArcDirection = arcPosArr(10)
                PutAnnotDbAttr(swAnnotation)
                datumAr = PutArcAn(datumArcPt1, datumArcPt2, datumArcPt3, datumArcRadius, datumArcDirection, viewScaleRatio)
                AddBlockArray(startBlock, datumAr)
            Next

            For i = 0 To datumLineCount - 1

                linePosArr = swDatumTag.GetLineAtIndex(i)
                lineStart(0) = CDbl(linePosArr(1)) * 1000 / viewScaleRatio
                lineStart(1) = CDbl(linePosArr(2)) * 1000 / viewScaleRatio
                lineEnd(0) = CDbl(linePosArr(4)) * 1000 / viewScaleRatio
                lineEnd(1) = CDbl(linePosArr(5)) * 1000 / viewScaleRatio
                PutAnnotDbAttr(swAnnotation)
                datumAr = PutLineAn(lineStart(0), lineStart(1), lineEnd(0), lineEnd(1), viewScaleRatio)
                AddBlockArray(startBlock, datumAr)
            Next

            For i = 0 To datumTriangleCount - 1

                Dim pDBObjAryCount As Object
                trianglePosArr = swDatumTag.GetTriangleAtIndex(i)

                ' Triangle arrays hold three vertices at offsets 0-1, 3-4 and 6-7, with no leading
                ' element unlike arcs and lines, and a flag at offset 9.
                lineStart(0) = CDbl(trianglePosArr(0)) * 1000 / viewScaleRatio
                lineStart(1) = CDbl(trianglePosArr(1)) * 1000 / viewScaleRatio
                lineEnd(0) = CDbl(trianglePosArr(3)) * 1000 / viewScaleRatio
                lineEnd(1) = CDbl(trianglePosArr(4)) * 1000 / viewScaleRatio
                secondLineEnd(0) = CDbl(trianglePosArr(6)) * 1000 / viewScaleRatio
                secondLineEnd(1) = CDbl(trianglePosArr(7)) * 1000 / viewScaleRatio
                inv = trianglePosArr(9)

                PutAnnotDbAttr(swAnnotation)

                ' When the flag is set, the three edges go into one sub-entity group that
                ' pDBObj.putPaint turns into a single id. Otherwise each edge becomes a separate
                ' PutLineAn line, adding three ids to the block.
                If inv = True Then
                    myDatumGroup = pDBObj.NewSubEntGrp()
                    triangleAr = myDatumGroup.AddLine(lineStart, lineEnd)
                    triangleAr = myDatumGroup.AddLine(lineEnd, secondLineEnd)
                    triangleAr = myDatumGroup.AddLine(secondLineEnd, lineStart)
                    triangleAr = pDBObj.putPaint(myDatumGroup)
                    AddBlockArray(startBlock, triangleAr)

                    ' The group is emptied and released after its id is recorded, so the next
                    ' filled triangle starts from a new group.
                    myDatumGroup.RemoveAll()
                    myDatumGroup = Nothing
                Else
                    triangleAr = PutLineAn(lineStart(0), lineStart(1), lineEnd(0), lineEnd(1), viewScaleRatio)
                    AddBlockArray(startBlock, triangleAr)
                    triangleAr = PutLineAn(lineEnd(0), lineEnd(1), secondLineEnd(0), secondLineEnd(1), viewScaleRatio)
                    AddBlockArray(startBlock, triangleAr)
                    triangleAr = PutLineAn(secondLineEnd(0), secondLineEnd(1), lineStart(0), lineStart(1), viewScaleRatio)
                    AddBlockArray(startBlock, triangleAr)
                End If
            Next

            For i = 0 To datumArrowCount - 1
                arrowPos = swDatumTag.GetArrowHeadAtIndex(i)
                arrowAr = arrowPos(8)
            Next

            ' The text format is fetched only when there is text, and the first format serves
            ' every string of the tag.
            If textCount > 0 Then
                myTextFormat = swAnnotation.GetTextFormat(0)

                For i = 0 To textCount - 1
                    textHeight = (swDatumTag.GetTextHeightAtIndex(i)) * 1000 / viewScaleRatio
                    inv = swDatumTag.GetTextInvertAtIndex(i)
                    bottomAngle = swDatumTag.GetTextAngleAtIndex(i)
                    refAttachPosition = swDatumTag.GetTextRefPositionAtIndex(i)
                    textString = swDatumTag.GetTextAtIndex(i)
                    textPos = swDatumTag.GetTextPositionAtIndex(i)

                    lineStart(0) = CDbl(textPos(0)) * 1000 / viewScaleRatio
                    lineStart(1) = CDbl(textPos(1)) * 1000 / viewScaleRatio
                    textJust = GetTextJust(refAttachPosition)

                    ' Only non-empty strings produce text; CreateText receives the format, string,
                    ' scaled position and justification, not the height, angle or invert values
                    ' read above.
                    If textString.Length > 0 Then
                        textCreate = CreateText(swAnnotation, myTextFormat, textString, lineStart, textJust, viewScaleRatio, startBlock)
                        AddBlockArray(startBlock, textCreate)
                    End If
                Next
                myTextFormat = Nothing
            End If

            'データムのブロックを作成
            textData = PutBlock(startBlock, "Datum", myDatumPos, -1)

            ' As in PutGtol, the member array is cleared only after PutBlock has used it.
            startBlock.RemoveAll()
            If Not IsNothing(viewBlkObj) Then
                AddBlockArray(viewBlkObj, textData)
            End If
            startBlock = Nothing

            ' Moves to the next datum tag of the view, and Nothing ends the loop.
            swDatumTag = swDatumTag.GetNext()
            If IsNothing(swDatumTag) Then
                Exit Do
            End If
        Loop

        arcPosArr = Nothing
        linePosArr = Nothing
        trianglePosArr = Nothing
        arrowPos = Nothing
        textPos = Nothing
        vObj = Nothing
        myTextFormat = Nothing
        swAnnotation = Nothing
        myDatumGroup = Nothing
        swDatumTag = Nothing
    End Sub

End Module
