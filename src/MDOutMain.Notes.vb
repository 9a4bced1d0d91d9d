' Converts SolidWorks drawing notes and hole-callout diameter dimensions into entities in the
' pDBObj drawing database. Model coordinates in metres are multiplied by 1000 and divided by the
' view scale ratio. PutTexts walks a view's chain of notes and hands each note that has an
' annotation to PutSingleText. PutSingleText splits compound notes into one text per line, turns
' BOM balloons into balloon or marker entities, and sends plain notes to PutLText or
' CreateAnnoText. PutHoleDiam rebuilds a hole-callout diameter from its display data and wraps the
' pieces in a "HoleDim" block. When viewBlkObj is given, each new entity index is appended to it
' through AddBlockArray.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports SolidWorksTools.File

Partial Module MDOutMain

    ''' <summary>
    ''' Picks the output by note kind, testing compound first, then BOM balloon, then everything
    ''' else, so a note that reports both compound and balloon is handled as compound only.
    ''' </summary>
    Public Sub PutSingleText(ByVal swAnn As Annotation, ByVal swNote As Note, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        Dim dbIndex As Long
        Dim Name As String

        Dim annPts(2) As Double
        Dim pts As Object = Nothing

        Dim nCount As Long
        Dim lndr As Object = Nothing
        Dim leaderStyle As Long

        Dim bCpdtNote As Boolean
        Dim bBomNote As Boolean

        Dim i As Integer
        Dim j As Integer

        bCpdtNote = swNote.IsCompoundNote()
        bBomNote = swNote.IsBomBalloon()
        '/***********
        If bCpdtNote Then
            ' Text indices start at 1 here, so the loop runs from 1 to GetTextCount and writes
            ' nothing when the count is zero; each line becomes its own text entity at its own
            ' position.
            For j = 1 To swNote.GetTextCount
                Name = swNote.GetTextAtIndex(j)

                pts = swNote.GetTextPositionAtIndex(j)
                ' Positions arrive in metres: multiplying by 1000 gives millimetres and dividing
                ' by the view scale gives sheet size, so x = 0.05 at ratio 2 becomes 25.
                annPts(0) = pts(0) * 1000 / viewScaleRatio
                annPts(1) = pts(1) * 1000 / viewScaleRatio
                ' PutAnnotDbAttr runs before every putText, so it is applied once per text line
                ' rather than once per note.
                Libraries.PutAnnotDbAttr(swAnn)
                dbIndex = pDBObj.putText(annPts, Name)
                pts = Nothing

                If Not IsNothing(viewBlkObj) Then
                    Libraries.AddBlockArray(viewBlkObj, dbIndex)
                End If
            Next
        ElseIf bBomNote Then
            Dim bSbBlnMst As Boolean
            Dim bDefault As Boolean
            Dim bomInfos As Object = Nothing

            Dim paspInfos As Object = Nothing

            Dim ballnSzX As Double
            Dim ballnSzY As Double

            Dim annRfPt1(2) As Double
            Dim annRfPt2(2) As Double
            Dim lnrWid As Double
            Dim dblEndAngl As Double

            Dim bklnSty As Integer
            Dim noteWid As Double
            Dim noteHt As Double
            Dim items As String
            Dim itemNo As String
            Dim bstyp1 As Integer
            Dim bstyp2 As Long
            Dim eleCopy As Object
            Dim elmCopy As Object
            Dim copyFace As Object
            Dim swEdge As SolidWorks.Interop.sldworks.Edge
            Dim Curve As SolidWorks.Interop.sldworks.Curve
            Dim CurParam As SolidWorks.Interop.sldworks.CurveParamData
            Dim sTextfo As TextFormat


            Dim stackBlSz As Double
            Dim balnRfPt(2) As Double
            Dim nullRefPt(2) As Double
            Dim textFt As String
            Dim textFt1 As String
            Dim itemWid As Double
            Dim itemHt As Double
            Dim itemWid1 As Double
            Dim itemHt1 As Double
            Dim stackGp As Double

            Dim mileAng As Double
            Dim stackMd As Boolean


            '/***********
            ballnSzX = swNote.GetBalloonSize()
            ' bklnSty decides both the bstyp1 mapping below and which database call writes the
            ' balloon.
            bklnSty = swNote.GetBalloonStyle()

            stackMd = swNote.IsStackedBalloon
            bSbBlnMst = swNote.IsStackedBalloonMaster

            items = swNote.GetBomBalloonText(True)
            itemNo = swNote.GetBomBalloonText(False)
            itemWid = swNote.GetBomBalloonTextStyle(True)
            itemHt = swNote.GetBomBalloonTextStyle(False)


            '/***********
            bomInfos = swNote.GetBalloonInfo()

            ' Values 0-1 and 3-4 of the balloon info are read as two points and value 6 as a size.
            ' All are converted to millimetres here, while the division by the view scale happens
            ' later in each branch.
            annRfPt1(0) = bomInfos(0) * 1000
            annRfPt1(1) = bomInfos(1) * 1000
            annRfPt2(0) = bomInfos(3) * 1000
            annRfPt2(1) = bomInfos(4) * 1000
            ' lnrWid is twice value 6 in millimetres, so 0.004 gives 8. It is passed as both size
            ' arguments of the balloon and marker calls and is not divided by the view scale.
            lnrWid = bomInfos(6) * 1000 * 2
            '/***********
            nCount = swAnn.GetLeaderCount()

            ' Maps the balloon style code to the database style number. Codes 1, 7 and any code
            ' not listed fall to 0, codes 4, 11 and 19 share 6, and codes 2 and 20 share 7.
            Select Case bklnSty
                Case Is = 1
                    bstyp1 = 0
                Case Is = 7
                    bstyp1 = 0
                Case Is = 2
                    bstyp1 = 7
                Case Is = 4, 11
                    bstyp1 = 6
                Case Is = 5
                    bstyp1 = 3
                Case Is = 9
                    bstyp1 = 5
                Case Is = 19
                    bstyp1 = 6
                Case Is = 20
                    bstyp1 = 7
                Case Else
                    bstyp1 = 0
            End Select

            Libraries.PutAnnotDbAttr(swAnn)

            ' Only the first text format's typeface is read. It becomes the default font when
            ' useFont is 1; otherwise the fixed name "mdrafwin" is used.
            Dim tfctString As String = swAnn.GetTextFormat(0).TypeFaceName

            If useFont = 1 Then
                pDBObj.SetDefPFont(tfctString)
            Else
                pDBObj.SetDefPFont("mdrafwin")
            End If

            ' With a leader, the anchor is taken from elements 3 and 4 of the first leader's
            ' points and replaces the second point read from GetBalloonInfo. Both points are then
            ' scaled to the sheet.
            If nCount > 0 Then
                lndr = swAnn.GetLeaderPointsAtIndex(0)
                annRfPt2(0) = (lndr(3) * 1000 / viewScaleRatio)
                annRfPt2(1) = (lndr(4) * 1000 / viewScaleRatio)
                annRfPt1(0) = annRfPt1(0) / viewScaleRatio
                annRfPt1(1) = annRfPt1(1) / viewScaleRatio
                ' Style 7 writes a balloon with two texts, items and itemNo. Style 0 is handed to
                ' PutLText as leader text, and every other style writes a single-text balloon
                ' using bstyp1.
                If bklnSty = 7 Then
                    dbIndex = pDBObj.putBaln2Ex(annRfPt2, annRfPt1, 0, lnrWid, lnrWid, items, itemNo)
                ElseIf bklnSty = 0 Then
                    PutLText(swNote, viewScaleRatio, viewBlkObj)
                Else
                    dbIndex = pDBObj.putBalnEx(annRfPt2, annRfPt1, bstyp1, lnrWid, lnrWid, items)
                End If
                lndr = Nothing
            Else
                annRfPt1(0) = annRfPt1(0) / viewScaleRatio
                annRfPt1(1) = annRfPt1(1) / viewScaleRatio

                Select Case bklnSty
                    Case Is = 7
                        items = swNote.GetTextAtIndex(1)
                        itemNo = swNote.GetTextAtIndex(2)
                        dbIndex = pDBObj.putMakr2Ex(annRfPt1, 0, lnrWid, lnrWid, items, itemNo)
                    Case Is = 19
                        items = swNote.GetTextAtIndex(1)
                        itemNo = swNote.GetTextAtIndex(2)
                        dbIndex = pDBObj.putMakr2Ex(annRfPt1, 6, lnrWid, lnrWid, items, itemNo)
                    Case Is = 20
                        items = swNote.GetTextAtIndex(1)
                        itemNo = swNote.GetTextAtIndex(2)
                        ' Style 20 is written as ordinary annotation text through CreateAnnoText
                        ' instead of a marker.
                        CreateAnnoText(swNote, viewScaleRatio, viewBlkObj)
                    Case Else
                        dbIndex = pDBObj.putMakrEx(annRfPt1, bstyp1, lnrWid, lnrWid, items)
                End Select
            End If

            bomInfos = Nothing

            If Not IsNothing(viewBlkObj) Then
                Libraries.AddBlockArray(viewBlkObj, dbIndex)
            End If
        Else
            ' Ordinary notes are routed by leader count alone: with one or more leaders they go
            ' through PutLText, otherwise through CreateAnnoText.
            nCount = swAnn.GetLeaderCount()
            leaderStyle = swAnn.GetLeaderStyle()
            If nCount > 0 Then
                PutLText(swNote, viewScaleRatio, viewBlkObj)
            Else
                CreateAnnoText(swNote, viewScaleRatio, viewBlkObj)
            End If
        End If

        pts = Nothing
        lndr = Nothing
    End Sub

    Public Sub PutTexts(ByVal swAView As SolidWorks.Interop.sldworks.View, ByVal viewBlkObj As Object, ByVal viewScaleRatio As Double)
        Dim Name As String

        Dim dblSzes(0 To 1) As Double

        Dim swAnnotation As Annotation
        Dim swNote As Note
        Dim swDisplayDim As SolidWorks.Interop.sldworks.DisplayDimension
        Dim swGtol As SolidWorks.Interop.sldworks.GtolParameter

        Dim i As Integer

        '/***********
        swNote = swAView.GetFirstNote

        ' An empty view returns at once; the loop condition and the Exit Do below repeat the same
        ' Nothing check.
        If IsNothing(swNote) Then Exit Sub

        Do While Not IsNothing(swNote)
            swAnnotation = swNote.GetAnnotation
            ' A note without an annotation is skipped, but the walk still moves on to the next
            ' note.
            If Not IsNothing(swAnnotation) Then
                PutSingleText(swAnnotation, swNote, viewBlkObj, viewScaleRatio)
                swAnnotation = Nothing
            End If
            swNote = swNote.GetNext

            If IsNothing(swNote) Then Exit Do
        Loop
        '/***********
    End Sub


    ''' <summary>
    ''' Rebuilds a hole-callout diameter dimension as separate lines, arrowheads, arcs and texts,
    ''' collected in a new index array and then grouped into a "HoleDim" block. Returns that block's
    ''' index; any other dimension writes nothing and returns 0.
    ''' </summary>
    Public Function PutHoleDiam(ByVal viewScaleRatio As Double, ByVal index As Integer, ByVal swDispDim As SolidWorks.Interop.sldworks.DisplayDimension) As Long

        Dim swDisplayData As SolidWorks.Interop.sldworks.DisplayData = Nothing
        Dim swTextFormat As SolidWorks.Interop.sldworks.TextFormat = Nothing
        Dim swAnn As Annotation = Nothing
        Dim bHoleCallout As Boolean
        Dim viewBlkObj As Object = Nothing

        Dim i As Integer
        Dim lineCount As Integer
        Dim any As Long
        Dim arrcount As Integer
        Dim arccount As Integer
        Dim textCount As Integer

        Dim Arobj As Object = Nothing
        Dim Arcobj As Object = Nothing
        Dim TextPoint As Object = Nothing
        Dim TextString As String
        Dim TextAlign As Integer
        Dim TextRefPoint As Long
        Dim bInvert As Boolean
        Dim TextAngl As Double

        Dim X1Y1Points(0 To 2) As Double
        Dim X2Y2Points(0 To 2) As Double

        Dim dbIndex As Long
        Dim pntVal1 As New Point3
        Dim pntVal2 As New Point3
        Dim pntVal3 As New Point3
        Dim pntVal4 As New Point3

        swDisplayData = swDispDim.GetDisplayData
        swAnn = swDispDim.GetAnnotation

        Dim dimType = swDispDim.Type2
        bHoleCallout = swDispDim.IsHoleCallout
        '/****************
        If dimType = swDimensionType_e.swDiameterDimension And bHoleCallout Then
            viewBlkObj = pDBObj.NewIndexArray
            Dim textHt As Double

            lineCount = swDisplayData.GetLineCount
            If lineCount > 0 Then
                For any = 0 To lineCount - 1
                    Arobj = swDisplayData.GetLineAtIndex3(any)

                    ' Each line is read with its start at elements 4 and 5 and its end at elements
                    ' 7 and 8, each converted to millimetres and scaled to the sheet.
                    X1Y1Points(0) = (Arobj(4) * 1000) / viewScaleRatio
                    X1Y1Points(1) = (Arobj(5) * 1000) / viewScaleRatio

                    X2Y2Points(0) = (Arobj(7) * 1000) / viewScaleRatio
                    X2Y2Points(1) = (Arobj(8) * 1000) / viewScaleRatio
                    PutAnnotDbAttr(swAnn)
                    dbIndex = PutLineAn(X1Y1Points(0), X1Y1Points(1), X2Y2Points(0), X2Y2Points(1), viewScaleRatio)
                    AddBlockArray(viewBlkObj, dbIndex)
                    Arobj = Nothing
                Next any
            End If

            arrcount = swDisplayData.GetArrowHeadCount()
            If arrcount > 0 Then
                For any = 0 To arrcount - 1
                    ' Arrowhead data goes to PutArrowHead unconverted, together with the view
                    ' scale ratio.
                    dbIndex = PutArrowHead(swDisplayData.GetArrowHeadAtIndex2(any), swAnn, viewScaleRatio)
                    AddBlockArray(viewBlkObj, dbIndex)
                Next any
            End If

            arccount = swDisplayData.GetArcCount()
            If arccount > 0 Then
                For any = 0 To arccount - 1

                    Arcobj = swDisplayData.GetArcAtIndex2(any)

                    ' Each arc is read as three points at elements 4-5, 7-8 and 10-11. The radius
                    ' is the distance from the first point to the third, so (10,0) and (13,4) give
                    ' 5, and element 16 is taken as the full-circle flag.
                    pntVal1.x = (Arcobj(4) * 1000) / viewScaleRatio
                    pntVal1.y = (Arcobj(5) * 1000) / viewScaleRatio

                    pntVal2.x = (Arcobj(7) * 1000) / viewScaleRatio
                    pntVal2.y = (Arcobj(8) * 1000) / viewScaleRatio

                    pntVal3.x = (Arcobj(10) * 1000) / viewScaleRatio
                    pntVal3.y = (Arcobj(11) * 1000) / viewScaleRatio

                    Dim circRad As Double
                    Dim bfullCir As Boolean

                    circRad = Math.Sqrt(Math.Pow(pntVal1.x - pntVal3.x, 2) + Math.Pow(pntVal1.y - pntVal3.y, 2))
                    bfullCir = Arcobj(16)

                    PutAnnotDbAttr(swAnn)
                    dbIndex = PutArcAn(pntVal1, pntVal2, pntVal3, circRad, bfullCir, viewScaleRatio)
                    AddBlockArray(viewBlkObj, dbIndex)
                    Arcobj = Nothing
                Next any
            End If

            textCount = swDisplayData.GetTextCount()
            If textCount > 0 Then
                For any = 0 To textCount - 1

                    ' Text height is converted like the coordinates, to millimetres and then
                    ' divided by the view scale.
                    textHt = (swDisplayData.GetTextHeightAtIndex(any) * 1000) / viewScaleRatio

                    bInvert = swDisplayData.GetTextInvertAtIndex(any)

                    TextAngl = swDisplayData.GetTextAngleAtIndex(any)

                    TextRefPoint = swDisplayData.GetTextRefPositionAtIndex(any)

                    TextString = swDisplayData.GetTextAtIndex(any)
                    TextPoint = swDisplayData.GetTextPositionAtIndex(any)

                    X1Y1Points(0) = (TextPoint(0) * 1000) / viewScaleRatio
                    X1Y1Points(1) = (TextPoint(1) * 1000) / viewScaleRatio

                    ' GetTextJust turns the SolidWorks reference position into the justification
                    ' passed to CreateText.
                    TextAlign = GetTextJust(TextRefPoint)

                    ' Empty strings are skipped. The text format is fetched with the same index as
                    ' the display text, so each text line keeps its own format.
                    If TextString.Length > 0 Then
                        swTextFormat = swAnn.GetTextFormat(any)
                        dbIndex = CreateText(swAnn, swTextFormat, TextString, X1Y1Points, TextAlign, viewScaleRatio, viewBlkObj)
                        AddBlockArray(viewBlkObj, dbIndex)
                        swTextFormat = Nothing
                    End If

                    TextPoint = Nothing
                Next any
            End If

            ' The block is placed at the last text position read, even if that text was empty.
            ' With no texts it falls back to the end point of the last line, or to the origin when
            ' there were no lines either.
            dbIndex = PutBlock(viewBlkObj, "HoleDim", X1Y1Points, -1)
            ' RemoveAll empties the index array once its members are in the block.
            viewBlkObj.RemoveAll
        End If

        viewBlkObj = Nothing
        Arcobj = Nothing
        Arobj = Nothing
        TextPoint = Nothing
        swTextFormat = Nothing

        swDisplayData = Nothing
        swAnn = Nothing
        pntVal1 = Nothing
        pntVal2 = Nothing
        pntVal3 = Nothing
        ' dbIndex holds the block index for hole callouts and 0 otherwise.
        Return dbIndex
    End Function

End Module
