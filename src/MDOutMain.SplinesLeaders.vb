' Turns flat point arrays into spline and leader entities in pDBObj. CreateSplines walks the array
' from GetSplineObj record by record, writes each record's attributes and passes its points to
' PutSplines, which moves the shared read position forward. PutSplines and PutPolySplinesSC scale
' points by 1000, shift them by viewPos and split any curve of more than 300 points into joined
' pieces of at most 301 points. PutAnnoLeader and PutArrowHead call PutAnnotDbAttr before writing
' geometry, and divide coordinates by viewScaleRatio.
Option Explicit On
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Partial Module MDOutMain
''' <summary>
''' Reads numPnts points from splArray starting at sNum, three values per point of which the first
''' two are used, and leaves sNum just past them for the caller. The result starts at -1 and then
''' holds the index from the last putSpln call.
''' </summary>
Function PutSplines(viewPos As Object, splArray As Object, ByRef sNum As Integer, numPnts As Long, viewScaleRatio As Double) As Long

    Dim vertics() As Double
    Dim verticsCp() As Double
    Dim side0 As Double
    Dim closingV As Long
    Dim ii As Long
    Dim jj As Long
    Dim jnt As Long
    Dim curDbindex As Long

    PutSplines = -1
    ' The ReDim upper bound numPnts*2 gives one slot more than the pairs need. verticsCp keeps
    ' every point but the last, for the closed case.
    ReDim vertics(numPnts * 2)
    ReDim verticsCp((numPnts - 1) * 2)

    For ii = 0 To numPnts - 1
        vertics(ii * 2) = (splArray(sNum) * 1000) + viewPos(0)
        vertics(ii * 2 + 1) = (splArray(sNum + 1) * 1000) + viewPos(1)
        If ii < numPnts - 1 Then
            verticsCp(ii * 2) = vertics(ii * 2)
            verticsCp(ii * 2 + 1) = vertics(ii * 2 + 1)
        End If
        sNum = sNum + 3
    Next

    ' The curve counts as closed when its first and last points agree to 8 decimals, so tiny
    ' floating-point noise does not leave it open.
    If Math.Round(vertics(0), 8) = Math.Round(vertics(numPnts * 2 - 2), 8) And Math.Round(vertics(1), 8) = Math.Round(vertics(numPnts * 2 - 1), 8) Then
        closingV = 1
    Else
        closingV = 0
    End If

    ' Up to 300 points go in one call. A closed curve passes all points but the repeated last one
    ' with flag 1; an open one passes all points with flag 0.
    If numPnts < 301 Then
        If closingV = 1 Then
            PutSplines = pDBObj.putSpln(numPnts - 1, verticsCp, 1)
        Else
            PutSplines = pDBObj.putSpln(numPnts, vertics, 0)
        End If
    Else
        Dim fullSplns As Long
        Dim residualPnts As Long
        Dim splnVrtArray() As Double

        ' With 650 points, fullSplns is 2 and residualPnts 50. Chunk 0 copies points 0 to 299.
        ' Chunk 1 copies points 299 to 599, which is 301 points or 602 values, so splnVrtArray
        ' needs 603 slots.
        fullSplns = numPnts \ 300

        residualPnts = numPnts - fullSplns * 300

        ReDim splnVrtArray(602)

        For ii = 0 To fullSplns - 1

            ' A chunk after the first also starts at the last point of the one before, so the
            ' pieces meet.
            jnt = Math.Min(ii, 1)
            For jj = 0 To 599 + jnt * 2
                splnVrtArray(jj) = vertics(jj + ii * 600 - jnt * 2)
            Next

            PutSplines = pDBObj.putSpln(300 + jnt, splnVrtArray, 0)

        Next

        If residualPnts > 0 Then

            ' With the joint first, the piece holds every residual point. A closed curve's last
            ' point is its first one, appended below.
            residualPnts = residualPnts + 1 - closingV
            ReDim splnVrtArray((residualPnts + closingV) * 2)
            ' The piece starts at point fullSplns*300-1, the last point of the full chunks. For
            ' 650 closed points that is point 599, then points 600 to 648 follow and point 0 takes
            ' the place of point 649, 51 points in all.
            splnVrtArray(0) = vertics(fullSplns * 600 - 2)
            splnVrtArray(1) = vertics(fullSplns * 600 - 1)

            For jj = 1 To residualPnts - 1
                splnVrtArray(jj * 2) = vertics((jj - 1) * 2 + fullSplns * 600)
                splnVrtArray(jj * 2 + 1) = vertics((jj - 1) * 2 + 1 + fullSplns * 600)

            Next

            ' After the loop, jj equals residualPnts, the slot just past the copied points. Every
            ' piece is written with flag 0, so here the curve closes by repeating its first point
            ' rather than by the flag.
            If closingV = 1 Then
                splnVrtArray(jj * 2) = vertics(0)
                splnVrtArray(jj * 2 + 1) = vertics(1)
            End If

            PutSplines = pDBObj.putSpln(residualPnts + closingV, splnVrtArray, 0)

        End If
        Erase splnVrtArray
    End If
    Erase vertics
    Erase verticsCp
End Function

''' <summary>
''' Each record in the GetSplineObj array is read as attributes at the record start, the point count
''' six slots later, then three values per point. An array whose upper bound is below 0 ends the sub
''' at once. The loop stops when iiCou reaches the array's upper bound.
''' </summary>
Sub CreateSplines(viewPos As Object, viewScaleRatio As Double)

    Dim layIdentiObj
    Dim lySpObj
    Dim splobj
    Dim ekey As String
    Dim dbIndex As Long
    Dim eA As EntAttr
    Dim lyObj As Object
    Dim lyIdObj As Object
    Dim objLaySp As Object
    Dim tbArry
    Dim slNumpnt As Integer
    Dim soArrayUB As Integer
    Dim iiCou As Integer

    splobj = GetSplineObj()

    If Not IsNothing(splobj) Then
        soArrayUB = UBound(splobj)
        If soArrayUB < 0 Then
            splobj = Nothing
            Exit Sub
        End If
        iiCou = 0

        If Not IsNothing(splobj) Then
            Do While iiCou < soArrayUB
                eA = GetEntAttr(splobj, iiCou)
                ' GetEntAttr reads from the record start, and the count sits six slots after it.
                iiCou = iiCou + 1 + 5
                slNumpnt = splobj(iiCou)
                iiCou = iiCou + 1
                ' Only records with more than one point are written. PutSplines moves iiCou past
                ' the points through its ByRef parameter.
                If slNumpnt > 1 Then
                    PutDbAttr(eA)
                    PutSplines(viewPos, splobj, iiCou, slNumpnt, viewScaleRatio)
                End If
                eA = Nothing
            Loop
            splobj = Nothing
        End If
        splobj = Nothing
        eA = Nothing
    End If
