' Converts the dimensions of one SolidWorks drawing view into dimension entities through pDBObj,
' one dimension record at a time. PutDimensions walks two packed arrays in step: the
' GetDimensionInfo6 data through the cursor dimReadAdd, and the GetDimensionDisplayInfo5 data
' through blkReadAdd, while dispInfo supplies the matching DisplayDimension object by a separate
' index. Each record's type selects a branch that scales its points by baseSR, creates a block
' with a put routine, then rewrites the text with ReplaceDimText or ReplaceDimTextVal depending on
' DIM_MODE. Ordinate and ordinate-angular records carry state from one record to the next, so
' their order in the data matters. Each block is then appended to viewBlkObj when one is given.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Partial Module MDOutMain

    '------------------inc --------------------
    Sub PutDimensions(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewBlkObj As Object, ByVal viewSR As Double, ByVal baseSR As Double)
        ' swDim is reused for every record and set back to Nothing at the end of each iteration.
        Dim swDim As SolidWorks.Interop.sldworks.DisplayDimension = Nothing
        Dim allDisp As Object = Nothing
        Dim dimNumX As Integer = 0, dimInfo As Object = Nothing, dispInfo As Object = Nothing
        Dim dimReadAdd As Long, sclRat As Double, scl As Double
        Dim dim_ii As Integer, dim_kk As Integer
        Dim dimAttr As EntAttr
        Dim dimType As Long
        Dim pnt1 As Point3
        Dim pnt2 As Point3
        Dim pnt3 As Point3
        Dim absText As Point3
        Dim pnt6 As Point3
        Dim insPt2 As Point3

        Dim dimPnt3d(2) As Double
        Dim dimPrec As Long
        Dim bpstg As Double
        Dim dimSubType As Long
        Dim dim_jj As Integer

        Dim dimPnt(2) As Double
        Dim baseDimTlinePnt(2) As Double
        Dim baseDimPntOff(2) As Double
        Dim OldJogPnt(2) As Double
        Dim baseDimPnt(2) As Double
        Dim GPnts(2) As Double
        Dim SstdJog(3) As Double

        Dim arrowLdir As Boolean
        Dim flipLeader As Boolean
        Dim angDispw As Boolean
        Dim ordDir As Integer
        Dim jogStyle As Integer
        Dim cuBlkAdd As Long

        ' The view's count only gates the early exit; the loop count is re-read from the head of
        ' dimInfo below. Nothing is drawn when the count is below one or when any of the three
        ' arrays is Nothing.
        dimNumX = swAView.GetDimensionCount4
        If (dimNumX < 1) Then Exit Sub
        dimInfo = swAView.GetDimensionInfo6
        If IsNothing(dimInfo) Then Exit Sub
        dispInfo = swAView.GetDisplayDimensions()
        If IsNothing(dispInfo) Then
            dimInfo = Nothing
            Exit Sub
        End If
        allDisp = swAView.GetDimensionDisplayInfo5
        If IsNothing(allDisp) Then
            dimInfo = Nothing
            dispInfo = Nothing
            Exit Sub
        End If

        ' dimReadAdd starts at the head of dimInfo and blkReadAdd is later set to 1 in allDisp;
        ' both then move field by field, so every read, used or not, has to stay in the order the
        ' records are laid out.
        dimReadAdd = 0
        Dim blkReadAdd As Long = 0
        Dim dimStyle As Integer = 0
        Dim tempdimStyle As Integer = 0
        ' Points from dimInfo are divided by scl, the base scale, while sclRat is applied only to
        ' the radial text length; for example viewSR 1 and baseSR 2 give sclRat 0.5, which halves
        ' a text length of 30 to 15.
        scl = baseSR
        sclRat = viewSR / baseSR
        ' All four fields of defDimAttrOld are set to -9999 on every call, before the first
        ' PutDefDimAttr of this view.
        defDimAttrOld.color = -9999
        defDimAttrOld.lineStyleIndex = -9999
        defDimAttrOld.lineWidth = -9999
        defDimAttrOld.layerID = -9999

        ' Both arrays are already known to be non-Nothing here because of the exits above.
        If Not IsNothing(dimInfo) And Not IsNothing(dispInfo) Then
            ' The first value of dimInfo is the record count that drives the loop, replacing the
            ' value from GetDimensionCount4.
            dimNumX = GetLongValue(dimInfo, dimReadAdd)
            blkReadAdd = 1

            For dim_ii = 0 To UBound(dispInfo, 1)
                swDim = dispInfo(dim_ii)
            Next

            ' dim_jj indexes dispInfo apart from dim_ii, because the ordinate base record and the
            ' first ordinate-angular record are consumed without advancing it; jogStyle starts at
            ' 1 for the ordinate-angular sequence handled below.
            dim_jj = 0
            jogStyle = 1

            For dim_ii = 0 To dimNumX - 1

                ' Each dimInfo record starts with the type, the attributes and eight points; the
                ' fourth and eighth points are read only to move past them. pnt1, pnt3, pnt6 and
                ' insPt2 feed most branches, pnt2 only the ordinate branch, and absText the
                ' angular and chamfer branches.
                dimType = GetLongValue(dimInfo, dimReadAdd)
                dimAttr = GetDimAttr(dimInfo, dimReadAdd)

                pnt1 = GetPolyPoints(dimInfo, dimReadAdd)   'use only x,y
                pnt2 = GetPolyPoints(dimInfo, dimReadAdd)   'use only x,y
                pnt3 = GetPolyPoints(dimInfo, dimReadAdd)
                GetPolyPoints(dimInfo, dimReadAdd)
                absText = GetPolyPoints(dimInfo, dimReadAdd)
                pnt6 = GetPolyPoints(dimInfo, dimReadAdd)
                insPt2 = GetPolyPoints(dimInfo, dimReadAdd)
                GetPolyPoints(dimInfo, dimReadAdd)

                ' The text position given to ReplaceDimText and ReplaceDimTextVal comes from pnt6
                ' scaled by scl; only the x and y entries are written, so the z entry keeps its
                ' initial zero for every record.
                dimPnt3d(0) = pnt6.x / scl
                dimPnt3d(1) = pnt6.y / scl

                ' The matching allDisp block is skipped rather than parsed: a group count, then
                ' groups that each give their own item count followed by six values per item.
                ' Example: a count of 2 with group sizes 1 and 3 moves blkReadAdd past the three
                ' count reads plus 6 + 18 values.
                dimStyle = GetLongValue(allDisp, blkReadAdd)
                If dimStyle > 0 Then
                    For dim_kk = 0 To dimStyle - 1
                        tempdimStyle = GetLongValue(allDisp, blkReadAdd)
                        blkReadAdd = blkReadAdd + (tempdimStyle * 6)
                    Next dim_kk
                End If

                ' Second skip, with the same shape but nine values per item.
                dimStyle = GetLongValue(allDisp, blkReadAdd)
                If dimStyle > 0 Then
                    For dim_kk = 0 To dimStyle - 1
                        tempdimStyle = GetLongValue(allDisp, blkReadAdd)
                        blkReadAdd = blkReadAdd + (tempdimStyle * 9)
                    Next dim_kk
                End If

                ' Example: tempdimStyle 2 moves blkReadAdd by 1 + 16 = 17 past the count read.
                tempdimStyle = GetLongValue(allDisp, blkReadAdd)
                'tempdimStyle is 0 if the dim has no vars, if not it is the number of vars
                blkReadAdd = blkReadAdd + 1 + (tempdimStyle * 8) 'skip over the vars

                ' The first boolean is the arrow flag handed to every text call; the second is
                ' read and discarded, then 67 more positions are skipped to reach the next
                ' record's block.
                arrowLdir = GetBoolValue(allDisp, blkReadAdd)
                GetBoolValue(allDisp, blkReadAdd)
                blkReadAdd = blkReadAdd + 67

                ' Because some records are skipped, dim_jj can be smaller than dim_ii; dim_ii
                ' keeps indexing the packed data and the helper calls, while swDim comes from
                ' dim_jj.
                swDim = dispInfo(dim_jj) 'get the disp dim defined by the dim_jj'th index maintained for display dims
                ' Angular and ordinate-angular records hold five extra fields (a long, two points
                ' and two longs) before the precision; they are read only to keep the cursor
                ' aligned.
                If dimType = swDimAngular Or dimType = swDimOrdAngular Then
                    GetLongValue(dimInfo, dimReadAdd)
                    GetPolyPoints(dimInfo, dimReadAdd)
                    GetPolyPoints(dimInfo, dimReadAdd)
                    GetLongValue(dimInfo, dimReadAdd)
                    GetLongValue(dimInfo, dimReadAdd)
                End If

                ' From this trailing part only the precision, the text length and dimSubType are
                ' used; the other reads keep the cursor in step. dimSubType later separates the
                ' diameter, radius and arc length paths in the radial branch.
                dimPrec = GetLongValue(dimInfo, dimReadAdd)

                GetDoubleValue(dimInfo, dimReadAdd)
                GetDoubleValue(dimInfo, dimReadAdd)
                GetDoubleValue(dimInfo, dimReadAdd)

                GetLongValue(dimInfo, dimReadAdd)

                GetDoubleValue(dimInfo, dimReadAdd)
                GetDoubleValue(dimInfo, dimReadAdd)

                ' Multiplying by 1000 matches the SolidWorks API giving lengths in metres, so
                ' bpstg is in millimetres.
                bpstg = GetDoubleValue(dimInfo, dimReadAdd) * 1000 'length of dimension text
                GetDoubleValue(dimInfo, dimReadAdd)
                GetLongValue(dimInfo, dimReadAdd)
                dimSubType = GetLongValue(dimInfo, dimReadAdd)
                GetLongValue(dimInfo, dimReadAdd)

                ' A primary precision of -2 on the display dimension replaces the record's
                ' precision with pDimPrec; most branches repeat the test below to substitute their
                ' own default such as pDimLin or pDimAng.
                If swDim.GetPrimaryPrecision2() = -2 Then
                    dimPrec = pDimPrec
                End If

                ' ldrTDir is reset to 1 for each record; only the linear and radial branches
                ' overwrite it through GetLeaderDir, so angular, ordinate and chamfer dimensions
                ' keep 1.
                ldrTDir = 1 'Can define the text position of the leader line

                Select Case dimType
                    Case swDimLinear

                        ' dimPnt, baseDimTlinePnt and baseDimPntOff take pnt1, pnt3 and pnt6 in
                        ' drawing units; the arc length path below overwrites the first two.
                        dimPnt(0) = pnt1.x / scl
                        dimPnt(1) = pnt1.y / scl
                        baseDimTlinePnt(0) = pnt3.x / scl
                        baseDimTlinePnt(1) = pnt3.y / scl
                        baseDimPntOff(0) = pnt6.x / scl
                        baseDimPntOff(1) = pnt6.y / scl
                        OldJogPnt(0) = insPt2.x / scl
                        OldJogPnt(1) = insPt2.y / scl

                        ' PutDefDimAttr and PutDefDimFont run before the put routine in each
                        ' drawing branch, so the block is created with this record's attributes
                        ' and font.
                        PutDefDimAttr(dimAttr)
                        PutDefDimFont(dim_ii, swDim)
                        ldrTDir = GetLeaderDir(swDim, dimPnt, baseDimTlinePnt, scl)

                        ' An arc length dimension is rebuilt from the three reference points of
                        ' its model dimension, converted from metres by 1000 rather than divided
                        ' by scl.
                        If swDim.Type2 = swDimensionType_e.swArcLengthDimension Then ' arc length
                            Dim leg As SolidWorks.Interop.sldworks.MathPoint = Nothing, arr As Object, argType As Integer

                            arr = swDim.GetDimension2(0).ReferencePoints

                            If swDim.GetArcLengthLeader = 1 Then ' specifies 1 for arc length leader
                                argType = 0 ' 0 is arrow start
                            Else
                                argType = 1 ' 1 is arrow end
                            End If

                            Dim angPnt(3) As Double, angPnts(3) As Double, angAbsPnts(3) As Double

                            ' arr is read as three MathPoints: arr(0) goes to dimPnt, arr(1) to
                            ' baseDimTlinePnt and arr(2) to baseDimPnt.
                            leg = arr(0)
                            dimPnt(0) = CDbl(leg.ArrayData(0)) * 1000
                            dimPnt(1) = CDbl(leg.ArrayData(1)) * 1000
                            leg = arr(1)
                            baseDimTlinePnt(0) = CDbl(leg.ArrayData(0)) * 1000
                            baseDimTlinePnt(1) = CDbl(leg.ArrayData(1)) * 1000
                            leg = arr(2)
                            baseDimPnt(0) = CDbl(leg.ArrayData(0)) * 1000
                            baseDimPnt(1) = CDbl(leg.ArrayData(1)) * 1000

                            ' getAngDimParm is called here for flipLeader, which is passed on to
                            ' ReplaceDimText; the angle arrays it fills are not used in this
                            ' branch.
                            Call getAngDimParm(dim_ii, angPnt, angPnts, angAbsPnts, flipLeader, swDim)

                            ' The sign from GetClockWisePnt decides the order of the two outer
                            ' points: when it is negative they are swapped before putDimnAlen, and
                            ' zero takes the unswapped order.
                            If (GetClockWisePnt(baseDimPnt, dimPnt, baseDimTlinePnt) < 0) Then
                                'switches side of angle markings on angular dims
                                cuBlkAdd = pDBObj.putDimnAlen(baseDimPnt, baseDimTlinePnt, dimPnt, baseDimPntOff, argType)
                            Else
                                cuBlkAdd = pDBObj.putDimnAlen(baseDimPnt, dimPnt, baseDimTlinePnt, baseDimPntOff, argType)
                            End If

                            ' DIM_MODE 1 passes dim_ii and flipLeader to ReplaceDimText; any other
                            ' mode passes the text length bpstg to ReplaceDimTextVal instead.
                            If (DIM_MODE = 1) Then
                                Call ReplaceDimText(dim_ii, cuBlkAdd, 0, dimPnt3d, arrowLdir, flipLeader, dimPrec, viewSR, baseSR,
                                                    swDim)
                            Else
                                Call ReplaceDimTextVal(cuBlkAdd, 0, dimPnt3d, arrowLdir, dimPrec, bpstg,
                                                       viewSR, baseSR, swDim)
                            End If

                        Else

                            ' The jog mode passed to putDimnSstd follows insPt2: 1 when its x
                            ' rounds to zero at eight decimal places, 2 when its y does, otherwise
                            ' 3. flipLeader is then True unless the text point lies strictly
                            ' between the two extension points, along x in modes 1 and 3 and along
                            ' y in mode 2. Example: dimPnt x 10, baseDimTlinePnt x 50 and text x
                            ' 30 give False; text x 60 gives True.
                            If Math.Round(insPt2.x, 8) = 0 Then
                                cuBlkAdd = pDBObj.putDimnSstd(dimPnt, baseDimTlinePnt, baseDimPntOff, baseDimPntOff, 1)
                                ''---Sstd jog cases ---- ''
                                If dimPnt(0) < baseDimTlinePnt(0) Then
                                    If dimPnt(0) < baseDimPntOff(0) And baseDimPntOff(0) < baseDimTlinePnt(0) Then
                                        flipLeader = False
                                    Else
                                        flipLeader = True
                                    End If
                                Else
                                    If baseDimTlinePnt(0) < baseDimPntOff(0) And baseDimPntOff(0) < dimPnt(0) Then
                                        flipLeader = False
                                    Else
                                        flipLeader = True
                                    End If
                                End If

                            ElseIf Math.Round(insPt2.y, 8) = 0 Then
                                cuBlkAdd = pDBObj.putDimnSstd(dimPnt, baseDimTlinePnt, baseDimPntOff, baseDimPntOff, 2)
                                ''---Sstd jog cases ---- ''
                                If dimPnt(1) < baseDimTlinePnt(1) Then
                                    If dimPnt(1) < baseDimPntOff(1) And baseDimPntOff(1) < baseDimTlinePnt(1) Then
                                        flipLeader = False
                                    Else
                                        flipLeader = True
                                    End If
                                Else
                                    If baseDimTlinePnt(1) < baseDimPntOff(1) And baseDimPntOff(1) < dimPnt(1) Then
                                        flipLeader = False
                                    Else
                                        flipLeader = True
                                    End If
                                End If
                            Else
                                cuBlkAdd = pDBObj.putDimnSstd(dimPnt, baseDimTlinePnt, baseDimPntOff, baseDimPntOff, 3)
                                ''---Sstd jog cases ---- ''
                                If dimPnt(0) < baseDimTlinePnt(0) Then
                                    If dimPnt(0) < baseDimPntOff(0) And baseDimPntOff(0) < baseDimTlinePnt(0) Then
                                        flipLeader = False
                                    Else
                                        flipLeader = True
                                    End If
                                Else
                                    If baseDimTlinePnt(0) < baseDimPntOff(0) And baseDimPntOff(0) < dimPnt(0) Then
                                        flipLeader = False
                                    Else
                                        flipLeader = True
                                    End If
                                End If

                            End If
                            ' This override applies only on the non-arc-length path; the arc
                            ' length path keeps pDimPrec or the record's value.
                            If swDim.GetPrimaryPrecision2() = -2 Then
                                dimPrec = pDimLin
                            End If

                            If (DIM_MODE = 1) Then
                                Call ReplaceDimText(dim_ii, cuBlkAdd, 0, dimPnt3d, arrowLdir, flipLeader, dimPrec, viewSR, baseSR,
                                                    swDim)
                            Else
                                Call ReplaceDimTextVal(cuBlkAdd, 0, dimPnt3d, arrowLdir, dimPrec, bpstg,
                                                       viewSR, baseSR, swDim)
                            End If
                        End If

                        dim_jj = dim_jj + 1 'increments display dim index ONLY when the dim is drawn

                        '------------------------------------------------------------------------------------------
                    Case swDimAngular
                        Dim angPnt(3) As Double, angPnts(3) As Double, angAbsPnts(3) As Double

                        Dim LDL As Double
                        Dim LC1 As Double
                        Dim LC2 As Double
                        Dim LC3 As Double
                        Dim LC4 As Double
                        Dim DimP As Short, DimS As Short, DimB As Short, DimF As Short

                        ' baseDimPnt and baseDimPntOff are seeded from absText and pnt6, but
                        ' baseDimPnt is replaced from getAngDimParm before use, and no block is
                        ' created when getAngDimParm returns False.
                        baseDimPnt(0) = absText.x / scl
                        baseDimPnt(1) = absText.y / scl
                        baseDimPntOff(0) = pnt6.x / scl
                        baseDimPntOff(1) = pnt6.y / scl

                        If getAngDimParm(dim_ii, angPnt, angPnts, angAbsPnts, flipLeader, swDim) Then

                            dimPnt(0) = angPnt(0) / scl
                            dimPnt(1) = angPnt(1) / scl
                            baseDimTlinePnt(0) = angPnts(0) / scl
                            baseDimTlinePnt(1) = angPnts(1) / scl
                            baseDimPnt(0) = angAbsPnts(0) / scl
                            baseDimPnt(1) = angAbsPnts(1) / scl

                            PutDefDimAttr(dimAttr)
                            PutDefDimFont(dim_ii, swDim)
                            ' LC2 of the default dimension spec is saved, set to zero while the
                            ' angular block is created and its text replaced, then restored;
                            ' without the restore every later dimension would be created with LC2
                            ' at zero.
                            Call pDBObj.GetDefDspec(LDL, LC1, LC2, LC3, LC4, DimP, DimS, DimB, DimF)
                            Call pDBObj.SetDefDspec(LDL, LC1, 0.0, LC3, LC4, DimP, DimS, DimB, DimF)

                            cuBlkAdd = pDBObj.putDimnAngl(baseDimPnt, dimPnt, baseDimTlinePnt, baseDimPntOff)

                            If (swDim.GetPrimaryPrecision2() = -2) Then
                                dimPrec = pDimAng
                            End If

                            If (DIM_MODE = 1) Then
                                ' baseDimPntOff holds the same pnt6 coordinates as dimPnt3d, so
                                ' the text goes to the same point as in the other branches.
                                Call ReplaceDimText(dim_ii, cuBlkAdd, 0, baseDimPntOff, arrowLdir, False, dimPrec, viewSR,
                                                    baseSR, swDim)
                            Else
                                Call ReplaceDimTextVal(cuBlkAdd, 0, baseDimPntOff, arrowLdir, dimPrec, bpstg,
                                                       viewSR, baseSR, swDim)
                            End If

                            Call pDBObj.SetDefDspec(LDL, LC1, LC2, LC3, LC4, DimP, DimS, DimB, DimF)

                        End If

                        ' This increment sits outside the If, so dim_jj also advances when
                        ' getAngDimParm fails.
                        dim_jj = dim_jj + 1 'increments display dim index ONLY when the dim is drawn
                        '----------------------------------------------------------------------------------------------------
                    Case swDimRadial
                        Dim holeCallOut As Boolean
                        Dim linDim As Boolean = swDim.DisplayAsLinear
                        holeCallOut = swDim.IsHoleCallout()

                        Dim skipTxt As Integer = 0

                        ' A radial record with subtype 1 that displays as linear is placed like a
                        ' linear dimension through putDimnSstd, with the same insPt2 jog mode test
                        ' but no flipLeader update.
                        If dimSubType = 1 And linDim = True Then ' dealing with Arc Lengths
                            dimPnt(0) = pnt1.x / scl
                            dimPnt(1) = pnt1.y / scl
                            baseDimTlinePnt(0) = pnt3.x / scl
                            baseDimTlinePnt(1) = pnt3.y / scl
                            baseDimPntOff(0) = pnt6.x / scl
                            baseDimPntOff(1) = pnt6.y / scl
                            OldJogPnt(0) = insPt2.x / scl
                            OldJogPnt(1) = insPt2.y / scl

                            PutDefDimAttr(dimAttr)
                            PutDefDimFont(dim_ii, swDim)
                            ldrTDir = GetLeaderDir(swDim, dimPnt, baseDimTlinePnt, scl)

                            If Math.Round(insPt2.x, 8) = 0 Then
                                cuBlkAdd = pDBObj.putDimnSstd(dimPnt, baseDimTlinePnt, baseDimPntOff, baseDimPntOff, 1)
                            ElseIf Math.Round(insPt2.y, 8) = 0 Then
                                cuBlkAdd = pDBObj.putDimnSstd(dimPnt, baseDimTlinePnt, baseDimPntOff, baseDimPntOff, 2)
                            Else
                                cuBlkAdd = pDBObj.putDimnSstd(dimPnt, baseDimTlinePnt, baseDimPntOff, baseDimPntOff, 3)
                            End If

                            If swDim.GetPrimaryPrecision2() = -2 Then
                                dimPrec = pDimLin
                            End If

                        Else ' diameter or radius

                            baseDimPnt(0) = pnt1.x / scl
                            baseDimPnt(1) = pnt1.y / scl

                            baseDimPntOff(0) = pnt6.x / scl
                            baseDimPntOff(1) = pnt6.y / scl

                            PutDefDimAttr(dimAttr)
                            PutDefDimFont(dim_ii, swDim)

                            ' Scaling bpstg by sclRat here also changes the length later passed to
                            ' ReplaceDimTextVal for this record.
                            bpstg = bpstg * sclRat ' text length
                            dimPnt(0) = pnt1.x / scl
                            dimPnt(1) = pnt1.y / scl
                            baseDimTlinePnt(0) = pnt3.x / scl
                            baseDimTlinePnt(1) = pnt3.y / scl

                            ldrTDir = GetLeaderDir(swDim, dimPnt, baseDimTlinePnt, scl)

                            If dimSubType = 1 Then

                                If holeCallOut = True Then  ' Dimension is a hole callout
                                    ' skipTxt = 1 skips the text replacement after the Select block for
                                    ' hole callouts.
                                    cuBlkAdd = PutHoleDiam(scl, dim_ii, swDim)
                                    skipTxt = 1
                                Else
                                    If DIM_MODE = 0 Then
                                        ' In DIM_MODE 0, a text point farther from baseDimPnt than
                                        ' half the text length plus 20 is handed to GetMulVec with
                                        ' that limit. Example: bpstg 40 gives a limit of 40, so a
                                        ' point 55 away is adjusted and one 30 away is left as it
                                        ' is.
                                        If (GetVecLen(baseDimPntOff(0) - baseDimPnt(0), baseDimPntOff(1) - baseDimPnt(1)) > (bpstg / 2) + 20) Then
                                            Call GetMulVec(baseDimPnt, (bpstg / 2) + 20, baseDimPntOff)
                                        End If
                                    End If

                                    cuBlkAdd = pDBObj.putDimnDiam(baseDimPnt, baseDimPntOff, bpstg)

                                End If

                                If swDim.GetPrimaryPrecision2() = -2 Then
                                    dimPrec = pDimDia
                                End If
                            Else
                                If DIM_MODE = 0 Then
                                    ' Radius dimensions use the full text length plus 20 as the
                                    ' limit, so bpstg 40 gives 60.
                                    If (GetVecLen(baseDimPntOff(0) - baseDimPnt(0), baseDimPntOff(1) - baseDimPnt(1)) > bpstg + 20) Then
                                        Call GetMulVec(baseDimPnt, bpstg + 20, baseDimPntOff)
                                    End If
                                End If

                                cuBlkAdd = pDBObj.putDimnRad(baseDimPnt, baseDimPntOff, bpstg)

                                If swDim.GetPrimaryPrecision2() = -2 Then
                                    dimPrec = pDimRad
                                End If
                            End If
                        End If
                        ' Every other radial path, arc length included, gets its text replaced
                        ' here at the pnt6 point.
                        If skipTxt = 0 Then

                            If (DIM_MODE = 1) Then
                                Call ReplaceDimText(dim_ii, cuBlkAdd, 0, dimPnt3d, arrowLdir, False, dimPrec, viewSR,
                                                    baseSR, swDim)
                            Else
                                Call ReplaceDimTextVal(cuBlkAdd, 0, dimPnt3d, arrowLdir, dimPrec, bpstg,
                                                       viewSR, baseSR, swDim)
                            End If
                        End If

                        dim_jj = dim_jj + 1 'increments display dim index ONLY when the dim is drawn

                        '-------------------------------------------------------------------------------------------------
                    Case swDimOrdinate
                        dimPnt(0) = pnt1.x / scl
                        dimPnt(1) = pnt1.y / scl

                        baseDimTlinePnt(0) = pnt2.x / scl
                        baseDimTlinePnt(1) = pnt2.y / scl

                        baseDimPntOff(0) = pnt6.x / scl
                        baseDimPntOff(1) = pnt6.y / scl

                        OldJogPnt(0) = insPt2.x / scl
                        OldJogPnt(1) = insPt2.y / scl

                        ' A record whose pnt1 and pnt2 coincide at eight decimal places is the
                        ' base of an ordinate group: its point is kept in GPnts, angDispw marks
                        ' that a new group must be started, and the record jumps to nxtDim without
                        ' drawing or advancing dim_jj.
                        If Math.Round(dimPnt(0), 8) = Math.Round(baseDimTlinePnt(0), 8) And
                           Math.Round(dimPnt(1), 8) = Math.Round(baseDimTlinePnt(1), 8) Then
                            GPnts(0) = dimPnt(0)
                            GPnts(1) = dimPnt(1)
                            angDispw = True
                            GoTo nxtDim
                        End If

                        ' Rounded to 8 places, as the jog tests in case 0.
                        If (Math.Round(OldJogPnt(0), 8) = 0) Then
                            ' ordDir is 1 when insPt2's x rounds to zero, 2 when its y does,
                            ' otherwise 3, and it is used only when a group is started.
                            ordDir = 1
                        ElseIf (Math.Round(OldJogPnt(1), 8) = 0) Then
                            ordDir = 2
                        Else
                            ordDir = 3
                        End If
                        PutDefDimAttr(dimAttr)
                        PutDefDimFont(dim_ii, swDim)

                        ' The first ordinate after a base record starts a group with putDimnOrdd
                        ' from GPnts, with baseDimTlinePnt placed 0.1 from the text point in x and
                        ' y; clearing angDispw makes later ordinates chain with putDimnOrddNext.
                        ' angDispw starts False, so an ordinate met before any base record in this
                        ' view also goes to putDimnOrddNext.
                        If angDispw = True Then
                            baseDimTlinePnt(0) = baseDimPntOff(0) + 0.1
                            baseDimTlinePnt(1) = baseDimPntOff(1) + 0.1

                            cuBlkAdd = pDBObj.putDimnOrdd(GPnts, dimPnt, baseDimPntOff, baseDimTlinePnt, 0.0, ordDir)
                            angDispw = False

                        Else
                            cuBlkAdd = pDBObj.putDimnOrddNext(dimPnt, 0.0)

                        End If

                        If swDim.GetPrimaryPrecision2() = -2 Then
                            dimPrec = pDimOrd
                        End If

                        If (DIM_MODE = 1) Then
                            Call ReplaceDimText(dim_ii, cuBlkAdd, 0, dimPnt3d, arrowLdir, False, dimPrec, viewSR,
                                                baseSR, swDim)
                        Else
                            Call ReplaceDimTextVal(cuBlkAdd, 0, dimPnt3d, arrowLdir, dimPrec, bpstg,
                                                   viewSR, baseSR, swDim)
                        End If

                        dim_jj = dim_jj + 1 'increments display dim index ONLY when the dim is drawn
                        '------------------------------------------------------------------------------------------------
                    Case swDimChamfer

                        ' Chamfer dimensions need only the absText and pnt6 points.
                        baseDimPnt(0) = absText.x / scl
                        baseDimPnt(1) = absText.y / scl

                        baseDimPntOff(0) = pnt6.x / scl
                        baseDimPntOff(1) = pnt6.y / scl

                        PutDefDimAttr(dimAttr)
                        PutDefDimFont(dim_ii, swDim)

                        cuBlkAdd = pDBObj.putDimnCut(baseDimPnt, baseDimPntOff)

                        If swDim.GetPrimaryPrecision2() = -2 Then
                            dimPrec = pDimCmf
                        End If

                        If (DIM_MODE = 1) Then
                            Call ReplaceDimText(dim_ii, cuBlkAdd, 0, dimPnt3d, arrowLdir, False, dimPrec, viewSR,
                                                baseSR, swDim)
                        Else
                            Call ReplaceDimTextVal(cuBlkAdd, 0, dimPnt3d, arrowLdir, dimPrec, bpstg,
                                                   viewSR, baseSR, swDim)
                        End If

                        dim_jj = dim_jj + 1 'increments display dim index ONLY when the dim is drawn
                        '------------------------------------------------------------------------------
                    Case swDimOrdAngular
                        Dim angPnt(3) As Double, angPnts(3) As Double, angAbsPnts(3) As Double

                        Dim LDL As Double
                        Dim LC1 As Double
                        Dim LC2 As Double
                        Dim LC3 As Double
                        Dim LC4 As Double
                        Dim DimP As Short, DimS As Short, DimB As Short, DimF As Short

                        baseDimPnt(0) = absText.x / scl
                        baseDimPnt(1) = absText.y / scl
                        baseDimPntOff(0) = pnt6.x / scl
                        baseDimPntOff(1) = pnt6.y / scl
                        ' This record's extra field is skipped whether getAngDimParm succeeds or not.
                        dimReadAdd = dimReadAdd + 1

                        If getAngDimParm(dim_ii, angPnt, angPnts, angAbsPnts, flipLeader, swDim) Then

                            dimPnt(0) = angPnt(0) / scl
                            dimPnt(1) = angPnt(1) / scl
                            baseDimTlinePnt(0) = angPnts(0) / scl
                            baseDimTlinePnt(1) = angPnts(1) / scl
                            baseDimPnt(0) = angAbsPnts(0) / scl
                            baseDimPnt(1) = angAbsPnts(1) / scl

                            PutDefDimAttr(dimAttr)
                            PutDefDimFont(dim_ii, swDim)

                            ' Ordinate-angular records form a sequence through jogStyle. The first
                            ' successful record only sets jogStyle to 2 and leaves with Continue
                            ' For, so it draws nothing, is not added to viewBlkObj and does not
                            ' advance dim_jj. The second stores its dimPnt in SstdJog and is drawn
                            ' as it is; each later one uses its own dimPnt as baseDimTlinePnt and
                            ' the stored SstdJog as dimPnt.
                            If jogStyle = 1 Then
                                jogStyle = 2
                                swDim = Nothing
                                ' Continue For bypasses nxtDim, so swDim is cleared here instead.
                                Continue For
                            ElseIf jogStyle = 0 Then
                                jogStyle = 0
                                baseDimTlinePnt(0) = dimPnt(0)
                                baseDimTlinePnt(1) = dimPnt(1)
                                dimPnt(0) = SstdJog(0)
                                dimPnt(1) = SstdJog(1)
                            ElseIf jogStyle = 2 Then
                                jogStyle = 0
                                SstdJog(0) = dimPnt(0)
                                SstdJog(1) = dimPnt(1)
                            End If

                            ' As in case 1, LC2 is zeroed only while this dimension is created and
                            ' is restored once it is put.
                            Call pDBObj.GetDefDspec(LDL, LC1, LC2, LC3, LC4, DimP, DimS, DimB, DimF)
                            Call pDBObj.SetDefDspec(LDL, LC1, 0.0, LC3, LC4, DimP, DimS, DimB, DimF)

                            cuBlkAdd = pDBObj.putDimnAngl(baseDimPnt, dimPnt, baseDimTlinePnt, baseDimPntOff)

                            If swDim.GetPrimaryPrecision2() = -2 Then
                                dimPrec = pDimAng
                            End If

                            If (DIM_MODE = 1) Then
                                Call ReplaceDimText(dim_ii, cuBlkAdd, 0, baseDimPntOff, arrowLdir, False, dimPrec,
                                                    viewSR, baseSR, swDim)
                            Else
                                Call ReplaceDimTextVal(cuBlkAdd, 0, baseDimPntOff, arrowLdir, dimPrec, bpstg,
                                                       viewSR, baseSR, swDim)
                            End If

                            Call pDBObj.SetDefDspec(LDL, LC1, LC2, LC3, LC4, DimP, DimS, DimB, DimF)

                        End If

                        ' As in the angular branch, a failed getAngDimParm still advances dim_jj.
                        dim_jj = dim_jj + 1 'increments display dim index ONLY when the dim is drawn

                End Select
nxtDim:

                ' Each record that reaches nxtDim, the ordinate base record included, appends the
                ' current cuBlkAdd to the view block when viewBlkObj is given.
                If Not IsNothing(viewBlkObj) Then
                    Call AddBlockArray(viewBlkObj, cuBlkAdd)
                End If

                swDim = Nothing
            Next dim_ii
        End If

        ' Once the loop ends, the arrays are erased and the points, attributes and API arrays set
        ' to Nothing; calls that left through the early exits skip this.
        Erase dimPnt
        Erase baseDimTlinePnt
        Erase baseDimPntOff
        Erase OldJogPnt
        Erase baseDimPnt
        Erase GPnts
        Erase dimPnt3d

        pnt1 = Nothing
        pnt2 = Nothing
        pnt3 = Nothing
        absText = Nothing
        pnt6 = Nothing
        insPt2 = Nothing

        dimAttr = Nothing
        dimInfo = Nothing
        dispInfo = Nothing
        allDisp = Nothing

    End Sub

End Module
