' Exports annotations from a SolidWorks drawing view into the drawing database held by pDBObj:
' center marks become crosses of two lines, sketch centerlines become lines, tables become grid
' lines plus cell text, and datum origins become two lines each. Each method walks one kind of
' annotation with a GetFirst…/GetNext loop that ends when GetNext returns Nothing. Before drawing,
' each method sets the default element attributes with Libraries.PutAnnotDbAttr or PutDbAttr, so
' every PutLineAn or PutLineSC call draws with the current annotation's attributes. Lengths from
' SolidWorks are in metres and are multiplied by 1000 to get millimetres, then scaled by the view
' ratio. Center marks and tables collect their element indices in a fresh index array, turn it
' into one block with Libraries.PutBlock, and add that block to the caller's viewBlkObj when one
' is given.
Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Module MDOutMain
    ' ========================================================
    ' 概　要：図面へのアノテーション出力（中心マーク）
    ' 機能説明：図面ビューのアノテーションから中心マークを探して
    '         ：円の所にマークラインを要素からの抽出で描く
    '         ：中心マークを2D化した方が軽くなったが、やらず
    ' 補　足：中心線と切っても切れない仲なので、一緒に出した方が
    '         ：処理は楽かもしれない（中途半端）
    ' 引　数：SolidWorks.Interop.sldworks.View       swAView
    '         object       'NULL view
    '         object       'NULL block objects
    '         double         ビュー縮尺
    '         double         基本縮尺
    ' 戻り値：なし
    ' 補　足：特に補足することもない、、のか!?
    ' ========================================================
    Public Sub PutCenterMark(swAView As SolidWorks.Interop.sldworks.View, viewPos As Object, viewBlkObj As Object, viewSR As Double, baseSR As Double)
        Dim swCmAnnot As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swCM As SolidWorks.Interop.sldworks.CenterMark = Nothing
        Dim swEnty As SolidWorks.Interop.sldworks.Edge = Nothing
        Dim swAEnty As SolidWorks.Interop.sldworks.Curve = Nothing
        Dim swSeg As SolidWorks.Interop.sldworks.SketchSegment = Nothing      'as circle or arc
        Dim varTypes As Object = Nothing
        Dim varEntys As Object = Nothing
        Dim clrIndex As Integer
        Dim EntyCnt As Integer
        Dim TypCnt As Integer
        Dim isDone As Boolean
        Dim iEty As Long
        Dim varCirPar As Object = Nothing
        Dim dMRdus As Double
        Dim dCir(2) As Double
        Dim dDim(2) As Double

        ' Walks the view's center marks. Every skip branch below advances with GetNext before
        ' Continue Do, so the loop always moves forward and ends on Nothing.
        swCM = swAView.GetFirstCenterMark

        If IsNothing(swCM) Then Exit Sub

        Do While True

            ' For a detail view every mark is passed over, so detail views get no center marks at
            ' all.
            If swAView.Type = swDrawingViewTypes_e.swDrawingDetailView Then
                swCM = swCM.GetNext
                If IsNothing(swCM) Then Exit Do
                Continue Do
            End If

            swCmAnnot = swCM.GetAnnotation

            If IsNothing(swCmAnnot) Then
                swCM = swCM.GetNext
                If IsNothing(swCM) Then Exit Do
                Continue Do
            End If

            Call swCmAnnot.GetAttachedEntityCount3

            ' A mark needs both the attached entity types and the attached entities. If either
            ' comes back Nothing, the mark is skipped.
            varTypes = swCmAnnot.GetAttachedEntityTypes
            If IsNothing(varTypes) Then
                swCmAnnot = Nothing
                swCM = swCM.GetNext
                If IsNothing(swCM) Then Exit Do
                Continue Do
            End If
            varEntys = swCmAnnot.GetAttachedEntities3
            If IsNothing(varEntys) Then
                swCmAnnot = Nothing
                varTypes = Nothing
                swCM = swCM.GetNext
                If IsNothing(swCM) Then Exit Do
                Continue Do
            End If

            ' The color is read once per mark and used for every cross drawn from its entities.
            clrIndex = swCmAnnot.Color
            ' TypCnt counts the type array and EntyCnt the entity array. A mark is drawn only when
            ' both have the same length, so index iCnt pairs each type with its entity; otherwise
            ' the whole mark is skipped.
            TypCnt = UBound(varTypes) + 1
            EntyCnt = UBound(varEntys) + 1

            If EntyCnt = TypCnt Then

                '---各要素ごとに円と判定されたらその円の中心に中心マークを描く
                For iCnt As Long = 0 To EntyCnt - 1
                    ' isDone is reset for each entity. Only an edge whose curve is a circle, or a
                    ' sketch arc, sets it True. Any other entity type falls through the Select and
                    ' draws nothing.
                    isDone = False
                    iEty = CLng(varTypes(iCnt))

                    Select Case iEty '要素のタイプでルーチン分け
                        Case swSelectType_e.swSelEDGES
                            swEnty = varEntys(iCnt)
                            If IsNothing(swEnty) Then Continue For
                            swAEnty = swEnty.GetCurve

                            If IsNothing(swAEnty) Then
                                swEnty = Nothing
                                Continue For
                            End If

                            If swAEnty.IsCircle Then '円要素の場合
                                varCirPar = swAEnty.CircleParams
                                If IsNothing(varCirPar) Then
                                    swAEnty = Nothing
                                    swEnty = Nothing
                                    Continue For
                                End If
                                ' CircleParams holds the centre x,y,z at indices 0–2 and the
                                ' radius at 6, all in metres. For example, 0.005 becomes 5 mm.
                                dMRdus = CDbl(varCirPar(6)) * 1000 '半径(mm)

                                '中心点を3D座標→モデル座標へ（中心マークは逆向きに取るよう）
                                Dim transMat As Object = Nothing
                                ' The centre is multiplied as a row vector by the 3x3 part of the
                                ' transform (entries 0–8), and entries 9 and 10 give the
                                ' translation. Only x and y go on to the drawing.
                                transMat = Libraries.GetXFormObj()
                                Dim vx As Double
                                Dim vy As Double
                                Dim vz As Double
                                vx = varCirPar(0) * transMat(0) + varCirPar(1) * transMat(3) + varCirPar(2) * transMat(6)
                                vy = varCirPar(0) * transMat(1) + varCirPar(1) * transMat(4) + varCirPar(2) * transMat(7)
                                vz = varCirPar(0) * transMat(2) + varCirPar(1) * transMat(5) + varCirPar(2) * transMat(8)

                                'ビュー位置への補正（中心マークはビュー上に相対座標で記録されている、像のスケール）
                                dDim(0) = (transMat(9) * 1000) / baseSR
                                dDim(1) = (transMat(10) * 1000) / baseSR
                                ' Worked example: vx = 0.01, viewSR = 2, baseSR = 1, transMat(9) =
                                ' 0.1 gives 0.01*1000*2 + 100 = 120 mm. The edge branch does not
                                ' add viewPos.
                                dCir(0) = ((vx * 1000) * (viewSR / baseSR)) + dDim(0)
                                dCir(1) = ((vy * 1000) * (viewSR / baseSR)) + dDim(1)

                                isDone = True  'true as simbol is up

                                transMat = Nothing
                                varCirPar = Nothing
                            End If

                            swAEnty = Nothing
                            swEnty = Nothing

                        Case swSelectType_e.swSelSKETCHSEGS
                            '円/Arcスケッチセグメントの場合
                            swSeg = varEntys(iCnt) 'GetAttachedEntity3で要素が取れたのはswSelSKETCHSEGSのみ

                            If IsNothing(swSeg) Then Continue For
                            ' Only segments whose type is swSketchARC are handled. Other sketch
                            ' segments leave isDone False.
                            If swSeg.GetType = swSketchSegments_e.swSketchARC Then

                                Dim swCirSed As SolidWorks.Interop.sldworks.SketchArc = swSeg
                                dMRdus = swCirSed.GetRadius * 1000

                                Dim swSkpt As SolidWorks.Interop.sldworks.SketchPoint = Nothing
                                swSkpt = swCirSed.GetCenterPoint2
                                ' The arc centre is shifted by viewPos without the viewSR/baseSR
                                ' factor, unlike the edge branch above.
                                dCir(0) = (swSkpt.X * 1000) + viewPos(0)
                                dCir(1) = (swSkpt.Y * 1000) + viewPos(1)

                                isDone = True

                                swSkpt = Nothing
                            End If

                            swSeg = Nothing

                    End Select

                    If isDone = True Then

                        '---中心ライン描き
                        Dim blkArr As Object = Nothing
                        ' A new index array is made for each cross, so each found circle becomes
                        ' its own block.
                        blkArr = pDBObj.NewIndexArray

                        Dim dRDaA As Double
                        Dim iEnt As Long

                        ' The half-length of each arm is the radius plus a margin from
                        ' Libraries.GetSWDblVal(12), scaled by viewSR/baseSR. For example, a
                        ' radius of 5 mm, a returned value of 0.0035 and a ratio of 2 give (5 +
                        ' 3.5) * 2 = 17 mm.
                        dRDaA = dMRdus + (Libraries.GetSWDblVal(12) * 1000) '図面上文字サイズ高さ分の余裕
                        dRDaA = dRDaA * viewSR / baseSR
                        Dim StyleID As Integer = swCM.Style
                        Dim ConnectionLines As Boolean = swCM.ConnectionLines

                        ' The annotation attributes go in first. The color and line style set next
                        ' then override the defaults for both lines.
                        Call Libraries.PutAnnotDbAttr(swCmAnnot)
                        pDBObj.DefColor = Libraries.GetColorNum(clrIndex)
                        pDBObj.DefLineStyle = Libraries.GetLineTypeNum(4)

                        ' The horizontal arm comes first, then the vertical one. Both pass through
                        ' dCir and are drawn at baseSR.
                        iEnt = PutLineAn(dCir(0) + dRDaA, dCir(1), dCir(0) - dRDaA, dCir(1), baseSR) '図面DB上の縮尺で、ベースの縮尺で作図
                        Call Libraries.AddBlockArray(blkArr, iEnt) 'ラインは配列に

                        iEnt = PutLineAn(dCir(0), dCir(1) + dRDaA, dCir(0), dCir(1) - dRDaA, baseSR) '図面DB上の縮尺で、ベースの縮尺で作図
                        Call Libraries.AddBlockArray(blkArr, iEnt) 'ラインは配列に

                        '----------2024-0928 ADD START
                        '寸法公差や数値表示を含め中心マークを置くように…=出す数値の問題
                        iEnt = Libraries.PutBlock(blkArr, "CenterLine", dCir, -1)

                        ' The array is emptied once the block holds its elements.
                        blkArr.RemoveAll()
                        If Not IsNothing(viewBlkObj) Then Call Libraries.AddBlockArray(viewBlkObj, iEnt) 'ブロックオブジェクトに入れる
                    End If
                Next
                '----------2024-0928 ADD END
            End If

            swCmAnnot = Nothing
            varTypes = Nothing
            varEntys = Nothing


            swCM = swCM.GetNext
            If IsNothing(swCM) Then Exit Do
        Loop
        varCirPar = Nothing
        varTypes = Nothing
        varEntys = Nothing
        swAEnty = Nothing
        swEnty = Nothing
        swSeg = Nothing
        swCmAnnot = Nothing
        swCM = Nothing
    End Sub

    ' ========================================================
    ' 概　要：図面へのアノテーション出力（中心線）
    ' 機能説明：ビュー表示ONのスケッチから中心線を出力
    ' 補　足：周の中心線に繋がっている=イコール=要素が多重に出る
    ' 引　数：Sketch                 swSkClin
    ' 　　　：Variant              Drawing sheet offset() as double
    ' 　　　：Double                  見ている図面ビューの縮尺＝ScaleRatio
    ' 　　　：Double                  基本用紙だかの縮尺＝SheetScale
    ' 戻り値：なし
    ' ========================================================
    Public Sub CreateCenterLine(swSkClin As Sketch, viewPos As Object, viewBlkObj As Object, viewSR As Double, baseSR As Double)
        Dim i As Long
        Dim varLines As Object
        Dim lineCnt As Long
        Dim iLTyp As Long
        Dim swEntAtt As Utility.EntAttr
        Dim sPnt As Utility.Point3
        Dim ePnt As Utility.Point3

        Dim dCir(2) As Double
        Dim iEnt As Long

        varLines = Nothing
        ' Hatch lines are excluded from both the count and the array. A count below 1 ends the
        ' method before the array is fetched.
        lineCnt = swSkClin.GetLineCount2(swCrossHatchFilter_e.swCrossHatchExclude)

        If lineCnt < 1 Then Exit Sub

        varLines = swSkClin.GetLines2(swCrossHatchFilter_e.swCrossHatchExclude)

        If IsNothing(varLines) Then Exit Sub

        ' GetLines2 returns a flat array with 12 values per line. For i = 2 the record starts at
        ' 24, the type value is at 26, the start x,y are at 30 and 31, and the end x,y are at 33
        ' and 34. The z values are not read.
        For i = 0 To lineCnt - 1

            iLTyp = Libraries.GetLineTypeNum(varLines(2 + (i * 12))) '図面DBのタイプ

            If iLTyp = 4 Then '中心線の場合

                ' The attribute record is taken from the same 12-value block, at offset i*12.
                swEntAtt = Libraries.GetEntAttr(varLines, i * 12) '図面DBのひな形を戻している???

                sPnt.x = CDbl(varLines(6 + (i * 12))) * 1000
                sPnt.y = CDbl(varLines(7 + (i * 12))) * 1000

                ePnt.x = CDbl(varLines(9 + (i * 12))) * 1000
                ePnt.y = CDbl(varLines(10 + (i * 12))) * 1000

                Call Libraries.PutDbAttr(swEntAtt)
                ' The points are in unscaled millimetres. PutLineSC receives viewPos and the ratio
                ' viewSR/baseSR for placing them.
                iEnt = PutLineSC(sPnt, ePnt, viewPos, viewSR / baseSR)
                dCir(0) = sPnt.x
                dCir(1) = sPnt.y
                ' A negative index means no element was made. Otherwise the element's line type is
                ' set to iLTyp, which is 4 here.
                If iEnt >= 0 Then
                    pDBObj.GetEntObjAt(iEnt).LType = iLTyp  '線種の変更
                    If Not IsNothing(viewBlkObj) Then Call Libraries.AddBlockArray(viewBlkObj, iEnt) 'ブロックオブジェクトに入れる
                End If
            End If

        Next
        varLines = Nothing
    End Sub

    Public Sub PutCenterLine(swAView As SolidWorks.Interop.sldworks.View, viewPos As Object, viewBlkObj As Object, viewSR As Double, baseSR As Double)
        Dim swModel As SolidWorks.Interop.sldworks.ModelDoc2 = Nothing
        Dim swCLSked As SolidWorks.Interop.sldworks.Sketch = Nothing
        Dim swFeat As SolidWorks.Interop.sldworks.Feature = Nothing

        ' Centerlines come from two sources: first the view's own centerline sketch, then every
        ' shown ProfileFeature of the referenced model.
        swCLSked = swAView.GetCenterLineSketch

        If Not IsNothing(swCLSked) Then CreateCenterLine(swCLSked, viewPos, viewBlkObj, viewSR, baseSR)

        swModel = swAView.ReferencedDocument
        If Not IsNothing(swModel) Then
            swFeat = swModel.FirstFeature
            If Not IsNothing(swFeat) Then
                Do While True
                    ' Only features in the shown state are passed to CreateCenterLine. Hidden
                    ' sketches are skipped.
                    If swFeat.Visible = swVisibilityState_e.swVisibilityStateShown Then
                        If swFeat.GetTypeName2 = "ProfileFeature" Then
                            swCLSked = swFeat.GetSpecificFeature2
                            If Not IsNothing(swCLSked) Then CreateCenterLine(swCLSked, viewPos, viewBlkObj, viewSR, baseSR)
                        End If
                    End If

                    swFeat = swFeat.GetNextFeature
                    If IsNothing(swFeat) Then Exit Do
                Loop
                swFeat = Nothing
            End If
        End If
        swCLSked = Nothing
        swModel = Nothing
    End Sub
    ' ========================================================
    ' 概　要：図面へのアノテーション出力（テーブル編）
    ' 機能説明：テーブル書式に基づき、塗りつぶし、文字の配置を入力して表を
    '         ：表示する基本を作り、あとは使う側でカスタマイズしろ
    ' 補　足：ビュー範囲には描かれない物とする
    ' 引　数：View                   swAView
    ' 戻り値：なし
    ' ========================================================
    Public Sub PutTableAnnotation(swAView As SolidWorks.Interop.sldworks.View, viewPos As Object, viewBlkObj As Object, viewScaleRatio As Double)
        Dim swTableA As SolidWorks.Interop.sldworks.TableAnnotation = Nothing
        Dim swCtrAnn As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swTxtFmt As SolidWorks.Interop.sldworks.TextFormat = Nothing

        Dim varPos As Object = Nothing
        Dim dPos(2) As Double '基点の原点位置
        Dim iTabTyp As Integer
        Dim iHdrStl As Long
        Dim iAncTyp As Integer
        Dim iColmn As Integer
        Dim iRow As Integer

        Dim dColW As Double
        Dim dRowH As Double
        Dim dColH As Double  '1行目の天から見た線の縦位置
        Dim dRowW As Double  '1列目の左から見た線の横
        Dim dCellH As Double  'その行の高さ
        Dim dRowVT As Double
        Dim dColW2 As Double  'その列幅、各箇所ごとの文字位置用

        Dim dCDim(2) As Double

        ' Each table annotation of the view is handled in turn through GetNext, and each becomes
        ' one block.
        swTableA = swAView.GetFirstTableAnnotation
        If IsNothing(swTableA) Then Exit Sub


        Do While True
            swCtrAnn = swTableA.GetAnnotation
            varPos = swCtrAnn.GetPosition
            ' The annotation position in metres becomes millimetres divided by viewScaleRatio,
            ' offset by viewPos. This gives the anchor point, not yet the top-left corner.
            dPos(0) = viewPos(0) + ((varPos(0) * 1000) / viewScaleRatio)
            dPos(1) = viewPos(1) + ((varPos(1) * 1000) / viewScaleRatio)

            '---テーブルその物の特性
            iTabTyp = swTableA.Type
            iHdrStl = swTableA.GetHeaderStyle
            iAncTyp = swTableA.AnchorType '根点=アンカー点
            Dim ancFlg As Boolean = swTableA.Anchored '根点を使っているか
            iColmn = swTableA.ColumnCount 'ヘッダ行を含む
            iRow = swTableA.RowCount 'ヘッダ行を含む
            Dim iTHAlign As Integer = swTableA.TextHorizontalJustification
            Dim iTVAlign As Integer = swTableA.TextVerticalJustification
            Dim lGrdLW As Long = swTableA.GridLineWeight
            Dim lBrdLW As Long = swTableA.BorderLineWeight

            '===行、列、セルの順にやらないと線が書けない=2023-0427
            '---行、列ごとの書式はセルのオブジェクトのどこから取るのか？デフォルトまんま???
            '---デフォルト・テキスト書式
            swTxtFmt = swTableA.GetTextFormat

            '---テーブルの要素を入れる配列
            Dim blkArr As Object = Nothing
            blkArr = pDBObj.NewIndexArray

            Dim iEnt As Long
            Dim iCA As Integer
            Dim dTmpV As Double
            Dim i As Long
            Dim J As Long

            '------------2023-0427 START ANNOTATIONのオブジェクトで格納

            '---列幅合計・行幅合計
            dColW = 0 '表全幅
            ' The totals sum every column width and row height. For example, columns of 0.02 and
            ' 0.04 m at ratio 1 give dColW = 60 mm.
            For i = 0 To iColmn - 1
                dTmpV = swTableA.GetColumnWidth(i)
                dColW = dColW + (dTmpV * 1000)
            Next
            dRowH = 0 '表全高さ
            For i = 0 To iRow - 1
                dTmpV = swTableA.GetRowHeight(i)
                dRowH = dRowH + (dTmpV * 1000)
            Next
            dColW = dColW / viewScaleRatio
            dRowH = dRowH / viewScaleRatio

            '---アンカー点から左上の基点へ
            If iAncTyp = swBOMConfigurationAnchorType_e.swBOMConfigurationAnchor_TopRight Then
                dPos(0) = dPos(0) - dColW
            ElseIf iAncTyp = swBOMConfigurationAnchorType_e.swBOMConfigurationAnchor_BottomLeft Then
                dPos(1) = dPos(1) + dRowH
            ElseIf iAncTyp = swBOMConfigurationAnchorType_e.swBOMConfigurationAnchor_BottomRight Then
                dPos(0) = dPos(0) - dColW
                dPos(1) = dPos(1) + dRowH
            End If

            '----y方向の作図位置を確定
            For i = 0 To iRow
                If i = 0 Then
                    dColH = 0
                Else
                    dTmpV = swTableA.GetRowHeight(i - 1)
                    dColH = dColH + ((dTmpV * 1000) / viewScaleRatio)
                End If

                Call Libraries.PutAnnotDbAttr(swCtrAnn)
                iEnt = PutLineAn(dPos(0), dPos(1) - dColH, dPos(0) + dColW, dPos(1) - dColH, viewScaleRatio)
                Call Libraries.AddBlockArray(blkArr, iEnt) 'ラインは配列に

            Next

            '-----中間の縦線のy範囲---
            If iTabTyp = 3 Then

                If iHdrStl = swTableHeaderPosition_e.swTableHeader_Bottom Then
                    dCDim(0) = dPos(1)
                    dTmpV = swTableA.GetRowHeight(iRow - 1)
                    dCDim(1) = (dPos(1) - dRowH + ((dTmpV * 1000) / viewScaleRatio))
                Else
                    dTmpV = swTableA.GetRowHeight(0)
                    dCDim(0) = dPos(1) - ((dTmpV * 1000) / viewScaleRatio)
                    dCDim(1) = (dPos(1) - dRowH)
                End If

            Else

                dCDim(0) = dPos(1)
                dCDim(1) = (dPos(1) - dRowH)

            End If

            '----x方向の作図位置を確定
            For i = 0 To iColmn
                If i = 0 Then
                    dRowW = 0
                Else
                    dTmpV = swTableA.GetColumnWidth(i - 1)
                    dRowW = dRowW + ((dTmpV * 1000) / viewScaleRatio)
                End If

                Call Libraries.PutAnnotDbAttr(swCtrAnn)

                If i = 0 Or i = iColmn Then
                    iEnt = PutLineAn(dPos(0) + dRowW, dPos(1), dPos(0) + dRowW, dPos(1) - dRowH, viewScaleRatio)
                Else
                    iEnt = PutLineAn(dPos(0) + dRowW, dCDim(0), dPos(0) + dRowW, dCDim(1), viewScaleRatio)
                End If

                Call Libraries.AddBlockArray(blkArr, iEnt) 'ラインは配列に
            Next


            '-----ここからセルの内容=文字
            Dim strText As String
            Dim lColSt As Long
            Dim lRowVAlign As Long '垂直配置

            '---行の高さだけ計算----
            dColH = 0
            ' In this pass, for each row, dColH is the distance from the table top to the row top,
            ' dCellH is the row height and dRowVT is the row's vertical gap, all in view-scaled
            ' millimetres.
            For i = 0 To iRow - 1

                If i = 0 Then
                    dColH = 0
                Else
                    dTmpV = swTableA.GetRowHeight(i - 1)
                    dColH = dColH + ((dTmpV * 1000) / viewScaleRatio)
                End If

                dTmpV = swTableA.GetRowHeight(i) '---これより下の入力
                dCellH = (dTmpV * 1000) / viewScaleRatio

                '2021-1208待った--テキスト行間／行ピッチ地点から格子線までの隙間と思われる
                dTmpV = swTableA.GetRowVerticalGap(i)
                dRowVT = (dTmpV * 1000) / viewScaleRatio

                dRowW = 0
                For J = 0 To iColmn - 1
                    lColSt = swTableA.CellTextHorizontalJustification(i, J)
                    lRowVAlign = swTableA.CellTextVerticalJustification(i, J)
                    swTxtFmt = swTableA.GetCellTextFormat(i, J)
                    strText = swTableA.DisplayedText(i, J)

                    If J = 0 Then
                        dRowW = 0
                    Else
                        dTmpV = swTableA.GetColumnWidth(J - 1)
                        dRowW = dRowW + ((dTmpV * 1000) / viewScaleRatio)
                    End If

                    dTmpV = swTableA.GetColumnWidth(J)
                    dColW2 = (dTmpV * 1000) / viewScaleRatio

                    ' In a type 3 table the header cell takes the whole table width, so its
                    ' centred or right-justified text is placed against the full table rather than
                    ' its own column.
                    If iTabTyp = 3 Then
                        If i = 0 And iHdrStl = swTableHeaderPosition_e.swTableHeader_Top Then
                            dColW2 = dColW
                        ElseIf i = iRow - 1 And iHdrStl = swTableHeaderPosition_e.swTableHeader_Bottom Then
                            dColW2 = dColW
                        End If
                    End If

                    ' iCA encodes the alignment as 3, 6 or 9 for left, centre or right, minus 1
                    ' for middle or 2 for bottom, giving values 1–9. For example, centre-middle
                    ' gives 5 and left-bottom gives 1; top keeps the base value.
                    If lColSt = swTextJustification_e.swTextJustificationRight Then
                        iCA = 9
                        dCDim(0) = dPos(0) + dRowW + dColW2
                    ElseIf lColSt = swTextJustification_e.swTextJustificationCenter Then
                        iCA = 6
                        dCDim(0) = dPos(0) + dRowW + (dColW2 / 2)
                    Else
                        iCA = 3
                        dCDim(0) = dPos(0) + dRowW
                    End If

                    If lRowVAlign = swTextAlignmentVertical_e.swTextAlignmentMiddle Then
                        iCA = iCA - 1
                        dCDim(1) = dPos(1) - dColH - (dCellH / 2)
                    ElseIf lRowVAlign = swTextAlignmentVertical_e.swTextAlignmentBottom Then
                        iCA = iCA - 2
                        dCDim(1) = dPos(1) - dColH - dCellH + dRowVT
                    Else
                        ' Top-aligned text sits dRowVT below the row top, and bottom-aligned text
                        ' sits dRowVT above the row bottom.
                        dCDim(1) = dPos(1) - dColH - dRowVT
                    End If

                    ' Cells with empty displayed text make no element.
                    If strText.Length > 0 Then
                        iEnt = CreateText(swCtrAnn, swTxtFmt, strText, dCDim, iCA, viewScaleRatio, blkArr)
                        Call Libraries.AddBlockArray(blkArr, iEnt) 'ラインは配列に
                    End If
                Next

            Next

            '------------2023-0427 END


            iEnt = Libraries.PutBlock(blkArr, swTableA.Title, dPos, -1)
            blkArr.RemoveAll()
            blkArr = Nothing
            If Not IsNothing(viewBlkObj) Then Call Libraries.AddBlockArray(viewBlkObj, iEnt) 'ブロックオブジェクトに入れる
            swTxtFmt = Nothing

            swTableA = swTableA.GetNext
            If IsNothing(swTableA) Then Exit Do
        Loop
        varPos = Nothing
        swTxtFmt = Nothing
        swCtrAnn = Nothing
        swTableA = Nothing
    End Sub

    ' ========================================================
    ' 概　要：図面へのアノテーション出力（DatumOrigin）
    ' 機能説明：ビュー表内の子ビュー停止中のOrigin？(アノテーション)
    ' 補　足：寸度はアノテーションから案内線を引き寸度タグを書く内容
    ' 補　足：この半分階的な寸度線？は原点だけか
    ' ========================================================
    Public Sub PutDatumOrigin(swAView As SolidWorks.Interop.sldworks.View, viewPos As Object, viewScaleRatio As Double)
        Dim swCtrAnn As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swOrgOrg As SolidWorks.Interop.sldworks.DatumOrigin = Nothing

        Dim varCordi As Object = Nothing
        Dim lineCP01(2) As Double
        Dim lineCP02(2) As Double
        Dim AnterCP01(2) As Double
        Dim AnterCP02(2) As Double

        '---原点が何個あるか「0」か「1」らしい
        '---ビューから引き出す他要素としてこれに表示案内線がある??
        swOrgOrg = swAView.GetFirstDatumOrigin
        ' Datum origins are walked through GetNext. When GetAxisPoints2 returns Nothing the code
        ' jumps to SkipNext, so the loop still advances.
        If IsNothing(swOrgOrg) Then Exit Sub
        Do While True
            Dim XLable As String = swOrgOrg.XLabel
            Dim YLable As String = swOrgOrg.YLabel

            swCtrAnn = swOrgOrg.GetAnnotation
            Dim dreference As Double = swOrgOrg.Table ' 有効な参照幾何が０個

            varCordi = swOrgOrg.GetAxisPoints2 '0,1=between on 54,2,3=between 54 and 61,4,5=62 and 63,6,7=98 and99
            If IsNothing(varCordi) Then GoTo SkipNext

            ' The eight values are read as four x,y pairs, converted from metres to millimetres
            ' and divided by viewScaleRatio. viewPos is not added here.
            lineCP01(0) = CDbl(varCordi(0)) * 1000 / viewScaleRatio
            lineCP01(1) = CDbl(varCordi(1)) * 1000 / viewScaleRatio

            lineCP02(0) = CDbl(varCordi(2)) * 1000 / viewScaleRatio
            lineCP02(1) = CDbl(varCordi(3)) * 1000 / viewScaleRatio

            AnterCP01(0) = CDbl(varCordi(4)) * 1000 / viewScaleRatio
            AnterCP01(1) = CDbl(varCordi(5)) * 1000 / viewScaleRatio

            AnterCP02(0) = CDbl(varCordi(6)) * 1000 / viewScaleRatio
            AnterCP02(1) = CDbl(varCordi(7)) * 1000 / viewScaleRatio

            '原点
            Call Libraries.PutAnnotDbAttr(swCtrAnn)
            ' Both lines use the annotation's attributes. Their indices are not collected into any
            ' block, since this method takes no block object.
            Call PutLineAn(lineCP01(0), lineCP01(1), lineCP02(0), lineCP02(1), viewScaleRatio) '縮尺=ビュー

            '案内線
            Call PutLineAn(AnterCP01(0), AnterCP01(1), AnterCP02(0), AnterCP02(1), viewScaleRatio)

SkipNext:

            swOrgOrg = swOrgOrg.GetNext
            If IsNothing(swOrgOrg) Then Exit Do
        Loop


        swCtrAnn = Nothing
        varCordi = Nothing
        swOrgOrg = Nothing

    End Sub


End Module