End Sub

''' <summary>
''' Reads and chunks points the same way as PutSplines, but also multiplies them by viewScaleRatio.
''' It returns -1 without writing when there are fewer than 3 points, and moves the caller's
''' polyCount forward by three per point.
''' </summary>
Function PutPolySplinesSC(viewPos As Object, _
                          vPolylines As Object, _
                          ByRef polyCount As Long, _
                          numPnts As Long, _
                          ByVal viewBlkObj As Object, _
                          viewScaleRatio As Double _
                          ) As Long

    Dim vertics() As Double
    Dim verticsCp() As Double
    Dim side0 As Double
    Dim closingV As Integer
    Dim ii As Long
    Dim jj As Long
    Dim jnt As Long
    Dim curDbindex As Long

    PutPolySplinesSC = -1
    If numPnts < 3 Then Exit Function
    ReDim vertics(numPnts * 2)
    ReDim verticsCp((numPnts - 1) * 2)
    Dim polycountSt As Long
    polycountSt = 0
    For ii = 0 To numPnts - 1
        vertics((ii - polycountSt) * 2) = (vPolylines(polyCount) * 1000 * viewScaleRatio) + viewPos(0)
        vertics((ii - polycountSt) * 2 + 1) = (vPolylines(polyCount + 1) * 1000 * viewScaleRatio) + viewPos(1)
        polyCount = polyCount + 3
        If ii < numPnts - 1 Then
            verticsCp((ii - polycountSt) * 2) = vertics(ii * 2)
            verticsCp((ii - polycountSt) * 2 + 1) = vertics(ii * 2 + 1)
        End If
        If ii = 1 Then
            side0 = GetVecLen(vertics(2) - vertics(0), vertics(3) - vertics(1))
        End If
    Next

    ' polycountSt stays 0, so these indexes are the plain positions of the first and last points.
    If Math.Round(vertics(0), 8) = Math.Round(vertics((numPnts - polycountSt) * 2 - 2), 8) And Math.Round(vertics(1), 8) = Math.Round(vertics((numPnts - polycountSt) * 2 - 1), 8) Then
        closingV = 1
    Else
        closingV = 0
    End If

    If numPnts < 301 Then
        If closingV = 1 Then
            PutPolySplinesSC = pDBObj.putSpln(numPnts - polycountSt - 1, verticsCp, 1)
        Else
            PutPolySplinesSC = pDBObj.putSpln(numPnts - polycountSt, vertics, 0)
        End If
    Else
        Dim fullSplns As Long
        Dim residualPnts As Long
        Dim splnVrtArray() As Double
        Dim seq As Long

        fullSplns = numPnts \ 300

        residualPnts = numPnts - fullSplns * 300

        ReDim splnVrtArray(602)

        For ii = 0 To fullSplns - 1

            ' A chunk after the first also starts at the last point of the one before, so the
            ' pieces meet.
            jnt = Math.Min(ii, 1)
            For jj = 0 To 599 + jnt * 2
                splnVrtArray(jj) = vertics(jj + ii * 600 - jnt * 2)
            Next

            PutPolySplinesSC = pDBObj.putSpln( _
                                                  300 + jnt, _
                                                  splnVrtArray, _
                                                  0 _
                                                  )
            ' Each full chunk's index is added to viewBlkObj when one is given.
            If Not IsNothing(viewBlkObj) Then
                AddBlockArray(viewBlkObj, PutPolySplinesSC)
            End If
        Next

        If residualPnts > 0 Then
            ' No point is swapped for the first one here, so with 650 points this piece holds
            ' points 599 to 649, 51 in all, written open.
            residualPnts = residualPnts + 1
            ReDim splnVrtArray(residualPnts * 2)
            splnVrtArray(0) = vertics(fullSplns * 600 - 2)
            splnVrtArray(1) = vertics(fullSplns * 600 - 1)

            For jj = 1 To residualPnts - 1
                seq = (jj - 1) * 2 + fullSplns * 600
                splnVrtArray(jj * 2) = vertics(seq)
                splnVrtArray(jj * 2 + 1) = vertics(seq + 1)
            Next

            PutPolySplinesSC = pDBObj.putSpln( _
                                                  residualPnts, _
                                                  splnVrtArray, _
                                                  0 _
                                                  )
        End If

        Erase splnVrtArray
    End If

    Erase vertics
    Erase verticsCp

End Function


''' <summary>
''' Draws a leader as a polyline from points that GetPolyPoints takes off ldrObj, divided by
''' viewScaleRatio. Returns putLlin's index, or -1 for a style that matches no branch, in which case
''' nothing is written.
''' </summary>
Function PutAnnoLeader(ldrObj As Object, ldrStyle As Long, swAnn As Annotation, viewScaleRatio As Double) As Integer

    Dim numOfPnts As Long
    Dim EndPoint As Point3
    Dim BndPntPos As Point3
    Dim poss(10) As Double
    Dim objedPnts As Point3
    Dim dbIndex As Long

    numOfPnts = 0
    dbIndex = -1
    ' A style value of 6149 is drawn the same way as a straight leader.
    If ldrStyle = 6149 Then
        ldrStyle = swLeaderStyle_e.swSTRAIGHT
    End If
    If ldrStyle = swLeaderStyle_e.swSTRAIGHT Or ldrStyle = swLeaderStyle_e.swLS_SMART Then
        ' The first point fetched becomes the last vertex and the next one the first, so poss runs
        ' from BndPntPos to EndPoint.
        EndPoint = GetPolyPoints(ldrObj, numOfPnts)
        BndPntPos = GetPolyPoints(ldrObj, numOfPnts)
        poss(0) = BndPntPos.x / viewScaleRatio
        poss(1) = BndPntPos.y / viewScaleRatio
        poss(2) = EndPoint.x / viewScaleRatio
        poss(3) = EndPoint.y / viewScaleRatio
        PutAnnotDbAttr(swAnn)
        dbIndex = pDBObj.putLlin(poss, 2)
    ElseIf ldrStyle = swLeaderStyle_e.swBENT Then
        ' An ldrObj with upper bound 5 gets the same two-point line as a straight leader. Any
        ' other size takes three points, with the second one fetched used as the middle vertex.
        If UBound(ldrObj) = 5 Then
            EndPoint = GetPolyPoints(ldrObj, numOfPnts)
            BndPntPos = GetPolyPoints(ldrObj, numOfPnts)
            poss(0) = BndPntPos.x / viewScaleRatio
            poss(1) = BndPntPos.y / viewScaleRatio
            poss(2) = EndPoint.x / viewScaleRatio
            poss(3) = EndPoint.y / viewScaleRatio
            PutAnnotDbAttr(swAnn)
            dbIndex = pDBObj.putLlin(poss, 2)
        Else
            EndPoint = GetPolyPoints(ldrObj, numOfPnts)
            objedPnts = GetPolyPoints(ldrObj, numOfPnts)
            BndPntPos = GetPolyPoints(ldrObj, numOfPnts)
            poss(0) = BndPntPos.x / viewScaleRatio
            poss(1) = BndPntPos.y / viewScaleRatio
            poss(2) = objedPnts.x / viewScaleRatio
            poss(3) = objedPnts.y / viewScaleRatio
            poss(4) = EndPoint.x / viewScaleRatio
            poss(5) = EndPoint.y / viewScaleRatio
            PutAnnotDbAttr(swAnn)
            dbIndex = pDBObj.putLlin(poss, 3)
        End If
    End If

    Erase poss
    EndPoint = Nothing
    objedPnts = Nothing
    BndPntPos = Nothing
    PutAnnoLeader = dbIndex
