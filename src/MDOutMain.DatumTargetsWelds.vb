' Converts three kinds of SolidWorks drawing annotations in one view (datum target symbols,
' multi-jog leaders and weld symbols) into entities in an output database through pDBObj and the
' helpers PutLineAn, PutArcAn, PutArrowHead and CreateText. Each procedure starts from the view's
' first item of its kind, moves on with GetNext, and reads geometry arrays from each item. It
' converts x and y from the API's meter values to millimeters divided by viewScaleRatio, and
' writes the pieces as entities. Datum targets and weld symbols collect the returned entity ids in
' a fresh index array per item and wrap them into a named block whose id goes into viewBlkObj,
' while multi-jog leader pieces go straight into viewBlkObj. viewPos is accepted by all three
' procedures but never read.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Module MDOutMain
    ''' <summary>
    ''' Walks every datum target symbol in the view. Each one becomes its own "DatumTarget" block.
    ''' If viewBlkObj is Nothing, the block is still created but is not added to the view block.
    ''' </summary>
    Public Sub PutDatumTargetSym(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object,
                                 ByVal viewScaleRatio As Double)
        Dim swADTRsym As SolidWorks.Interop.sldworks.DatumTargetSym = Nothing
        Dim swAnot As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swTextFormat As TextFormat = Nothing

        Dim textVal As String
        Dim textRef As Long
        Dim TargetShape As Long
        Dim TextCount As Long
        Dim ArrowHeadCount As Long
        Dim ArcCount As Long
        Dim TriangleCount As Long
        Dim LineCount As Long

        Dim swArc As Object
        Dim swLine As Object
        Dim swArrowHead As Object

        Dim ArcPt As Utility.Point3
        Dim SP As Utility.Point3
        Dim EP As Utility.Point3
        Dim P1(2) As Double
        Dim P2(2) As Double
        Dim Radius As Double
        Dim Direction As Boolean

        Dim i As Long
        Dim ret As Long
        Dim id As Long
        Dim justi As Integer

        Dim swTextPosition As Object = Nothing

        Dim blkObj As Object = Nothing
        Dim iCnt As Integer

        ' The first symbol is fetched here and each later one through GetNext at the end of the
        ' loop, so a view with no datum targets returns before any block is created.
        swADTRsym = swAView.GetFirstDatumTargetSym
        If IsNothing(swADTRsym) Then Exit Sub

        Do While Not IsNothing(swADTRsym)


            swAnot = swADTRsym.GetAnnotation
            Dim bDisplaySymbol As Boolean = swADTRsym.GetDisplaySymbol
            Dim bDisplayTargetArea As Boolean = swADTRsym.GetDisplayTargetArea
            Dim bdisplaySizeOutside As Boolean = swADTRsym.GetDisplaySizeOutside

            ' A fresh index array per symbol collects the entity ids returned by the Put helpers.
            ' It is emptied and released after PutBlock, so ids never carry over to the next
            ' symbol.
            blkObj = pDBObj.NewIndexArray


            '------- Put Datum Traget geometry and text ------------

            If bDisplaySymbol = True Then
                ' When the symbol display is off, no geometry or text is written, yet an empty
                ' "DatumTarget" block is still created below.
                TargetShape = swADTRsym.GetTargetShape
                TextCount = swADTRsym.GetTextCount
                ArrowHeadCount = swADTRsym.GetArrowHeadCount
                ArcCount = swADTRsym.GetArcCount
                TriangleCount = swADTRsym.GetTriangleCount
                LineCount = swADTRsym.GetLineCount

                ' PutAnnotDbAttr runs once with this annotation, before any of its geometry or
                ' text is written.
                Call PutAnnotDbAttr(swAnot)

                ' Arcs
                For i = 0 To ArcCount - 1
                    ' Only x and y are read from each arc array: center at 1 and 2, start at 4 and
                    ' 5, end at 7 and 8, and the direction flag at 10. Entries 3, 6 and 9 are not
                    ' read.
                    swArc = swADTRsym.GetArcAtIndex(i)
                    ' Each coordinate is multiplied by 1000 to turn the API's meters into
                    ' millimeters and then divided by viewScaleRatio, so 0.05 with a ratio of 2
                    ' becomes 25.
                    ArcPt.x = swArc(1) * 1000 / viewScaleRatio
                    ArcPt.y = swArc(2) * 1000 / viewScaleRatio
                    SP.x = swArc(4) * 1000 / viewScaleRatio
                    SP.y = swArc(5) * 1000 / viewScaleRatio
                    EP.x = swArc(7) * 1000 / viewScaleRatio
                    EP.y = swArc(8) * 1000 / viewScaleRatio
                    ' The radius is the distance from the scaled center to the scaled end point,
                    ' so a center at (0,0) and an end at (3,4) give 5.
                    Radius = Math.Sqrt((ArcPt.x - EP.x) ^ 2 + (ArcPt.y - EP.y) ^ 2)
                    Direction = swArc(10)
                    ret = PutArcAn(ArcPt, SP, EP, Radius, Direction, viewScaleRatio)
                    Call AddBlockArray(blkObj, ret)
                Next
                'Lines
                For i = 0 To LineCount - 1
                    swLine = swADTRsym.GetLineAtIndex(i)
                    ' Line arrays use start x,y at 1 and 2 and end x,y at 4 and 5. P1 is reused
                    ' here and again for text, so after the loops it holds the last point written.
                    P1(0) = swLine(1) * 1000 / viewScaleRatio
                    P1(1) = swLine(2) * 1000 / viewScaleRatio
                    P2(0) = swLine(4) * 1000 / viewScaleRatio
                    P2(1) = swLine(5) * 1000 / viewScaleRatio
                    ret = PutLineAn(P1(0), P1(1), P2(0), P2(1), viewScaleRatio)
                    Call AddBlockArray(blkObj, ret)
                Next
                'Arrow heads

                For i = 0 To ArrowHeadCount - 1
                    swArrowHead = swADTRsym.GetArrowHeadAtIndex(i)
                    id = swArrowHead(8)
                    ' The whole arrow head array is handed to PutArrowHead together with the
                    ' annotation and viewScaleRatio.
                    ret = PutArrowHead(swArrowHead, swAnot, viewScaleRatio)
                    Call AddBlockArray(blkObj, ret)
                Next
                'Leder
                Dim leaderCnt As Long
                leaderCnt = swAnot.GetLeaderCount

                'Text
                If TextCount > 0 Then
                    ' Only the annotation's first text format is fetched, and that format is used
                    ' for every text entry of the symbol.
                    swTextFormat = swAnot.GetTextFormat(0)
                    For i = 0 To TextCount - 1
                        textVal = swADTRsym.GetTextAtIndex(i)
                        ' The reference position code is turned into a justification by
                        ' GetTextJust, and the text position is scaled in the same way as geometry
                        ' points.
                        textRef = swADTRsym.GetTextRefPositionAtIndex(i)
                        swTextPosition = swADTRsym.GetTextPositionAtIndex(i)
                        P1(0) = swTextPosition(0) * 1000 / viewScaleRatio
                        P1(1) = swTextPosition(1) * 1000 / viewScaleRatio
                        justi = GetTextJust(textRef)
                        ' Empty strings are not written, but their position has already been
                        ' stored in P1, so it still counts toward the block insertion point.
                        If textVal.Length > 0 Then
                            ' CreateText also receives blkObj, and its returned id is then added
                            ' to that same array.
                            ret = CreateText(swAnot, swTextFormat, textVal, P1, justi, viewScaleRatio, blkObj)
                            Call AddBlockArray(blkObj, ret)
                        End If
                    Next
                    swTextFormat = Nothing

                End If

                If TargetShape = 1 Then
                    Dim size As Double = swADTRsym.GetTargetAreaSize(0)
                    For iCnt = 0 To 2
                        Dim dtr As String = swADTRsym.GetDatumReferenceLabel(iCnt)

                    Next
                ElseIf TargetShape = 2 Then
                    Dim size As Double = swADTRsym.GetTargetAreaSize(0)
                    Dim dtr As String = swADTRsym.GetDatumReferenceLabel(0)

                ElseIf TargetShape = 3 Then
                    Dim size As Double = swADTRsym.GetTargetAreaSize(0)
                    Dim size2 As Double = swADTRsym.GetTargetAreaSize(1)
                    Dim dtr As String = swADTRsym.GetDatumReferenceLabel(0)

                End If
            End If


            ' The insertion point is whatever P1 last held: the last text position when the symbol
            ' has text, otherwise the start of the last line read.
            ret = PutBlock(blkObj, "DatumTarget", P1, -1)
            blkObj.RemoveAll()

            ' When viewBlkObj is Nothing, the block still exists in the output but is not listed
            ' in the view's block.
            If Not IsNothing(viewBlkObj) Then
                Call AddBlockArray(viewBlkObj, ret)
            End If
            blkObj = Nothing

            ' GetNext gives Nothing after the last symbol, which ends the loop.
            swADTRsym = swADTRsym.GetNext

        Loop

        swArc = Nothing
        swArrowHead = Nothing
        swLine = Nothing
        swTextPosition = Nothing

        swTextFormat = Nothing
        swAnot = Nothing
        swADTRsym = Nothing


    End Sub


    ''' <summary>
    ''' Unlike datum targets and weld symbols, leader lines and arrowheads are added straight to
    ''' viewBlkObj without a block of their own. If viewBlkObj is Nothing, they are created but not
    ''' collected.
    ''' </summary>
    Public Sub PutMultiJogLeader(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object,
                                 ByVal viewScaleRatio As Double)
        Dim swMultiJogLeader As SolidWorks.Interop.sldworks.MultiJogLeader = Nothing
        Dim swAnot As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim ArrowHeadCount As Long
        Dim LineCount As Long

        Dim swLine As Object = Nothing
        Dim P1(10) As Double
        Dim P2(2) As Double
        Dim P3(2) As Double
        Dim P4(2) As Double


        Dim i As Long
        Dim ret As Long

        ' The traversal matches the datum targets: GetFirstMultiJogLeader, then GetNext. No
        ' per-leader block is built.
        swMultiJogLeader = swAView.GetFirstMultiJogLeader()
        If IsNothing(swMultiJogLeader) Then Exit Sub
        Do While Not IsNothing(swMultiJogLeader)
            swAnot = swMultiJogLeader.GetAnnotation
            ArrowHeadCount = swMultiJogLeader.GetArrowHeadCount

            LineCount = swMultiJogLeader.GetLineCount
            ' PutAnnotDbAttr runs once per leader, before any of its lines or arrow heads are
            ' written.
            Call PutAnnotDbAttr(swAnot)

            For i = 0 To LineCount - 1
                swLine = swMultiJogLeader.GetLineAtIndex(i)
                ' Line arrays are read with the same layout and conversion as datum target lines:
                ' start at 1 and 2, end at 4 and 5.
                P2(0) = swLine(1) * 1000 / viewScaleRatio
                P2(1) = swLine(2) * 1000 / viewScaleRatio
                P3(0) = swLine(4) * 1000 / viewScaleRatio
                P3(1) = swLine(5) * 1000 / viewScaleRatio
                ret = PutLineAn(P2(0), P2(1), P3(0), P3(1), viewScaleRatio)
                ' Each line id is added to viewBlkObj as soon as it is written, so the pieces of
                ' different leaders sit side by side with no grouping block.
                If Not IsNothing(viewBlkObj) Then
                    Call AddBlockArray(viewBlkObj, ret)
                End If
            Next
            For i = 0 To ArrowHeadCount - 1
                ' Arrow head arrays are passed to PutArrowHead without being read here.
                ret = PutArrowHead(swMultiJogLeader.GetArrowHeadAtIndex(i), swAnot, viewScaleRatio)
                If Not IsNothing(viewBlkObj) Then
                    Call AddBlockArray(viewBlkObj, ret)
                End If
            Next

            swMultiJogLeader = swMultiJogLeader.GetNext

        Loop
        swLine = Nothing
        swAnot = Nothing
        swMultiJogLeader = Nothing


    End Sub

    ''' <summary>
    ''' For each weld symbol in the view, writes a chosen subset of its lines, plus optional
    ''' triangles and arcs, arrow heads and text, into one "Weld" block. The choice of pieces
    ''' depends on the field-weld value, the peripheral flag and whether the annotation has
    ''' multi-jog leaders.
    ''' </summary>
    Public Sub PutWeldSymbol(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewPos As Object, ByVal viewBlkObj As Object,
                                 ByVal viewScaleRatio As Double)
        Dim swWeldSymbol As SolidWorks.Interop.sldworks.WeldSymbol = Nothing
        Dim swAnot As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swTextFormat As TextFormat = Nothing
        Dim isAttached As Boolean
        Dim isExtraLeader As Boolean
        Dim isPeriph As Boolean
        Dim LineCount As Long
        Dim FieldWeld As Long
        Dim LeaderCount As Long
        Dim MultiJogLeaderCount As Long

        Dim swLine As Object = Nothing
        Dim swArc As Object = Nothing
        Dim swTriangle As Object = Nothing
        Dim swTextPosition As Object = Nothing
        Dim subEntGrp As Object = Nothing

        Dim P0(2) As Double
        Dim P1(2) As Double
        Dim P2(2) As Double

        Dim TriangleCount As Long
        Dim ArrowHeadCount As Long

        Dim symmetric As Boolean

        Dim ref As Long


        Dim i As Long
        Dim ret As Long


        ' A view with no weld symbols returns here without creating any block.
        swWeldSymbol = swAView.GetFirstWeldSymbol
        If IsNothing(swWeldSymbol) Then Exit Sub
        Do While Not IsNothing(swWeldSymbol)
            swAnot = swWeldSymbol.GetAnnotation
            Dim wp As Long = swWeldSymbol.GetProcess
            Dim wpr As Long = swWeldSymbol.GetProcessReference

            isAttached = swWeldSymbol.IsAttached
            isExtraLeader = swWeldSymbol.HasExtraLeader

            isPeriph = swWeldSymbol.GetPeripheral
            LineCount = swWeldSymbol.GetLineCount
            FieldWeld = swWeldSymbol.GetFieldWeld
            LeaderCount = swWeldSymbol.GetLeaderCount
            ' This count comes from the annotation, not the weld symbol. When it is nonzero, the
            ' second line and all arrow heads are left out.
            MultiJogLeaderCount = swAnot.GetMultiJogLeaderCount

            Dim blkObj As Object
            ' A new index array is created for each symbol and emptied and released after its
            ' block is written.
            blkObj = pDBObj.NewIndexArray

            For i = 0 To LineCount - 1
                swLine = swWeldSymbol.GetLineAtIndex(i)
                P0(0) = swLine(1) * 1000 / viewScaleRatio
                P0(1) = swLine(2) * 1000 / viewScaleRatio
                P1(0) = swLine(4) * 1000 / viewScaleRatio
                P1(1) = swLine(5) * 1000 / viewScaleRatio
                If (i = 0) Or ((i = 1) And (LeaderCount > 0) And (MultiJogLeaderCount = 0)) Or ((i = 2) And (FieldWeld <> 1)) Then

                    ' PutAnnotDbAttr is called before each drawn line and each arc, and once
                    ' before the triangles, rather than once per symbol.
                    Call PutAnnotDbAttr(swAnot)
                    ret = PutLineAn(P0(0), P0(1), P1(0), P1(1), viewScaleRatio)
                    Call AddBlockArray(blkObj, ret)
                End If

            Next

            TriangleCount = swWeldSymbol.GetTriangleCount
            ' Triangles are written only when FieldWeld is not 1, which is the same condition that
            ' allows the line at index 2.
            If FieldWeld <> 1 Then
                Call PutAnnotDbAttr(swAnot)

                For i = 0 To TriangleCount - 1
                    swTriangle = swWeldSymbol.GetTriangleAtIndex(i)
                    ' Triangle arrays hold three vertices, with x,y at 0 and 1, 3 and 4, and 6 and
                    ' 7, plus a flag at 9. That flag chooses between an outline and a painted
                    ' shape.
                    P0(0) = swTriangle(0) * 1000 / viewScaleRatio
                    P0(1) = swTriangle(1) * 1000 / viewScaleRatio
                    P1(0) = swTriangle(3) * 1000 / viewScaleRatio
                    P1(1) = swTriangle(4) * 1000 / viewScaleRatio
                    P2(0) = swTriangle(6) * 1000 / viewScaleRatio
                    P2(1) = swTriangle(7) * 1000 / viewScaleRatio
                    symmetric = swTriangle(9)
                    ' With the flag False, the triangle becomes three separate line entities, each
                    ' added to the block.
                    If symmetric = False Then

                        ret = PutLineAn(P0(0), P0(1), P1(0), P1(1), viewScaleRatio)
                        Call AddBlockArray(blkObj, ret)
                        ret = PutLineAn(P1(0), P1(1), P2(0), P2(1), viewScaleRatio)
                        Call AddBlockArray(blkObj, ret)
                        ret = PutLineAn(P2(0), P2(1), P0(0), P0(1), viewScaleRatio)
                        Call AddBlockArray(blkObj, ret)

                    Else
                        ' Otherwise its three edges go into a sub-entity group that putPaint
                        ' writes as one entity, so only a single id reaches the block.
                        subEntGrp = pDBObj.NewSubEntGrp
                        ret = subEntGrp.AddLine(P0, P1)
                        ret = subEntGrp.AddLine(P1, P2)
                        ret = subEntGrp.AddLine(P2, P0)
                        ret = pDBObj.putPaint(subEntGrp)
                        Call AddBlockArray(blkObj, ret)
                        subEntGrp = Nothing
                    End If

                Next
            End If
            Dim ArcCount As Long
            Dim radius As Double
            Dim CenterPt As Utility.Point3
            Dim SP As Utility.Point3
            Dim EP As Utility.Point3
            Dim Direction As Boolean

            ' Arcs are read only when the weld is peripheral, using the same array layout, scaling
            ' and center-to-end radius as datum target arcs.
            If isPeriph = True Then
                ArcCount = swWeldSymbol.GetArcCount
                For i = 0 To ArcCount - 1
                    swArc = swWeldSymbol.GetArcAtIndex(i)
                    CenterPt.x = swArc(1) * 1000 / viewScaleRatio
                    CenterPt.y = swArc(2) * 1000 / viewScaleRatio
                    SP.x = swArc(4) * 1000 / viewScaleRatio
                    SP.y = swArc(5) * 1000 / viewScaleRatio
                    EP.x = swArc(7) * 1000 / viewScaleRatio
                    EP.y = swArc(8) * 1000 / viewScaleRatio
                    radius = Math.Sqrt((CenterPt.x - EP.x) ^ 2 + (CenterPt.y - EP.y) ^ 2)
                    Direction = swArc(10)
                    Call PutAnnotDbAttr(swAnot)
                    ret = PutArcAn(CenterPt, SP, EP, radius, Direction, viewScaleRatio)
                    Call AddBlockArray(blkObj, ret)
                Next
            End If
            ref = swAnot.GetLeaderStyle
            Dim AnnLeaderCount As Long
            AnnLeaderCount = swAnot.GetLeaderCount
            If (LeaderCount > 0) And (AnnLeaderCount > 0) And (MultiJogLeaderCount = 0) Then

                For i = 0 To LeaderCount - 1
                    Dim swLeader As Object = swWeldSymbol.GetLeaderAtIndex(i)
                Next
            End If


            symmetric = swWeldSymbol.GetSymmetric
            Dim contour As Boolean
            contour = swWeldSymbol.GetContour(True)
            Dim stagger As Boolean
            stagger = swWeldSymbol.GetStagger
            If stagger = True Then
                Dim otherSidtxt As String
                otherSidtxt = swWeldSymbol.GetText(4)
                Dim belowSideTxt As String = swWeldSymbol.GetText(8)
            End If

            ArrowHeadCount = swWeldSymbol.GetArrowHeadCount

            ' Arrow heads are skipped entirely when the annotation has multi-jog leaders.
            If MultiJogLeaderCount = 0 Then
                For i = 0 To ArrowHeadCount - 1
                    ret = PutArrowHead(swWeldSymbol.GetArrowHeadAtIndex(i), swAnot, viewScaleRatio)
                    Call AddBlockArray(blkObj, ret)
                Next
            End If
            Dim TextCount As Long
            TextCount = swWeldSymbol.GetTextCount
            Dim textVal As String
            Dim textRef As Integer
            Dim justi As Integer
            If TextCount > 0 Then
                ' As with datum targets, the first text format of the annotation is shared by
                ' every text entry.
                swTextFormat = swAnot.GetTextFormat(0)
                For i = 0 To TextCount - 1
                    textVal = swWeldSymbol.GetTextAtIndex(i)
                    textRef = swWeldSymbol.GetTextRefPositionAtIndex(i)

                    swTextPosition = swWeldSymbol.GetTextPositionAtIndex(i)
                    P0(0) = swTextPosition(0) * 1000 / viewScaleRatio
                    P0(1) = swTextPosition(1) * 1000 / viewScaleRatio
                    justi = GetTextJust(textRef)
                    ' Empty strings are not written, but their position is already in P0 and so
                    ' can still become the insertion point.
                    If textVal.Length > 0 Then
                        ret = CreateText(swAnot, swTextFormat, textVal, P0, justi, viewScaleRatio, blkObj)
                        Call AddBlockArray(blkObj, ret)
                    End If

                Next
                swTextFormat = Nothing
            End If
            ' P0 holds the last text position when there is text. Otherwise it holds the first
            ' vertex of the last triangle, or the start of the last line read, whether or not that
            ' line was drawn.
            ret = PutBlock(blkObj, "Weld", P0, -1)
            blkObj.RemoveAll()
            ' When viewBlkObj is Nothing, the "Weld" block is written but not collected into the
            ' view's block.
            If Not IsNothing(viewBlkObj) Then
                Call AddBlockArray(viewBlkObj, ret)
            End If
            blkObj = Nothing

            ' The loop ends when GetNext returns Nothing after the last weld symbol.
            swWeldSymbol = swWeldSymbol.GetNext
        Loop
        swArc = Nothing
        swLine = Nothing
        swTriangle = Nothing
        swTextPosition = Nothing
        subEntGrp = Nothing
        swTextFormat = Nothing
        swAnot = Nothing
        swWeldSymbol = Nothing


    End Sub

End Module