End Function

''' <summary>
''' Draws two lines from arrTai to two barb points, groups them in a block named Arrow placed at
''' arrTai, and returns the block's index. arwObj(3) and arwObj(4) scaled by arwObj(6) give the
''' offset along the direction. The same pair turned a quarter turn and scaled by half of arwObj(7)
''' gives the sideways offset.
''' </summary>
Function PutArrowHead(arwObj As Object, swAnn As Annotation, viewScaleRatio As Double) As Integer

    Dim gap As Double
    Dim gap1 As Double
    Dim gapx As Double
    Dim gapy As Double
    Dim cnt1 As Integer
    Dim plgap As Double
    Dim veclen As Double
    Dim rAngVecx As Double
    Dim rAngVecy As Double

    Dim arrHed(2) As Double
    Dim arrTai(2) As Double
    Dim rArV(2) As Double
    Dim arrBkpnt(2) As Double
    Dim dbIndex As Long
    Dim nk As Object

    dbIndex = -1
    arrTai(0) = (arwObj(0) * 1000) / viewScaleRatio
    arrTai(1) = (arwObj(1) * 1000) / viewScaleRatio

    arrHed(0) = arwObj(3) * arwObj(6) * 1000
    arrHed(1) = arwObj(4) * arwObj(6) * 1000

    ' These lines turn (arwObj(3), arwObj(4)) a quarter turn, so a direction of (1, 0) gives about
    ' (0, 1).
    rArV(0) = (Math.Cos(Math.PI / 2) * arwObj(3)) - (Math.Sin(Math.PI / 2) * arwObj(4))
    rArV(1) = (Math.Sin(Math.PI / 2) * arwObj(3)) - (Math.Cos(Math.PI / 2) * arwObj(4))

    rArV(0) = rArV(0) * arwObj(7) / 2 * 1000
    rArV(1) = rArV(1) * arwObj(7) / 2 * 1000

    ' nk collects the two line indexes so that PutBlock can group them, and it is emptied
    ' afterwards.
    nk = pDBObj.NewIndexArray
    ' With direction (1, 0), arwObj(6) = 0.003, arwObj(7) = 0.002 and viewScaleRatio 1, arrHed is
    ' (3, 0) and rArV is (0, 1). The barbs then end at arrTai plus (3, 1) and at arrTai plus (3,
    ' -1).
    arrBkpnt(0) = ((arrHed(0) + rArV(0)) / viewScaleRatio) + arrTai(0)
    arrBkpnt(1) = ((arrHed(1) + rArV(1)) / viewScaleRatio) + arrTai(1)
    PutAnnotDbAttr(swAnn)
    dbIndex = PutLineAn(arrTai(0), arrTai(1), arrBkpnt(0), arrBkpnt(1), viewScaleRatio)
    AddBlockArray(nk, dbIndex)
    arrBkpnt(0) = ((arrHed(0) - rArV(0)) / viewScaleRatio) + arrTai(0)
    arrBkpnt(1) = ((arrHed(1) - rArV(1)) / viewScaleRatio) + arrTai(1)

    dbIndex = PutLineAn(arrTai(0), arrTai(1), arrBkpnt(0), arrBkpnt(1), viewScaleRatio)
    AddBlockArray(nk, dbIndex)

    dbIndex = PutBlock(nk, "Arrow", arrTai, -1)

    nk.RemoveAll()

    Erase arrTai
    Erase arrHed
    Erase rArV
    Erase arrBkpnt

    PutArrowHead = dbIndex

End Function
End Module
