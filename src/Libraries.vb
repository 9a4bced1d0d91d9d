' Wraps the SolidWorks drawing API to turn a drawing's layers, colours, line styles, widths,
' dimension settings, curves, polylines and symbol text into numbered codes and millimetre
' coordinates written to pDBObj. The fields swModel, swDraw and swView are shared state.
' SetModelObj, GetDocObj or GetDrawObj must set the document first, and GetFstView or
' SetCurrentViewObj must set the view before any view wrapper or transform helper runs.
' SetLayerAttr fills the globals layerCount and startLayer, which GetLayerNum and the Put*DbAttr
' routines read, so it has to run before entity attributes are written. Flat variant arrays are
' read through a polyCount cursor that many helpers advance by fixed strides.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Module Libraries
    ''' <summary>
    ''' Current document, set by SetModelObj, GetDocObj and GetDrawObj. Every preference and layer
    ''' helper reads it, so those calls fail with a null reference unless one of the setters has
    ''' succeeded first.
    ''' </summary>
    Private swModel As ModelDoc2
    ''' <summary>
    ''' The same document held as a DrawingDoc, needed for GetFirstView, CreateLayer and the
    ''' line-font lookups; FreeModelObj clears it together with swModel.
    ''' </summary>
    Private swDraw As DrawingDoc
    ''' <summary>
    ''' Current view, read by every count, entity, transform and break wrapper below. Only
    ''' GetFstView and SetCurrentViewObj assign it, and FreeModelObj leaves it as it is.
    ''' </summary>
    Private swView As View
    '公開メソッド
    '寸法精度の取得
    Public Sub GetDocumentDimPrec(swLCModel As ModelDoc2)
        ' Fills the global precision settings from the model passed in rather than from the cached
        ' swModel, so it can run before any model is set. Every entry uses preference id 24 except
        ' the angular one, which uses 28.
        With swLCModel.Extension
            pDimPrec = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingDimension)   ' Dimension Precision
            pDimLin = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingLinearDimension)           ' Dimension Precision: Linear
            pDimAng = .GetUserPreferenceInteger(28, swUserPreferenceOption_e.swDetailingAngleDimension)          ' Dimension Precision: Angular
            pDimArc = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingArcLengthDimension)       ' Dimension Precision: Arc Lengths
            pDimCmf = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingChamferDimension)        ' Dimension Precision: CM Feature
            pDimDia = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingDiameterDimension)         ' Dimension Precision: Diameter
            pDimHol = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingHoleDimension)             ' Dimension Precision: Hole
            pDimOrd = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingOrdinateDimension)         ' Dimension Precision: Ordinate
            pDimRad = .GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingRadiusDimension)          ' Dimension Precision: Radial
        End With
    End Sub
    '現在の図面をモデルオブジェクトに設定します
    Public Function SetModelObj() As ModelDoc2
        ' Takes whatever document is active and rejects it unless it is a drawing. Both failures
        ' show the same ERRMSG4 message and return Nothing.
        swModel = swAppObj.ActiveDoc
        If IsNothing(swModel) Then
            Call Utility.errMsgBox(ERRMSG4, 0)
            SetModelObj = Nothing
            Exit Function
        End If
        If swDocumentTypes_e.swDocDRAWING <> swModel.GetType Then
            Call Utility.errMsgBox(ERRMSG4, 0)
            SetModelObj = Nothing
            Exit Function
        End If
        ' Reached only after the drawing-type check, so swDraw is assigned only from a drawing
        ' document.
        swDraw = swModel
        SetModelObj = swModel
    End Function
    '現在の図面オブジェクトを解放します
    Public Sub FreeModelObj()
        swModel = Nothing
        swDraw = Nothing
    End Sub
    '指定された図面オブジェクトを取得します
    Public Function GetDocObj(docType As Integer) As ModelDoc2
        ' Opens the drawing whose name GetDrawName returns for docType, read-only and silent so
        ' that no dialogs appear. On success both module fields point at it. On failure the name
        ' is shown in the error box, Nothing is returned and swModel is left as Nothing.
        Dim swSpec As DocumentSpecification = Nothing
        Dim oParm As String
        oParm = GetDrawName(docType)
        swSpec = swAppObj.GetOpenDocSpec(oParm)
        swSpec.DocumentType = swDocumentTypes_e.swDocDRAWING
        swSpec.ReadOnly = True
        swSpec.Silent = True
        swModel = swAppObj.OpenDoc7(swSpec)
        If IsNothing(swModel) Then
            errMsgStr = oParm & "が開けませんでした"
            Call Utility.errMsgBox(errMsgStr, 0)
            GetDocObj = Nothing
            Exit Function
        End If
        swSpec = Nothing
        swDraw = swModel
        GetDocObj = swModel
    End Function
    '指定された図面オブジェクトを取得します
    Public Function GetDrawObj(tempDrawName As String) As ModelDoc2
        ' Same open sequence as GetDocObj but with a path supplied by the caller, so failures
        ' report tempDrawName itself.
        Dim swSpec As DocumentSpecification = Nothing
        swSpec = swAppObj.GetOpenDocSpec(tempDrawName)
        swSpec.DocumentType = swDocumentTypes_e.swDocDRAWING
        swSpec.ReadOnly = True
        swSpec.Silent = True
        swModel = swAppObj.OpenDoc7(swSpec)
        If IsNothing(swModel) Then
            errMsgStr = tempDrawName & "が開けませんでした"
            Call Utility.errMsgBox(errMsgStr, 0)
            GetDrawObj = Nothing
            Exit Function
        End If
        swSpec = Nothing
        swDraw = swModel
        GetDrawObj = swModel
    End Function
    'モデルを取得します
    Public Function GetModelObj() As ModelDoc2
        ' Returns the cached document without checking it, so the result is Nothing after
        ' FreeModelObj or after a failed open.
        GetModelObj = swModel
    End Function
    'レイヤーマネージャーを取得します
    Public Function GetLayerMgrObj() As LayerMgr
        ' Uses swModel directly, so it needs a document to be set.
        GetLayerMgrObj = swModel.GetLayerManager
    End Function
    '最初のビューを取得します
    Public Function GetFstView() As View
        ' In a drawing, GetFirstView returns the sheet itself. It also becomes swView, so the
        ' wrappers below act on the sheet until SetCurrentViewObj moves to a model view.
        swView = swDraw.GetFirstView()
        GetFstView = swView
    End Function
    '指定された固有値を取得します
    Public Function GetSWDblVal(swVal As Integer) As Double
        ' Reads a document preference by its raw id through the ModelDoc2 call, not the extension
        ' call used by the dimension helpers.
        GetSWDblVal = swModel.GetUserPreferenceDoubleValue(swVal)
    End Function
    '現在のビューオブジェクトを設定します
    Public Sub SetCurrentViewObj(curView As View)
        ' Every view wrapper and every transform helper below reads this view, so it must be set
        ' before them and changed when moving to another view.
        swView = curView
    End Sub
    '指定された固有値を取得します
    Public Function GetSWIntVal(swVal As Integer) As Integer
        GetSWIntVal = swModel.GetUserPreferenceIntegerValue(swVal)
    End Function
    '変形行列を取得します
    Public Function GetXFormObj()
        ' The returned array is the view transform that GetSPEP, GetSPEP2, GetCP, GetNurbs,
        ' GetNurbs2 and GetSParam consume. They use elements 0–8 as a 3×3 matrix and elements 9–10
        ' as an offset.
        GetXFormObj = swView.GetViewXform
    End Function
    'ラインの数を取得します
    Public Function GetLineCnt(opt As Integer) As Integer
        ' This wrapper and the others down to GetIsModelBreak forward straight to swView. Each
        ' needs a view to be set first and passes the API's result through unchanged.
        GetLineCnt = swView.GetLineCount2(opt)
    End Function
    'アークの数を取得します
    Public Function GetArcCnt() As Integer
        GetArcCnt = swView.GetArcCount()
    End Function
    '楕円の数を取得します
    Public Function GetEllipseCnt() As Integer
        GetEllipseCnt = swView.GetEllipseCount()
    End Function
    '断面線の数を取得します
    Public Function GetSecLineCnt(ByRef secSize As Integer) As Integer
        ' secSize is passed by reference, so the size output that GetSectionLineCount2 fills
        ' reaches the caller along with the count.
        GetSecLineCnt = swView.GetSectionLineCount2(secSize)
    End Function
    'ハッチの数を取得します
    Public Function GetFaceHatchCnt() As Integer
        GetFaceHatchCnt = swView.GetFaceHatchCount()
    End Function
    'スケッチオブジェクトを取得します
    Public Function GetSketchObj() As Sketch
        GetSketchObj = swView.GetSketch()
    End Function
    'ラインオブジェクトを取得します
    Public Function GetLineObj(opt As Integer)
        GetLineObj = swView.GetLines4(opt)
    End Function
    'アークオブジェクトを取得します
    Public Function GetArcObj()
        GetArcObj = swView.GetArcs4()
    End Function
    '楕円オブジェクトを取得します
    Public Function GetEllipseObj()
        GetEllipseObj = swView.GetEllipses5()
    End Function
    'スプラインオブジェクトを取得します
    Public Function GetSplineObj()
        GetSplineObj = swView.GetSplines3()
    End Function
    '断面線情報オブジェクトを取得します
    Public Function GetSLInfoObj()
        GetSLInfoObj = swView.GetSectionLineInfo2()
    End Function
    '断面線文字列の取得します
    Public Function GetSLStringObj()
        GetSLStringObj = swView.GetSectionLineStrings()
    End Function
    '断面情報オブジェクトを取得します
    Public Function GetSectionObj()
        GetSectionObj = swView.GetSection()
    End Function
    'ハッチオブジェクトを取得します
    Public Function GetFaceHatchObj()
        GetFaceHatchObj = swView.GetFaceHatches()
    End Function
    '図面がブレイクビューかを取得します
    Public Function GetIsBroken() As Boolean
        GetIsBroken = swView.IsBroken()
    End Function
    '図面がブレイク中かを返します
    Public Function GetIsModelBreak() As Boolean
        GetIsModelBreak = swView.IsModelBreakState()
    End Function
    'ユーティリティメソッド
    'レイヤー作成処理
    Private Sub CreateAsmLayer(swDrawComp As DrawingComponent, preLayerName As String, sLayerName As String)
        '非表示の部品をチェック
        If swDrawComp.Visible Then
            ' Hidden components, suppressed components and non-root components with children are
            ' filtered out before any naming, so only visible leaf components can receive a layer.
            Dim swComp As Component2 = Nothing
            '親コンポーネントオブジェクト取得
            swComp = swDrawComp.Component
            If Not IsNothing(swComp) Then
                '非表示か？
                If swComp.Visible = swComponentVisibility_e.swComponentHidden Then
                    swComp = Nothing
                    Exit Sub      '非表示なので出力しない
                End If
                '非表示か？
                If swComp.IsHidden(False) Then
                    swComp = Nothing
                    Exit Sub      '非表示なので出力しない
                End If
                '削除されていないか？
                If swComp.IsSuppressed Then
                    swComp = Nothing
                    Exit Sub      '非表示なので出力しない
                End If
                ' A component with children is skipped unless its drawing component is the root,
                ' so the parent assemblies get no layer of their own.
                If UBound(swComp.GetChildren) > -1 And Not swDrawComp.IsRoot Then
                    swComp = Nothing
                    Exit Sub      '親コンポーネントの定義なので出力しない
                End If
            End If
            swComp = Nothing

            ' Drops the parent name plus one separator character from the front. For preLayerName
            ' "Asm-1" and sLayerName "Asm-1/Part-2", Mid starts at position 7 and leaves "Part-2".
            sLayerName = Mid(sLayerName, Len(preLayerName) + 2)
            ' Any remaining slash or at-sign becomes an underscore, so a remainder such as
            ' "Sub-1/Part-2" becomes "Sub-1_Part-2" before the suffix trim below.
            sLayerName = Replace(sLayerName, "/", "_")
            sLayerName = Replace(sLayerName, "@", "_")
            ' ProcessDrawingComponent passes the root's own name as both arguments, so the
            ' remainder is empty and the root ends here without a layer.
            If sLayerName = "" Then
                sLayerName = "Assembly root"
                Exit Sub
            End If
            Dim nIndex As Integer
            ' InStrRev finds the last hyphen and everything from it is cut. "Part-2" has its
            ' hyphen at position 5, so nIndex is 4 and the name becomes "Part". Names that differ
            ' only after the last hyphen therefore share one layer name. A name with no hyphen, or
            ' with its only hyphen first, is kept whole.
            nIndex = InStrRev(sLayerName, "-") - 1
            If nIndex > 0 Then
                sLayerName = Mid(sLayerName, 1, nIndex)
            End If
            ' The layer is created with the parent name as its second argument and zero colour,
            ' style and width arguments. The component is moved onto it only when CreateLayer
            ' reports success.
            If swDraw.CreateLayer(sLayerName, preLayerName, 0, 0, 0, True) Then
                swDrawComp.Layer = sLayerName
            End If
        End If
    End Sub
    '再帰的な関数でドローイングコンポーネントからドローイングコンポーネントへアクセス
    Public Sub ProcessDrawingComponent(swDrawComp As DrawingComponent, preStr As String)
        ' Depth-first walk: each component is handled before its children, and each child gets
        ' this component's name as the prefix that CreateAsmLayer strips from the child's own
        ' name.
        Dim obj = Nothing
        '量件ならレイヤーを処理する
        Call CreateAsmLayer(swDrawComp, preStr, swDrawComp.Name)
        '子コンポーネントに移動
        obj = swDrawComp.GetChildren()
        Dim nCount As Integer
        ' The loop bound comes from GetChildrenCount, not from the array's length, so the two must
        ' agree. A Nothing array skips the recursion.
        nCount = swDrawComp.GetChildrenCount
        If Not IsNothing(obj) Then
            For i As Long = 0 To nCount - 1
                '再帰呼び出しにて処理を行う
                Call ProcessDrawingComponent(obj(i), swDrawComp.Name)
            Next
        End If
        obj = Nothing
    End Sub
    'アセンブリレイヤー設定
    Public Sub setAsmLayer(layMode As Integer)
        ' This local swView shadows the module field, so walking the views here leaves the view
        ' used by the wrappers unchanged.
        Dim swView As View = Nothing
        Dim swAssyDoc As ModelDoc2 = Nothing
        Dim vdType As Integer
        Dim swLMgr As LayerMgr = Nothing
        Dim nCount As Integer
        ' Records the drawing's existing layer count in the global layerCountShift; a count of
        ' zero leaves its previous value.
        swLMgr = swModel.GetLayerManager()
        If Not IsNothing(swLMgr) Then
            nCount = swLMgr.GetCount
            If nCount > 0 Then
                layerCountShift = nCount
            End If
            swLMgr = Nothing
        End If
        ' GetFirstView yields the sheet, so the first model view is the next one. A drawing with
        ' no model view returns without creating layers.
        swView = swDraw.GetFirstView()
        If Not IsNothing(swView) Then
            swView = swView.GetNextView()
            If IsNothing(swView) Then
                Exit Sub
            End If
        End If
        ' Only the first model view's referenced document decides the type. If that document is
        ' Nothing, vdType becomes 0 and the assembly branch is skipped.
        swAssyDoc = swView.ReferencedDocument
        If Not IsNothing(swAssyDoc) Then
            vdType = swAssyDoc.GetType()
        Else
            vdType = Nothing
        End If
        ' Layers are built only when layMode asks for all view layers and the first view shows an
        ' assembly. Every view from there on then has its root drawing component walked, with the
        ' root name as the starting prefix.
        If layMode = swViewLayerEnum.swViewLayerAll And swDocumentTypes_e.swDocASSEMBLY = vdType Then
            While Not (IsNothing(swView))
                Dim swRootComp As DrawingComponent = Nothing
                swRootComp = swView.RootDrawingComponent    '  At the top assembly level
                Call ProcessDrawingComponent(swRootComp, swRootComp.Name)
                swView = swView.GetNextView()
            End While
        End If
        swAssyDoc = Nothing
        swView = Nothing
    End Sub
    '重複チェック関数
    Public Function getUseLayer(layerCount As Long, mdLComm As String, comment() As String) As Long
        ' Linear search over the first layerCount entries. It returns the first matching index, so
        ' a duplicate name always resolves to the lowest index; no match gives -1.
        Dim i As Long
        For i = 0 To layerCount - 1
            If mdLComm = comment(i) Then
                getUseLayer = i
                Exit Function
            End If
        Next
        getUseLayer = -1
    End Function
    'レイヤー属性検索
    Public Sub SetLayerAttr(docCount As Long, pDBAObj As Object)
        ' Builds the "3D-" layer names from the drawing and writes them, with visibility flags,
        ' into numbered slots 1–255. It picks a base slot that avoids slots already in use, and
        ' sets the globals layerCount and startLayer that GetLayerNum later reads.
        Dim swLayerMgr As LayerMgr = Nothing
        Dim swLayer As Layer = Nothing
        Dim pDBAObj2 = Nothing
        Dim pDBOtObj = Nothing
        Dim layerList = Nothing
        ' When pDBAObj is given, slots are written to both it and pDBObj and the existing slots
        ' are scanned. When it is Nothing, only pDBObj is written and the scan below is skipped.
        If IsNothing(pDBAObj) = False Then
            pDBAObj2 = pDBAObj
            pDBOtObj = pDBObj
        Else
            pDBAObj2 = pDBObj
            pDBOtObj = Nothing
        End If
        layerCount = 0
        ' Index 0 is always "3D-No Layer" and visible; it stands for entities that carry no layer.
        Dim orgLayer(1) As String
        orgLayer(0) = "3D-No Layer"
        Dim onoffLayer(1) As Long, useGroup() As Long
        onoffLayer(0) = 0
        swLayerMgr = swModel.GetLayerManager
        If IsNothing(swLayerMgr) = False Then                                           'レイヤーマネージャーが取得できた。
            layerCount = swLayerMgr.GetCount                                            '図面内のレイヤー数を取得
            If layerCount > 0 Then                                                      'レイヤーが存在している
                layerList = swLayerMgr.GetLayerList()                                   'レイヤーリストの取得
                If IsNothing(layerList) = False Then                                    'レイヤーリストが取得できていれば
                    Dim count As Integer
                    count = UBound(layerList) + 1
                    ' layerCount becomes the number of drawing layers plus the no-layer entry, so
                    ' 3 layers give 4 entries, indices 0–3.
                    layerCount = count + 1
                    ReDim orgLayer(layerCount)                                          'オリジナルレイヤー用配列の指定
                    ReDim onoffLayer(layerCount)                                        '表示・非表示保持用配列の指定
                    orgLayer(0) = "3D-No Layer"
                    onoffLayer(0) = 0
                    Dim nm As String                                                    'レイヤー名用変数
                    For i As Integer = 0 To count - 1
                        nm = layerList(i)                                               'Layerインターフェースで使用するためのレイヤー名変数
                        swLayer = swLayerMgr.GetLayer(nm)                               'レイヤーインターフェース取得
                        ' Each drawing layer is stored one index up with a "3D-" prefix. A visible
                        ' layer gets display flag 0 and a hidden one gets 1.
                        orgLayer(i + 1) = "3D-" & swLayer.Name                          '図面のレイヤーに"3D-"という文字列を加える
                        If swLayer.Visible = True Then                                  '表示・非表示のチェック
                            onoffLayer(i + 1) = 0                                       '使用するので表示にする。
                        Else
                            onoffLayer(i + 1) = 1                                       '使用しないので非表示にする。
                        End If
                    Next
                    layerList = Nothing
                End If
            End If
            swLayerMgr = Nothing
        End If
        ' With no layers, slot 1 gets "3D-No Layer", visible, and nothing else is written. This
        ' layerCount of 0 also makes the Put*DbAttr routines use layer 1.
        If layerCount = 0 Then                                                          'レイヤーが作成されていない
            pDBAObj2.SetLayerCom(1, "3D-No Layer")
            pDBAObj2.SetLayerDisp(1, 0)
            If IsNothing(pDBOtObj) = False Then
                pDBOtObj.SetLayerCom(1, "3D-No Layer")
                pDBOtObj.SetLayerDisp(1, 0)
            End If
            Exit Sub
        End If
        ReDim useGroup(layerCount + 1)                                                  '使用汎用アドバンスレイヤー保持用配列指定
        Dim i2 As Integer                                                               '汎用ビジュアルレイヤーのループ用
        For i2 = 0 To (layerCount - 1)                                                  '配列初期化
            useGroup(i2) = 0
        Next
        ' startLayer is reset on every call, so it is 0 unless the rules below raise it.
        startLayer = 0
        Dim maxALay As Long, maxDLay As Long
        maxALay = 0
        maxDLay = 0
        Dim comment As String                                                           '呼び出し元で使用するレイヤー番号用変数
        ' Scans every slot of the target. A slot whose comment matches one of the names records
        ' its slot number in useGroup. Any slot holding a matching or "3D-"-prefixed comment
        ' raises maxDLay, so maxDLay ends as the highest "3D-" slot. maxALay ends as the highest
        ' slot whose GetLayerStat is 1.
        If IsNothing(pDBOtObj) = False Then                                             'SWXの場合
            For i2 = 1 To 255                                                           '汎用ビジュアルレイヤー番号開始～２５５
                comment = ""
                If pDBAObj2.GetLayerCom(i2, comment) = 1 Then
                    ' A comment of two characters or fewer cannot hold the "3D-" prefix, so it is
                    ' ignored.
                    If Len(comment) > 2 Then
                        Dim tmpL As Long
                        tmpL = getUseLayer(layerCount, comment, orgLayer)
                        If tmpL > -1 Then
                            useGroup(tmpL) = i2
                            maxDLay = i2
                        ElseIf Left(comment, 3) = "3D-" Then
                            maxDLay = i2
                        End If
                    End If
                End If
                If 1 = pDBAObj2.GetLayerStat(i2) Then
                    maxALay = i2
                End If
            Next
        End If
        Dim maxC As Long, maxC2 As Long
        maxC = 0
        maxC2 = 0
        ' maxC counts the names not found in any slot. maxC2 stays 1 only if no slot from
        ' maxDLay+1 through maxDLay+1+maxC reports status 1. In that case the names are appended
        ' directly after the last "3D-" slot.
        If maxDLay > 0 Then                                                             '使用されている汎用ビジュアルレイヤーが最大値を超えている
            Dim j As Integer
            For j = 0 To (layerCount - 1)
                If useGroup(j) = 0 Then
                    maxC = maxC + 1
                End If
            Next
            maxC2 = 1
            For i2 = maxDLay + 1 To (maxDLay + 1 + maxC)
                If pDBAObj2.GetLayerStat(i2) = 1 Then
                    maxC2 = 0
                End If
            Next
        End If
        ' Otherwise the base moves past slots in use, in steps. With maxALay 50 the base is 100,
        ' with 150 it is 200, and with 230 it is 231. When docCount is 0 or no slot is in use, it
        ' stays 0.
        If docCount > 0 And maxALay > 0 Then
            startLayer = 100
            If maxALay > 200 Then
                startLayer = maxALay + 1
            ElseIf maxALay > 100 Then
                startLayer = 200
            End If
        End If
        Dim ret As Long
        ' Entry i2 goes to slot base+i2+1. With startLayer 100 and four entries, "3D-No Layer"
        ' lands in slot 101 and the drawing layers in 102–104. In the append case the base is
        ' maxDLay, and startLayer is set to it so that later lookups use the same base. Slots
        ' outside 1–255 are skipped.
        For i2 = 0 To layerCount - 1
            If maxC2 = 1 Then
                ret = i2 + maxDLay + 1
                startLayer = maxDLay
            Else
                ret = i2 + startLayer + 1
            End If
            If ret > 0 And ret < 256 Then
                Dim ansly As Integer
                Dim ansOf As Integer
                Dim comS As String
                ansly = CInt(ret)
                ansOf = CInt(onoffLayer(i2))
                comS = orgLayer(i2)
                If comS.Length > 0 Then
                    pDBAObj2.SetLayerCom(ansly, comS)
                    pDBAObj2.SetLayerDisp(ansly, ansOf)
                    If IsNothing(pDBOtObj) = False Then
                        pDBOtObj.SetLayerCom(ansly, comS)
                        pDBOtObj.SetLayerDisp(ansly, ansOf)
                    End If
                End If
            End If
        Next
        orgLayer = Nothing
        onoffLayer = Nothing
        useGroup = Nothing
        swLayerMgr = Nothing
        swLayer = Nothing
    End Sub
    'RGB属性を性対応する番号に変換する
    Public Function GetRGBNum(ByVal entColor As Long) As Long
        ' Maps a packed colour to a palette number by searching the RGBNUM table from index 9 to
        ' 253. An exact match returns index+1 at once. Otherwise the entry with the smallest sum
        ' of per-byte differences wins, and on ties the earliest index is kept.
        Dim i As Integer
        Dim Red1 As Integer, Green1 As Integer, Blue1 As Integer
        Dim Red2 As Integer, Green2 As Integer, Blue2 As Integer
        Dim diff As Integer, sdiff As Integer
        Dim retNum As Long
        '各要素ごとの差の合計が最小の色を選択する
        Red1 = entColor \ &H10000
        Green1 = (entColor - Red1 * &H10000) \ &H100
        Blue1 = CInt(entColor - Red1 * &H10000 - Green1 * &H100)
        ' Starts from a large best distance, so retNum stays 1 only if no table entry comes closer
        ' than that.
        sdiff = RGB(255, 255, 255)
        retNum = 1
        For i = 9 To &HFD
            If entColor = RGBNUM(i) Then
                retNum = i + 1
                GetRGBNum = retNum
                Exit Function
            End If
            Red2 = RGBNUM(i) \ &H10000
            Green2 = (RGBNUM(i) - Red2 * &H10000) \ &H100
            Blue2 = CInt(RGBNUM(i) - Red2 * &H10000 - Green2 * &H100)
            diff = Math.Abs(Blue1 - Blue2) + Math.Abs(Green1 - Green2) + Math.Abs(Red1 - Red2)
            If diff < sdiff Then
                sdiff = diff
                retNum = i + 1
            End If
        Next
        ' Entry 254 is outside the loop and is checked only for an exact match, which returns 255.
        If entColor = RGBNUM(&HFE) Then
            GetRGBNum = &HFF
        Else
            GetRGBNum = retNum
        End If
    End Function
    'アドバンスレイヤー変換
    Public Function GetColorNum(ByVal entColor As Long) As Long
        ' Cases are tested in order and the first match decides. In VB, &HFFFFFFFF is the Integer
        ' -1 and RGB(0,0,0) is 0, so 0 and -1 both give 1. RGB puts red in the low byte, so
        ' RGB(255,0,0) is 255 and RGB(0,0,255) is 16711680.
        Select Case entColor
            Case 0, &HFFFFFFFF, RGB(0, 0, 0)      ' 色なし
                GetColorNum = 1
            Case RGB(255, 0, 0)
                GetColorNum = 2
            Case RGB(0, 255, 0)
                GetColorNum = 3
            Case RGB(255, 255, 0)
                GetColorNum = 4
            Case RGB(0, 0, 255)
                GetColorNum = 5
            Case RGB(255, 0, 255)
                GetColorNum = 6
            Case RGB(0, 255, 255)
                GetColorNum = 7
            Case RGB(128, 128, 128)
                GetColorNum = 8
            Case 5
                GetColorNum = 5
            Case RGB(38, 0, 0)
                GetColorNum = 1
            Case RGB(192, 192, 192)
                GetColorNum = 17
            ' Any other colour goes through the palette search, and results above 8 are raised by
            ' 8, so a palette number of 10 becomes 18.
            Case Else                       'RGB属性を対応する番号に
                GetColorNum = GetRGBNum(entColor)
                If GetColorNum > 8 Then
                    GetColorNum = GetColorNum + 8
                End If
                ' The value 62 is forced to 1 whenever useMdlClr is False, overriding the palette
                ' result.
                If entColor = 62 And useMdlClr = False Then
                    GetColorNum = 1
                End If
        End Select
    End Function
    'アドバンスラインフォント変換
    Public Function GetLineFontName(entLFont As Long, entLStyle As Long) As Long
        ' Picks a font name from the drawing. entLStyle -1 means entLFont is used as the index. A
        ' style index below GetLineFontCount2 is used directly, and a larger index falls back to
        ' font 0. The name then maps to a code 0–7, and any name not in the list, such as one in
        ' another language, gives 0.
        Dim lfName As String
        If entLStyle = -1 Then
            lfName = swDraw.GetLineFontName2(entLFont)
        Else
            If entLStyle < swDraw.GetLineFontCount2() Then
                lfName = swDraw.GetLineFontName2(entLStyle)
            Else
                lfName = swDraw.GetLineFontName2(0)
            End If
        End If
        Select Case lfName
            Case "実線"
                GetLineFontName = 0
            Case "破線"
                GetLineFontName = 1
            Case "2点鎖線"
                GetLineFontName = 2
            Case "鎖線"
                GetLineFontName = 3
            Case "1点鎖線(中心線)"
                GetLineFontName = 4
            Case "点線"
                GetLineFontName = 5
            Case "細/太鎖線(切断面)"
                GetLineFontName = 6
            Case "ﾃﾞﾌｫﾙﾄ"
                GetLineFontName = 7
            Case Else
                GetLineFontName = 0
        End Select
    End Function
    'アドバンスラインスタイル変換
    Public Function GetLineTypeNum(entLType As Long) As Long
        ' Translates a line style index into the output style number: 0→1, 1→2, 2→5, 3→7, 4→4, 5→3
        ' and 6→6, while 7 and any other value give 1. PutPolyDbAttr feeds it the codes from
        ' GetLineFontName, so a font code of 1 becomes style 2.
        Select Case entLType
            Case 0
                GetLineTypeNum = 1
            Case 1
                GetLineTypeNum = 2
            Case 2
                GetLineTypeNum = 5
            Case 3
                GetLineTypeNum = 7
            Case 4
                GetLineTypeNum = 4
            Case 5
                GetLineTypeNum = 3
            Case 6
                GetLineTypeNum = 6
            Case 7
                GetLineTypeNum = 1
            Case Else
                GetLineTypeNum = 1
        End Select
    End Function
    'アドバンス線幅変換
    Public Function GetLineWidthNum(entLWidth As Long) As Long
        ' A width index n from 0 to 7 maps to n+1, and -1 maps like 0. The values 8, 9 and
        ' everything else fall back to 1.
        Select Case entLWidth
            Case -1
                GetLineWidthNum = 1
            Case 0
                GetLineWidthNum = 1
            Case 1
                GetLineWidthNum = 2
            Case 2
                GetLineWidthNum = 3
            Case 3
                GetLineWidthNum = 4
            Case 4
                GetLineWidthNum = 5
            Case 5
                GetLineWidthNum = 6
            Case 6
                GetLineWidthNum = 7
            Case 7
                GetLineWidthNum = 8
            Case 8
                GetLineWidthNum = 1
            Case 9
                GetLineWidthNum = 1
            Case Else
                GetLineWidthNum = 1
        End Select
    End Function
    'レイヤー番号をアドバンスレイヤー番号に変換
    Public Function GetLayerNum(ByVal entLayerID As Long, ByRef lnColor As Long, ByRef lnStyle As Long, ByRef lnWidth As Long) As Long
        ' Turns a layer ID into a slot number offset by startLayer. For a real layer it also
        ' returns that layer's colour, style and width through the ByRef arguments.
        Dim swLayerMgr As LayerMgr = Nothing
        Dim swLayer As Layer = Nothing
        Dim Ret As Long
        swLayerMgr = swModel.GetLayerManager()
        '引数がないならレイヤー属性で
        If entLayerID < 0 Then
            Ret = 1
        Else
            ' The ID must fit in a Short for the CShort conversion.
            swLayer = swLayerMgr.GetLayerById(CShort(entLayerID))
            ' Real layers sit at startLayer+ID+2, so startLayer 100 and ID 3 give slot 105.
            Ret = swLayer.GetID + 2
            lnColor = GetColorNum(swLayer.Color)            '色取得
            lnStyle = GetLineTypeNum(swLayer.Style)         'ラインスタイル取得
            lnWidth = GetLineWidthNum(swLayer.Width)        '線幅取得─
        End If
        GetLayerNum = startLayer + Ret
        ' The result is capped at 255, the highest slot: startLayer 250 with ID 10 gives 262,
        ' which is returned as 255.
        If GetLayerNum > 255 Then
            GetLayerNum = 255
        End If
        swLayerMgr = Nothing
        swLayer = Nothing
    End Function
    'レイヤー名称をアドバンスレイヤー番号に変換
    Public Function GetLNumByName(entLayer As String, ByRef lnColor As Long, ByRef lnStyle As Long, ByRef lnWidth As Long) As Long
        Dim swLayer As Layer = Nothing
        Dim Ret As Long
        '引数がないならレイヤー属性で
        If entLayer = "" Then
            GetLNumByName = 1
            Exit Function
        End If
        swLayer = swModel.GetLayerManager().GetLayer(entLayer)
        Ret = swLayer.GetID
        If Ret < 1 Then
            Ret = 1
        Else
            lnColor = GetColorNum(swLayer.Color)            '色取得
            lnStyle = GetLineTypeNum(swLayer.Style)         'ラインスタイル取得
            lnWidth = GetLineWidthNum(swLayer.Width)        '線幅取得─
        End If
        GetLNumByName = Ret
        swLayer = Nothing
    End Function
    'ポリライン属性解析
    Public Function GetLongValue(vPolylines As Object, ByRef polyCount As Long) As Long
        ' Cursor reader: it returns the element at polyCount and moves the cursor on by one, so
        ' successive calls walk a flat variant array in order. GetDoubleValue and GetBoolValue do
        ' the same with other result types.
        GetLongValue = vPolylines(polyCount)
        polyCount = polyCount + 1
    End Function
    Public Function GetDoubleValue(vPolylines As Object, ByRef polyCount As Long) As Double
        GetDoubleValue = vPolylines(polyCount)
        polyCount = polyCount + 1
    End Function
    Public Function GetBoolValue(vPolylines As Object, ByRef polyCount As Long) As Boolean
        GetBoolValue = vPolylines(polyCount)
        polyCount = polyCount + 1
    End Function
    '寸法精度の取得
    Public Function GetDimPrecValue(Type2 As Integer, mode As Integer) As Long
        ' The dimension type picks the preference option, and mode picks the preference id: 1
        ' gives 24, 2 gives 25, 3 gives 26 and any other mode 27. Types other than the six listed
        ' use the general dimension option. Each call reads swModel afresh instead of the globals
        ' that GetDocumentDimPrec fills.
        Dim swModDocExt As ModelDocExtension
        swModDocExt = swModel.Extension
        Select Case Type2
            Case MD3DIMTYPE.MD3_ANGLEDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingAngleDimension)        ' Dimension Precision: Angular
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingAngleDimension)        ' Dimension Precision: Angular
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingAngleDimension)        ' Dimension Precision: Angular
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingAngleDimension)        ' Dimension Precision: Angular
                End If
            Case MD3DIMTYPE.MD3_RADDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingRadiusDimension)         ' Dimension Precision: Radial
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingRadiusDimension)         ' Dimension Precision: Radial
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingRadiusDimension)         ' Dimension Precision: Radial
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingRadiusDimension)         ' Dimension Precision: Radial
                End If
            Case MD3DIMTYPE.MD3_DIAMDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingDiameterDimension)         ' Dimension Precision: Diameter
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingDiameterDimension)         ' Dimension Precision: Diameter
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingDiameterDimension)         ' Dimension Precision: Diameter
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingDiameterDimension)         ' Dimension Precision: Diameter
                End If
            Case MD3DIMTYPE.MD3_ARCDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingArcLengthDimension)      ' Dimension Precision: Arc Lengths
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingArcLengthDimension)      ' Dimension Precision: Arc Lengths
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingArcLengthDimension)      ' Dimension Precision: Arc Lengths
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingArcLengthDimension)      ' Dimension Precision: Arc Lengths
                End If
            Case MD3DIMTYPE.MD3_CMFDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingChamferDimension)       ' Dimension Precision: CM Feature
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingChamferDimension)       ' Dimension Precision: CM Feature
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingChamferDimension)       ' Dimension Precision: CM Feature
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingChamferDimension)       ' Dimension Precision: CM Feature
                End If
            Case MD3DIMTYPE.MD3_ORDERDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingOrdinateDimension)        ' Dimension Precision: Ordinate
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingOrdinateDimension)        ' Dimension Precision: Ordinate
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingOrdinateDimension)        ' Dimension Precision: Ordinate
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingOrdinateDimension)        ' Dimension Precision: Ordinate
                End If
            Case MD3DIMTYPE.MD3_LINEARDIM
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingLinearDimension)          ' Dimension Precision: Linear
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingLinearDimension)          ' Dimension Precision: Linear
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingLinearDimension)          ' Dimension Precision: Linear
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingLinearDimension)          ' Dimension Precision: Linear
                End If
            Case Else
                If mode = 1 Then    ' 読み込んでいるのが単一寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(24, swUserPreferenceOption_e.swDetailingDimension)           ' Dimension Precision
                ElseIf mode = 2 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(25, swUserPreferenceOption_e.swDetailingDimension)           ' Dimension Precision
                ElseIf mode = 3 Then   ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(26, swUserPreferenceOption_e.swDetailingDimension)           ' Dimension Precision
                Else                  ' 読み込んでいるのが複数基準を使った寸法の場合
                    GetDimPrecValue = swModDocExt.GetUserPreferenceInteger(27, swUserPreferenceOption_e.swDetailingDimension)           ' Dimension Precision
                End If
        End Select
    End Function
    'デュアル寸法の精度を返します
    Public Function GetDualValue(ByRef dimVal As Double) As Double
        ' Preference 254 is read as a swLengthUnit_e value. dimVal is taken as millimetres, since
        ' the swMM case returns it unchanged, and converted into that unit: 50.8 gives 2 in inches
        ' and 5.08 in centimetres. Feet-and-inches is converted as plain inches, an unknown unit
        ' returns dimVal unchanged, and dimVal itself is not modified.
        Select Case swModel.Extension.GetUserPreferenceInteger(254, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
            Case swLengthUnit_e.swANGSTROM
                GetDualValue = dimVal * 10000000
            Case swLengthUnit_e.swCM
                GetDualValue = dimVal / 10
            Case swLengthUnit_e.swFEET
                GetDualValue = dimVal / 304.8
            Case swLengthUnit_e.swFEETINCHES
                GetDualValue = dimVal / 25.4
            Case swLengthUnit_e.swINCHES
                GetDualValue = dimVal / 25.4
            Case swLengthUnit_e.swMETER
                GetDualValue = dimVal / 1000
            Case swLengthUnit_e.swMICRON
                GetDualValue = dimVal * 1000
            Case swLengthUnit_e.swMIL
                GetDualValue = dimVal / 25.4 * 1000
            Case swLengthUnit_e.swMM
                GetDualValue = dimVal
            Case swLengthUnit_e.swNANOMETER
                GetDualValue = dimVal * 1000000
            Case swLengthUnit_e.swUIN
                GetDualValue = dimVal / 25.4 * 1000000
            Case Else
                GetDualValue = dimVal
        End Select
    End Function
    'デュアル寸法の精度を取得します
    Public Function GetDualPosValue(Type2 As Integer) As Long
        ' Reads preference 14 for the option that matches the dimension type, falling back to the
        ' general option for any other type.
        Dim swModDocExt As ModelDocExtension
        swModDocExt = swModel.Extension
        Select Case Type2
            Case MD3DIMTYPE.MD3_LINEARDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingLinearDimension)      ' Dual Dimension Display Setting
            Case MD3DIMTYPE.MD3_ANGLEDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingAngleDimension)     ' Dual Dimension Display Setting
            Case MD3DIMTYPE.MD3_RADDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingRadiusDimension)      ' Dual Dimension Display Setting
            Case MD3DIMTYPE.MD3_DIAMDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingDiameterDimension)      ' Dual Dimension Display Setting
            Case MD3DIMTYPE.MD3_ARCDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingArcLengthDimension)      ' Dual Dimension Display Setting
            Case MD3DIMTYPE.MD3_CMFDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingChamferDimension)      ' Dual Dimension Display Setting
            Case MD3DIMTYPE.MD3_ORDERDIM
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingOrdinateDimension)      ' Dual Dimension Display Setting
            Case Else
                GetDualPosValue = swModDocExt.GetUserPreferenceInteger(14, swUserPreferenceOption_e.swDetailingDimension)      ' Dual Dimension Display Setting
        End Select
    End Function
    'ロー小文字寸法の精度を取得します
    Public Function GetLowTextValue(Type2 As Integer) As Boolean
        Dim tValue As Boolean
        Dim swModDocExt As ModelDocExtension
        swModDocExt = swModel.Extension
        ' Returns True only when preference 372 reads exactly 1 for the type's option. Ordinate
        ' dimensions and unlisted types have no case here, so they always give False.
        tValue = False
        Select Case Type2
            Case MD3DIMTYPE.MD3_LINEARDIM
                If swModDocExt.GetUserPreferenceInteger(372, swUserPreferenceOption_e.swDetailingLinearDimension) = 1 Then
                    tValue = True
                End If
            Case MD3DIMTYPE.MD3_ANGLEDIM
                If swModDocExt.GetUserPreferenceInteger(372, swUserPreferenceOption_e.swDetailingAngleDimension) = 1 Then
                    tValue = True
                End If
            Case MD3DIMTYPE.MD3_RADDIM
                If swModDocExt.GetUserPreferenceInteger(372, swUserPreferenceOption_e.swDetailingRadiusDimension) = 1 Then
                    tValue = True
                End If
            Case MD3DIMTYPE.MD3_DIAMDIM
                If swModDocExt.GetUserPreferenceInteger(372, swUserPreferenceOption_e.swDetailingDiameterDimension) = 1 Then
                    tValue = True
                End If
            Case MD3DIMTYPE.MD3_ARCDIM
                If swModDocExt.GetUserPreferenceInteger(372, swUserPreferenceOption_e.swDetailingArcLengthDimension) = 1 Then
                    tValue = True
                End If
            Case MD3DIMTYPE.MD3_CMFDIM
                If swModDocExt.GetUserPreferenceInteger(372, swUserPreferenceOption_e.swDetailingChamferDimension) = 1 Then
                    tValue = True
                End If
        End Select
        GetLowTextValue = tValue
    End Function
    '断面線アドバンスラインスタイル変換
    Public Function GetSectionViewLSDisplay() As Long
        ' Returns preference 542 unconverted, while GetSectionLineStyle passes preference 62
        ' through GetLineTypeNum, so a stored 2 comes back as 5.
        GetSectionViewLSDisplay = swModel.Extension.GetUserPreferenceInteger(542, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
    End Function
    '断面線アドバンスラインスタイル変換
    Public Function GetSectionLineStyle() As Long
        GetSectionLineStyle = GetLineTypeNum(swModel.Extension.GetUserPreferenceInteger(62, swUserPreferenceOption_e.swDetailingNoOptionSpecified))
    End Function
    'ポリラインの座標の一つを取得する
    Public Function GetPolyPoints(vPolylines As Object, ByRef polyCount As Long) As Point3
        ' Reads x, y and z from the cursor, scales each by 1000 from the API's metres to
        ' millimetres, and advances the cursor by 3, the stride of one point in these arrays.
        With GetPolyPoints
            .x = vPolylines(polyCount) * 1000
            .y = vPolylines(polyCount + 1) * 1000
            .z = vPolylines(polyCount + 2) * 1000
        End With
        polyCount = polyCount + 3
    End Function
    '3点から円の中心を求める
    Public Function Circle3P(p1() As Double, p2() As Double, p3() As Double, ByRef retCp() As Double, ByRef dRad As Double) As Integer
        ' Both p2 and p3 are shifted to be relative to p1. Arrays are references, so the caller's
        ' p2 and p3 come back shifted.
        p2(0) = p2(0) - p1(0) : p2(1) = p2(1) - p1(1)
        p3(0) = p3(0) - p1(0) : p3(1) = p3(1) - p1(1)
        Dim det As Double
        ' det is zero when the three points are collinear. It is rounded to 6 places, so nearly
        ' collinear points also return 0.
        det = p2(1) * p3(0) - p3(1) * p2(0)
        If Math.Round(Math.Abs(det), 6) = 0 Then
            Circle3P = 0
            Exit Function
        End If

        Dim s2 As Double, s3 As Double, cx As Double, cy As Double
        s2 = p2(0) * p2(0) + p2(1) * p2(1)
        s3 = p3(0) * p3(0) + p3(1) * p3(1)
        ' Solves x2·cx + y2·cy = s2/2 and x3·cx + y3·cy = s3/2 for the centre relative to p1. For
        ' p1 (0,0), p2 (2,0) and p3 (0,2), det is -4 and cy = (4·0 − 4·2)/(2·−4) = 1. Then cx = (4
        ' − 0)/4 = 1, giving centre (1,1) and radius √2.
        cy = (s2 * p3(0) - s3 * p2(0)) / (2 * det)
        ' When p2's x offset rounds to zero, cx is taken from the p3 equation, to avoid dividing
        ' by that offset.
        If Math.Round(p2(0), 6) = 0 Then
            cx = (s3 - 2 * cy * p3(1)) / (2 * p3(0))
        Else
            cx = (s2 - 2 * cy * p2(1)) / (2 * p2(0))
        End If
        retCp(0) = cx + p1(0) : retCp(1) = cy + p1(1)
        dRad = Math.Sqrt(cx * cx + cy * cy)
        ' Centres or radii beyond 1e7 also return 0, so the huge circles that come from almost
        ' straight points count as failures.
        If Math.Abs(retCp(0)) > 10000000.0# Or Math.Abs(retCp(1)) > 10000000.0# Or Math.Abs(dRad) > 10000000.0# Then
            Circle3P = 0
            Exit Function
        End If
        Circle3P = 1
    End Function
    'ArcData
    Public Function GetArcData(vPolylines As Object, polyCount As Long, numPoint As Long, ByRef cp As Point3, ByRef sp As Point3, ByRef ep As Point3) As Double
        ' Accepts a polyline as an arc only if circles through three different triples of its
        ' points agree in radius to 2 decimals. Coordinates are scaled by 1000, only x and y are
        ' used, and polyCount is not advanced.
        Dim retCp(2) As Double, retSp(2) As Double, retEp(2) As Double, retMp(2) As Double, retTp(2) As Double, rad1 As Double, rad2 As Double
        Dim checkLen As Integer
        Dim mCount As Long
        checkLen = 2
        ' Points sit 3 values apart, so point k starts at polyCount+3k. With numPoint 9 the mid
        ' point is point 4 at offset 12 and the end point is point 8 at offset 24.
        mCount = Int(numPoint / 2)
        retSp(0) = vPolylines(polyCount) * 1000
        retSp(1) = vPolylines(polyCount + 1) * 1000
        retMp(0) = vPolylines(polyCount + mCount * 3) * 1000     '開始点と終了点と同じなら円の中心が求められない
        retMp(1) = vPolylines(polyCount + mCount * 3 + 1) * 1000     '開始点と終了点と同じなら円の中心が求められない
        retEp(0) = vPolylines(polyCount + (numPoint - 1) * 3) * 1000
        retEp(1) = vPolylines(polyCount + (numPoint - 1) * 3 + 1) * 1000
        Dim dumRes As Integer
        dumRes = mdAppObj.CalCirc3P(retSp, retMp, retEp, retCp, rad1)
        If dumRes = 1 Then
            ' The second check uses point Int(9/3)=3 with the start and mid points; the third uses
            ' point 6 with the mid and end points. cp, sp and ep are filled and rad1 is returned
            ' only if both later radii match rad1 within 0.01. Any failure returns 0 and leaves
            ' the outputs untouched.
            mCount = Int(numPoint / 3)
            retTp(0) = vPolylines(polyCount + mCount * 3) * 1000
            retTp(1) = vPolylines(polyCount + mCount * 3 + 1) * 1000
            dumRes = mdAppObj.CalCirc3P(retSp, retTp, retMp, retCp, rad2)
            If dumRes = 1 Then
                If Math.Round(Math.Abs(rad1 - rad2), checkLen) = 0 Then
                    mCount = Int(numPoint / 3) * 2
                    retTp(0) = vPolylines(polyCount + mCount * 3) * 1000
                    retTp(1) = vPolylines(polyCount + mCount * 3 + 1) * 1000
                    dumRes = mdAppObj.CalCirc3P(retMp, retTp, retEp, retCp, rad2)
                    If dumRes = 1 Then
                        If Math.Round(Math.Abs(rad1 - rad2), checkLen) = 0 Then
                            cp.x = retCp(0) : cp.y = retCp(1)
                            sp.x = retSp(0) : sp.y = retSp(1)
                            ep.x = retEp(0) : ep.y = retEp(1)
                            GetArcData = rad1
                            Exit Function
                        End If
                    End If
                End If
            End If
        End If
        GetArcData = 0
    End Function
    'CircileData
    Public Function GetCircleData(vPolylines As Object, polyCount As Long, numPoint As Long, ByRef retCp() As Double, ByRef retSp() As Double, ByRef retEp() As Double, ByRef dRad2 As Double) As Double
        Dim retMp(2) As Double, rad1 As Double
        Dim mCount As Long
        ' Uses the same point picks as GetArcData, and retSp and retEp receive the first and last
        ' points for the caller.
        mCount = Int(numPoint / 2)
        retSp(0) = vPolylines(polyCount) * 1000
        retSp(1) = vPolylines(polyCount + 1) * 1000
        retMp(0) = vPolylines(polyCount + mCount * 3) * 1000
        retMp(1) = vPolylines(polyCount + mCount * 3 + 1) * 1000
        retEp(0) = vPolylines(polyCount + (numPoint - 1) * 3) * 1000
        retEp(1) = vPolylines(polyCount + (numPoint - 1) * 3 + 1) * 1000
        Dim dumRes As Integer
        ' For a closed polyline, whose first and last points agree to 8 places, an extra circle is
        ' computed through the start, the point a third of the way along and the mid point, and
        ' its radius goes to dRad2. Open polylines leave dRad2 as the caller passed it.
        If Math.Round(Math.Abs(retSp(0) - retEp(0)), 8) = 0 And Math.Round(Math.Abs(retSp(1) - retEp(1)), 8) = 0 Then
            mCount = Int(numPoint / 3)
            Dim retTp(2) As Double
            retTp(0) = vPolylines(polyCount + mCount * 3) * 1000
            retTp(1) = vPolylines(polyCount + mCount * 3 + 1) * 1000
            dumRes = mdAppObj.CalCirc3P(retSp, retTp, retMp, retCp, dRad2)
        End If
        ' The returned radius always comes from the start, mid and end points, and only when
        ' CalCirc3P returns 1; otherwise the result is 0.
        dumRes = mdAppObj.CalCirc3P(retSp, retMp, retEp, retCp, rad1)
        If dumRes = 1 Then
            GetCircleData = rad1
        Else
            GetCircleData = 0
        End If
    End Function
    'DetailCircleData
    Public Function GetDetailCircleData(vPolylines As Object, polyCount As Long, numPoint As Long, ByRef cp As Point3, ByRef sp As Point3, ByRef ep As Point3, swAView As View) As Double
        Dim tp(2) As Double, rp(2) As Double, rr(2) As Double
        Dim detCircleCnt As Integer
        Dim retDetCircleCnt As Integer
        Dim swDetCir As DetailCircle = Nothing
        Dim retProfileItems = Nothing
        Dim swSketSeg As SketchSegment = Nothing
        Dim swProfileItems = Nothing
        Dim pItemCnt As Long
        Dim detStyle As Long
        Dim cirRadius As Double
        ' Matches the polyline against the view's detail circles. It returns the fitted radius and
        ' fills cp, sp and ep only when some circle displayed with style 1 has a profile arc whose
        ' radius times 1000 equals that radius to 3 decimals. No detail circles, no array or no
        ' match all give 0.
        detCircleCnt = swAView.GetDetailCircleCount2(retDetCircleCnt)
        If detCircleCnt < 1 Then
            GetDetailCircleData = 0
            Exit Function
        End If
        retProfileItems = swAView.GetDetailCircles()
        If IsNothing(retProfileItems) Then
            GetDetailCircleData = 0
            Exit Function
        End If
        Dim modRadius As Double
        Dim rCircleData As Double
        modRadius = 0
        ' tp, rp and rr receive the centre, start and end, and modRadius receives the closed-loop
        ' radius that GetCircleData computes separately.
        rCircleData = GetCircleData(vPolylines, polyCount, numPoint, tp, rp, rr, modRadius)
        For ind As Integer = 0 To detCircleCnt - 1 Step 1
            swDetCir = retProfileItems(ind)
            pItemCnt = swDetCir.GetProfileItemsCount()
            If pItemCnt > 0 Then
                detStyle = swDetCir.GetDisplay()
                swProfileItems = swDetCir.GetProfileItems()
                For jnd As Integer = 0 To pItemCnt - 1 Step 1
                    swSketSeg = swProfileItems(jnd)
                    If detStyle = 1 Then
                        ' Every profile item is cast to SketchArc here, so a style-1 detail circle
                        ' is expected to hold only arc items.
                        cirRadius = CType(swSketSeg, SketchArc).GetRadius * 1000
                        ' For a full, non-jagged outline the comparison switches to modRadius.
                        ' Once switched, rCircleData keeps that value for the remaining items and
                        ' circles.
                        If swDetCir.HasFullOutline And swDetCir.JaggedOutline = False Then
                            rCircleData = modRadius
                        End If
                        If Math.Round(Math.Abs(rCircleData - cirRadius), 3) = 0 Then
                            swDetCir = Nothing
                            retProfileItems = Nothing
                            swProfileItems = Nothing
                            cp.x = tp(0) : cp.y = tp(1)
                            sp.x = rp(0) : sp.y = rp(1)
                            ep.x = rr(0) : ep.y = rr(1)
                            GetDetailCircleData = rCircleData
                            Exit Function
                        End If
                    End If
                Next
            End If
        Next
        swDetCir = Nothing
        retProfileItems = Nothing
        swProfileItems = Nothing
        GetDetailCircleData = 0
    End Function
    '点データの取得
    Public Function GetPoints(entArray As Object, ByRef entIndex As Integer) As Point3
        ' Works like GetPolyPoints but does not move entIndex, so the caller must step it.
        With GetPoints
            .x = entArray(entIndex) * 1000
            .y = entArray(entIndex + 1) * 1000
            .z = entArray(entIndex + 2) * 1000
        End With
    End Function
    'ポリラインの座標の一つを取得する
    Public Function GetPolyEntAttr(vPolylines As Object, ByRef polyCount As Long) As PolyEntAttr
        ' The six consecutive values are the polyline attribute record in this order, and the
        ' cursor moves past all six.
        With GetPolyEntAttr
            .lineColor = vPolylines(polyCount)
            .lineStyle = vPolylines(polyCount + 1)
            .lineFont = vPolylines(polyCount + 2)
            .lineWeight = vPolylines(polyCount + 3)
            .layerID = vPolylines(polyCount + 4)
            .layerOverride = vPolylines(polyCount + 5)
        End With
        polyCount = polyCount + 6
    End Function
    '線属性データの取得
    Public Function GetEntAttr(entArray As Object, entIndex As Integer) As EntAttr
        ' Reads the same six positions as GetPolyEntAttr into differently named fields and does
        ' not move the cursor, since entIndex is passed by value.
        With GetEntAttr
            .color = entArray(entIndex + 0)
            .lineType = entArray(entIndex + 1)
            .lineStyleIndex = entArray(entIndex + 2)
            .lineWidth = entArray(entIndex + 3)
            .layerID = entArray(entIndex + 4)
            .layerOverride = entArray(entIndex + 5)
        End With
    End Function
    'ポリライン属性をDBに書き込み
    Public Sub PutDbAttr(entAttr As EntAttr)
        Dim defLayer As Long
        Dim defColor As Long = -1
        Dim defLineS As Long = -1
        Dim defLineW As Long = -1
        ' Layer slot 1 is used when SetLayerAttr found no layers. Otherwise GetLayerNum gives the
        ' slot and, for a real layer, overwrites the -1 colour and width defaults with that
        ' layer's own values.
        If layerCount = 0 Then
            defLayer = 1
        Else
            defLayer = GetLayerNum(entAttr.layerID, defColor, defLineS, defLineW)   '定義カラー取得
        End If
        ' Resetting the style to -1 discards the layer's style, so the line style always comes
        ' from the entity, while colour and width come from the layer when there is one. With
        ' layers present, an entity on layer ID 2 keeps its own style but takes layer 2's colour.
        defLineS = -1
        If defColor = -1 Then defColor = GetColorNum(entAttr.color)                 '定義カラー取得
        If defLineS = -1 Then defLineS = GetLineTypeNum(entAttr.lineStyleIndex)     '定義ラインスタイル取得
        If defLineW = -1 Then defLineW = GetLineWidthNum(entAttr.lineWidth)         '定義線幅取得
        pDBObj.DefLayer = defLayer
        pDBObj.DefColor = defColor
        pDBObj.DefPen = defLineW
        pDBObj.DefLineStyle = defLineS
        pDBObj.DefConst = 0
        ' Line type 6 sets DefConst to 2; every other line type leaves it at 0.
        If entAttr.lineType = 6 Then
            pDBObj.DefConst = 2
        End If
    End Sub
    'ポリライン属性をDBに書き込み
    Public Sub PutPolyDbAttr(entAttr As PolyEntAttr)
        Dim defLayer As Long
        Dim defColor As Long = -1
        Dim defLineS As Long = -1
        Dim defLineW As Long = -1
        If layerCount = 0 Then
            defLayer = 1
        Else
            defLayer = GetLayerNum(entAttr.layerID, defColor, defLineS, defLineW)   '定義カラー取得
        End If
        defLineS = -1
        If defColor = -1 Then defColor = GetColorNum(entAttr.lineColor)                 '定義カラー取得
        ' The polyline's style goes through its font name first. GetLineFontName turns the font
        ' and style indices into a code, and GetLineTypeNum maps that code, so a font named 破線
        ' ends as style 2.
        If defLineS = -1 Then defLineS = GetLineTypeNum(GetLineFontName(entAttr.lineFont, entAttr.lineStyle))     '定義ラインスタイル取得
        If defLineW = -1 Then defLineW = GetLineWidthNum(CLng(entAttr.lineWeight))                                '定義線幅取得
        pDBObj.DefLayer = defLayer
        pDBObj.DefColor = defColor
        pDBObj.DefPen = defLineW
        pDBObj.DefLineStyle = defLineS
        pDBObj.DefConst = 0
    End Sub
    'アノテーション文字属性をDBに書き込み
    Public Sub PutAnnotDbAttr(swAnn As Annotation)
        Dim defLayer As Long
        Dim defColor As Long = -1
        Dim defLineS As Long = -1
        Dim defLineW As Long = -1
        If layerCount = 0 Then
            defLayer = 1
        Else
            ' Annotations name their layer, so the slot comes from GetLNumByName, which adds no
            ' startLayer. An empty layer name or an ID below 1 leaves colour and width to come
            ' from the annotation itself.
            defLayer = GetLNumByName(swAnn.Layer, defColor, defLineS, defLineW)   '定義カラー取得
        End If
        defLineS = -1
        If defColor = -1 Then defColor = GetColorNum(swAnn.Color)                  '定義カラー取得
        If defLineS = -1 Then defLineS = GetLineTypeNum(swAnn.Style)               '定義ラインスタイル取得
        If defLineW = -1 Then defLineW = GetLineWidthNum(swAnn.Width)              '定義線幅取得
        pDBObj.DefLayer = defLayer
        pDBObj.DefColor = defColor
        pDBObj.DefPen = defLineW
        pDBObj.DefLineStyle = defLineS
        pDBObj.DefConst = 0
    End Sub
    '寸法線属性データの取得
    Public Function GetDimAttr(entArray As Object, ByRef arrCnt As Integer) As EntAttr
        ' Dimension records hold five values in a different order from line records: style, width,
        ' colour, layer ID and override, with no line type, which is set to 0. Colours below 1
        ' become 1, and the cursor moves on by 5.
        GetDimAttr.lineType = 0
        With GetDimAttr
            .lineStyleIndex = entArray(arrCnt + 0)
            .lineWidth = entArray(arrCnt + 1)
            .color = entArray(arrCnt + 2)
            If .color < 1 Then
                .color = 1
            End If
            .layerID = entArray(arrCnt + 3)
            .layerOverride = entArray(arrCnt + 4)
        End With
        arrCnt = arrCnt + 5
    End Function
    '寸法属性をDBに書き込み
    Public Sub PutDefDimAttr(entAttr As EntAttr)
        Dim defLayer As Long
        Dim defColor As Long = -1
        Dim defLineS As Long = -1
        Dim defLineW As Long = -1
        ' Resolves attributes the same way as PutDbAttr, but without the DefConst rule for line
        ' type 6.
        If layerCount = 0 Then
            defLayer = 1
        Else
            defLayer = GetLayerNum(entAttr.layerID, defColor, defLineS, defLineW)   '定義カラー取得
        End If
        defLineS = -1
        If defColor = -1 Then defColor = GetColorNum(entAttr.color)                     '定義カラー取得
        If defLineS = -1 Then defLineS = GetLineTypeNum(entAttr.lineStyleIndex)         '定義ラインスタイル取得
        If defLineW = -1 Then defLineW = GetLineWidthNum(entAttr.lineWidth)             '定義線幅取得
        pDBObj.DefLayer = defLayer
        pDBObj.DefColor = defColor
        pDBObj.DefPen = defLineW
        pDBObj.DefLineStyle = defLineS
        pDBObj.DefConst = 0
    End Sub
    'ハッチ名称からハッチ種別を取得します
    Public Function GetHatchType(hText As String) As Long
        ' Maps known hatch pattern names to type numbers, with several names sharing a number. Any
        ' other name, including a different spelling or letter case, returns -1.
        GetHatchType = -1
        Select Case hText
            Case "ISO (Steel)", "ANSI31 (Iron BrickStone)"
                GetHatchType = 0
            Case "ISO (Aluminum)", "ANSI32 (Steel)"
                GetHatchType = 2
            Case "ISO (Plastic)", "ANSI37 (Lead Zinc Mg)"
                GetHatchType = 1
            Case "Earth or Ground"
                GetHatchType = 7
            Case "AEC 8x16 Block Elev. (MJ)", "Brick or Masonry", "AEC 8x8 Block Elev", "AEC Std Brick Elev", "AEC Std Brick Elev (MJ)", "AEC 8x16 Block Elev"
                GetHatchType = 12
            Case "AEC Sand"
                GetHatchType = 4
            Case "AEC Stone"
                GetHatchType = 6
            Case Else
                GetHatchType = -1
        End Select
    End Function
    'edgeParmsを曲線オブジェクトと合わせるように取得します
    Public Function GetCurveType(edgeParms As Object, swCurve As Curve) As Integer
        Dim fType As Integer, sType As Integer
        ' The ninth element of edgeParms packs two integers, and the second is used as the curve
        ' type. A type of 3004 is refined by asking the curve itself: a circle gives 3002, an
        ' ellipse 3003 and a B-curve 3005, and if none applies 3004 is returned.
        DoubleIntConv.Unpack(edgeParms(8), fType, sType)
        If sType = 3004 Then
            If swCurve.IsCircle Then
                sType = 3002
            ElseIf swCurve.IsEllipse Then
                sType = 3003
            ElseIf swCurve.IsBcurve Then
                sType = 3005
            End If
        End If
        GetCurveType = sType
    End Function
    '曲線オブジェクトを合わせるように取得します
    Public Function GetCurveType2(iType As Integer, swCurve As Curve) As Integer
        ' Applies the same 3004 refinement as GetCurveType to a type the caller has already
        ' unpacked.
        If iType = 3004 Then
            If swCurve.IsCircle Then
                iType = 3002
            ElseIf swCurve.IsEllipse Then
                iType = 3003
            ElseIf swCurve.IsBcurve Then
                iType = 3005
            End If
        End If
        GetCurveType2 = iType
    End Function
    'Justificationを取得します
    Public Function GetTextJust(refPos As Integer) As Integer
        ' Maps 0→3, 1→1, 3→9, 4→7 and 5→6, while 2 and every other value give 5. DrawSymbolData
        ' reads these codes in groups: 7–9 shift left by the full text width and 4–6 by half,
        ' while 3, 6 and 9 shift down by the full height and 2, 5 and 8 by half.
        If refPos = 0 Then
            GetTextJust = 3
        ElseIf refPos = 1 Then
            GetTextJust = 1
        ElseIf refPos = 3 Then
            GetTextJust = 9
        ElseIf refPos = 4 Then
            GetTextJust = 7
        ElseIf refPos = 5 Then
            GetTextJust = 6
        Else
            GetTextJust = 5
        End If
    End Function
    '座標間の直線のベクトル長を取得します
    Public Function GetVecLen(xLen As Double, yLen As Double) As Double
        GetVecLen = Math.Sqrt(xLen ^ 2 + yLen ^ 2)
        ' A zero length is reported as 1 so that GetNormVec and GetMulVec can divide by it; a zero
        ' vector divided by 1 stays zero.
        If GetVecLen = 0 Then
            GetVecLen = 1
        End If
    End Function
    '3点が同一直線上にあるか？
    Public Function IsSameAng(rP1 As Point3, rP2 As Point3, sPnt() As Double) As Long
        ' Judges rP1 and rP2 as seen from sPnt. It returns 0 if either coincides with sPnt to 8
        ' places, 1 or 2 if both lie in the same direction (1 when rP1 is nearer), 3 if the
        ' directions differ by π, and -1 if none of these hold. For sPnt (0,0), rP1 (1,0) and rP2
        ' (3,0) the result is 1; for rP1 (−1,0) and rP2 (1,0) it is 3.
        If Math.Round(Math.Abs(rP1.x - sPnt(0)), 8) = 0 And Math.Round(Math.Abs(rP1.y - sPnt(1)), 8) = 0 Or _
           Math.Round(Math.Abs(rP2.x - sPnt(0)), 8) = 0 And Math.Round(Math.Abs(rP2.y - sPnt(1)), 8) = 0 Then
            IsSameAng = 0
            Exit Function
        End If
        Dim tAng1 As Double, tAng2 As Double
        tAng1 = Math.Atan2((rP1.y - sPnt(1)), (rP1.x - sPnt(0)))
        tAng2 = Math.Atan2((rP2.y - sPnt(1)), (rP2.x - sPnt(0)))
        If Math.Round(Math.Abs(tAng1 - tAng2), 6) = 0 Then  '同じ角度です
            Dim tDist1 As Double, tDist2 As Double
            tDist1 = GetVecLen(rP1.x - sPnt(0), rP1.y - sPnt(1))
            tDist2 = GetVecLen(rP2.x - sPnt(0), rP2.y - sPnt(1))
            If tDist1 < tDist2 Then
                IsSameAng = 1
            Else
                IsSameAng = 2
            End If
        ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = Math.Round(Math.PI, 6) Then '角度が反転しています
            IsSameAng = 3
        ElseIf Math.Round(Math.Abs(tAng1), 6) = Math.Round(Math.PI, 6) Or Math.Round(Math.Abs(tAng2), 6) = Math.Round(Math.PI, 6) Then '角度が反転しています
            IsSameAng = 4
        Else
            IsSameAng = -1
        End If
    End Function
    '直線かどうか検索します
    Public Function IsStraight(vPolylines As Object, polyCount As Long, numPoint As Long) As Long
        Dim tmpPoint1 As Point3, tmpPoint2 As Point3, retSpnt(2) As Double, retAng As Long, convCount As Long
        ' The first point is the reference, and from the third point on each point is checked
        ' against the previous one as seen from the reference. Any coincident point gives 0 and
        ' any pair judged -1 gives -1. The result is 1 only if every pair returns 1 to 4. A
        ' polyline of fewer than three points returns 1 without checks, and the work uses a copy
        ' of the cursor.
        convCount = polyCount
        tmpPoint1 = GetPolyPoints(vPolylines, convCount)
        retSpnt(0) = tmpPoint1.x : retSpnt(1) = tmpPoint1.y
        tmpPoint1 = GetPolyPoints(vPolylines, convCount)
        For jnd As Long = 2 To (numPoint - 1) Step 1
            tmpPoint2 = GetPolyPoints(vPolylines, convCount)
            retAng = IsSameAng(tmpPoint1, tmpPoint2, retSpnt)
            If retAng = 0 Then
                retSpnt = Nothing
                tmpPoint1 = Nothing
                tmpPoint2 = Nothing
                IsStraight = 0
                Exit Function
            ElseIf retAng = -1 Then
                retSpnt = Nothing
                tmpPoint1 = Nothing
                tmpPoint2 = Nothing
                IsStraight = -1
                Exit Function
            End If
            tmpPoint1 = tmpPoint2
        Next
        retSpnt = Nothing
        tmpPoint1 = Nothing
        tmpPoint2 = Nothing
        IsStraight = 1
    End Function
    '法線を求める
    Public Sub GetNormVec(xPnt As Double, yPnt As Double, ByRef retPnt() As Double)
        Dim vecLen As Double
        ' Scales the vector to unit length, so (3,4) gives (0.6,0.8), while (0,0) stays (0,0).
        vecLen = GetVecLen(xPnt, yPnt)
        retPnt(0) = xPnt / vecLen
        retPnt(1) = yPnt / vecLen
    End Sub
    '指定の長さのベクトルを取得
    Public Sub GetMulVec(cPnt() As Double, dLen As Double, ByRef retPnt() As Double)
        Dim tPnt(1) As Double, vecLen As Double
        ' Moves retPnt along the ray from cPnt to distance dLen: cPnt (0,0), retPnt (3,4) and dLen
        ' 10 give (6,8). If retPnt equals cPnt, it stays there.
        tPnt(0) = retPnt(0) - cPnt(0)
        tPnt(1) = retPnt(1) - cPnt(1)
        vecLen = GetVecLen(tPnt(0), tPnt(1))
        retPnt(0) = tPnt(0) / vecLen * dLen + cPnt(0)
        retPnt(1) = tPnt(1) / vecLen * dLen + cPnt(1)
    End Sub
    '２つのベクターが等しいか？
    Public Function IsSamePnt2(sPnt() As Double, dPnt() As Double) As Long
        ' Returns 1 only when both x and y agree after rounding to 8 places.
        If Math.Round(sPnt(0), 8) = Math.Round(dPnt(0), 8) And Math.Round(sPnt(1), 8) = Math.Round(dPnt(1), 8) Then
            IsSamePnt2 = 1
        Else
            IsSamePnt2 = 0
        End If
    End Function
    '２つのベクターが等しい角度か？
    Public Function IsSameAng2(rP1() As Double, rP2() As Double) As Long
        Dim tAng1 As Double, tAng2 As Double
        tAng1 = Math.Atan2((rP1(1)), (rP1(0)))
        tAng2 = Math.Atan2((rP2(1)), (rP2(0)))
        ' Angles are compared to 8 places with no wrap-around, so directions reported as π and −π
        ' count as different.
        If Math.Round(Math.Abs(tAng1 - tAng2), 8) = 0 Then  '同じ角度です
            IsSameAng2 = 1
        Else
            IsSameAng2 = 0
        End If
    End Function
    '角度を調べる関数
    Public Function AngleCalc(Px As Double, Py As Double) As Double
        ' Returns the direction in the range [0, 2π), and the origin gives 0. For (0,−1), Atan2
        ' gives −π/2, which is returned as 3π/2.
        If Px = 0 And Py = 0 Then
            AngleCalc = 0
            Exit Function
        End If
        Dim retAngle As Double
        retAngle = Math.Atan2(Py, Px)
        If retAngle < 0 Then
            AngleCalc = retAngle + 2.0 * Math.PI
        Else
            AngleCalc = retAngle
        End If
    End Function
    '指定された距離と角度に実体ポイントを作成する
    Public Function Polar3(rLen As Double, rAng As Double) As Point3
        With Polar3
            ' Builds the point at distance rLen and angle rAng from the origin; z is always 0.
            .x = Math.Cos(rAng) * rLen
            .y = Math.Sin(rAng) * rLen
            .z = 0
        End With
    End Function
    '寸法閉じ込み処理
    Public Sub ModDimPnt(ByRef sPnt() As Double, ePnt() As Double, cPnt() As Double)
        Dim tP1(2) As Double, tP2(2) As Double, tP3(2) As Double
        tP1(0) = sPnt(0) - cPnt(0)
        tP1(1) = sPnt(1) - cPnt(1)
        tP2(0) = ePnt(0) - cPnt(0)
        tP2(1) = ePnt(1) - cPnt(1)
        ' sPnt is replaced by the point 0.001 from cPnt toward ePnt when it coincides with cPnt,
        ' or when its direction from cPnt differs from ePnt's to 8 places. For cPnt (0,0), ePnt
        ' (10,0) and sPnt (0,5), sPnt becomes (0.001,0). If sPnt already lies in ePnt's direction,
        ' it is kept.
        If IsSamePnt2(sPnt, cPnt) = 1 Or IsSameAng2(tP1, tP2) = 0 Then '同一点又は同一直線上にある
            GetNormVec(tP2(0), tP2(1), tP3)
            sPnt(0) = tP3(0) * 0.001 + cPnt(0)
            sPnt(1) = tP3(1) * 0.001 + cPnt(1)
        End If
        tP1 = Nothing
        tP2 = Nothing
        tP3 = Nothing
    End Sub
    'ポリラインの内から一番左下のポイントと右上のポイントを検索します。（ポリライン属性有り）
    Public Sub getMinMax(vPolylines As Object, polyCount As Long, numPoint As Long, ByRef sp As Point3, ByRef ep As Point3)
        Dim nextPoint As Point3, beforPoint As Point3, startPoint As Point3
        Dim convCount As Long
        convCount = polyCount
        ' Tracks the minimum x and y in startPoint and the maximum x and y in beforPoint
        ' separately, so sp and ep are bounding-box corners that need not be vertices. Points
        ' (1,5), (3,2) and (0,4) give sp (0,2) and ep (3,5).
        beforPoint = GetPolyPoints(vPolylines, convCount)
        startPoint.x = beforPoint.x : startPoint.y = beforPoint.y
        For jnd As Long = 1 To (numPoint - 1) Step 1
            nextPoint = GetPolyPoints(vPolylines, convCount)
            If nextPoint.x < startPoint.x Then
                startPoint.x = nextPoint.x
            End If
            If nextPoint.y < startPoint.y Then
                startPoint.y = nextPoint.y
            End If
            If nextPoint.x > beforPoint.x Then
                beforPoint.x = nextPoint.x
            End If
            If nextPoint.y > beforPoint.y Then
                beforPoint.y = nextPoint.y
            End If
        Next
        sp.x = startPoint.x : sp.y = startPoint.y
        ep.x = beforPoint.x : ep.y = beforPoint.y
        nextPoint = Nothing
        beforPoint = Nothing
        startPoint = Nothing
    End Sub
    'ポリラインの内から一番左下のポイントと右上のポイントを検索します。（ポリライン属性無し）
    Public Sub getMinMax2(vPolylines As Object, polyCount As Long, numPoint As Long, ByRef sp As Point3, ByRef ep As Point3)
        Dim nextPoint As Point3, beforPoint As Point3
        Dim startPoint As Point3, tmpPoint As Point3
        Dim convCount As Long
        convCount = polyCount
        ' Finds the two ends of a straight polyline, not a box. Directions are measured from the
        ' first point, and the second point is the first far end. A later point replaces the far
        ' end if it lies in the same direction farther out, or replaces the near end if it lies in
        ' the opposite direction farther out. Points in other directions are ignored.
        tmpPoint = GetPolyPoints(vPolylines, convCount)
        startPoint.x = tmpPoint.x : startPoint.y = tmpPoint.y
        beforPoint = GetPolyPoints(vPolylines, convCount)
        For jnd As Long = 2 To (numPoint - 1) Step 1
            nextPoint = GetPolyPoints(vPolylines, convCount)
            Dim tAng1 As Double, tAng2 As Double
            tAng1 = Math.Atan2((beforPoint.y - tmpPoint.y), (beforPoint.x - tmpPoint.x))
            tAng2 = Math.Atan2((nextPoint.y - tmpPoint.y), (nextPoint.x - tmpPoint.x))
            ' Both branches apply the same two rules; the axis test only changes where tDist1 is
            ' computed. For points (0,0), (1,0), (3,0) and (−2,0), the point (3,0) lies in the
            ' same direction farther than (1,0) and becomes ep. The point (−2,0) lies in the
            ' opposite direction farther than the start and becomes sp.
            If Math.Round(Math.Abs(tAng1), 6) = 0 Or Math.Round(Math.Abs(tAng1), 6) = Math.Round(Math.PI, 6) Or Math.Round(Math.Abs(tAng1), 6) = Math.Round(Math.PI / 2, 6) Then
                Dim tDist1 As Double
                tDist1 = GetVecLen(nextPoint.x - tmpPoint.x, nextPoint.y - tmpPoint.y)
                If Math.Round(Math.Abs(tAng1 - tAng2), 6) = 0 Then  '同じ角度方向かつ距離が遠い
                    If GetVecLen(beforPoint.x - tmpPoint.x, beforPoint.y - tmpPoint.y) < tDist1 Then
                        beforPoint.x = nextPoint.x : beforPoint.y = nextPoint.y
                    End If
                ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = Math.Round(Math.PI, 6) Then   '反対角度方向かつ距離が近い
                    If GetVecLen(startPoint.x - tmpPoint.x, startPoint.y - tmpPoint.y) < tDist1 Then
                        startPoint.x = nextPoint.x : startPoint.y = nextPoint.y
                    End If
                End If
            ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = 0 Then   '開始点に近い時
                Dim tDist1 As Double, tDist2 As Double
                tDist1 = GetVecLen(beforPoint.x - tmpPoint.x, beforPoint.y - tmpPoint.y)
                tDist2 = GetVecLen(nextPoint.x - tmpPoint.x, nextPoint.y - tmpPoint.y)
                If tDist1 < tDist2 Then
                    beforPoint.x = nextPoint.x : beforPoint.y = nextPoint.y
                End If
            ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = Math.Round(Math.PI, 6) Then   '反対角度方向かつ距離が近い
                Dim tDist1 As Double, tDist2 As Double
                tDist1 = GetVecLen(startPoint.x - tmpPoint.x, startPoint.y - tmpPoint.y)
                tDist2 = GetVecLen(nextPoint.x - tmpPoint.x, nextPoint.y - tmpPoint.y)
                If tDist1 < tDist2 Then
                    startPoint.x = nextPoint.x : startPoint.y = nextPoint.y
                End If
            End If
        Next
        sp.x = startPoint.x : sp.y = startPoint.y
        ep.x = beforPoint.x : ep.y = beforPoint.y
        tmpPoint = Nothing
        nextPoint = Nothing
        beforPoint = Nothing
        startPoint = Nothing
    End Sub
    'ポリラインの内から一番左下のポイントと右上のポイントを検索します。（ポリライン属性有り）
    Public Sub getMinMax3(vPolylines As Object, polyCount As Long, numPoint As Long, ByRef sp As Point3, ByRef ep As Point3)
        Dim p1 As Point3, p2 As Point3, p3 As Point3, tp As Point3
        Dim convCount As Long
        convCount = polyCount
        p1 = GetPolyPoints(vPolylines, convCount)
        tp.x = p1.x : tp.y = p1.y
        p2 = GetPolyPoints(vPolylines, convCount)
        Dim fType As Long
        ' For a vertical first pair, x is kept from the first point and only the y range is
        ' tracked, without checking later points' x. Points (2,5), (2,1) and (2,8) give sp (2,1)
        ' and ep (2,8). A horizontal first pair does the same in x.
        If Math.Round(Math.Abs(p2.x - p1.x), 8) = 0 Then   '  2点が垂直方向あり
            '1が上
            If p2.y < tp.y Then tp.y = p2.y
            If p1.y > p2.y Then p2.y = p1.y
            fType = 1
        ElseIf Math.Round(Math.Abs(p2.y - p1.y), 8) = 0 Then   '  2点が水平方向あり
            '2が下
            If p2.x < tp.x Then tp.x = p2.x
            If p1.x > p2.x Then p2.x = p1.x
            fType = 2
        Else
            ' Any other first direction uses the same end search as getMinMax2, measured from p1.
            fType = 3
        End If
        For jnd As Long = 2 To (numPoint - 1) Step 1
            p3 = GetPolyPoints(vPolylines, convCount)
            If fType = 1 Then
                If p3.y < tp.y Then tp.y = p3.y
                If p3.y > p2.y Then p2.y = p3.y
            ElseIf fType = 2 Then
                If p3.x < tp.x Then tp.x = p3.x
                If p3.x > p2.x Then p2.x = p3.x
            Else
                Dim tAng1 As Double, tAng2 As Double
                tAng1 = Math.Atan2((p2.y - p1.y), (p2.x - p1.x))
                tAng2 = Math.Atan2((p3.y - p1.y), (p3.x - p1.x))
                If Math.Round(Math.Abs(tAng1), 6) = 0 Or Math.Round(Math.Abs(tAng1), 6) = Math.Round(Math.PI, 6) Or Math.Round(Math.Abs(tAng1), 6) = Math.Round(Math.PI / 2, 6) Then
                    Dim tDist1 As Double
                    tDist1 = GetVecLen(p3.x - p1.x, p3.y - p1.y)
                    If Math.Round(Math.Abs(tAng1 - tAng2), 6) = 0 Then  '同じ角度方向かつ距離が遠い
                        If GetVecLen(p2.x - p1.x, p2.y - p1.y) < tDist1 Then
                            p2.x = p3.x : p2.y = p3.y
                        End If
                    ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = Math.Round(Math.PI, 6) Then   '反対角度方向かつ距離が近い
                        If GetVecLen(tp.x - p1.x, tp.y - p1.y) < tDist1 Then
                            tp.x = p3.x : tp.y = p3.y
                        End If
                    End If
                ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = 0 Then   '開始点に近い時
                    Dim tDist1 As Double, tDist2 As Double
                    tDist1 = GetVecLen(p2.x - p1.x, p2.y - p1.y)
                    tDist2 = GetVecLen(p3.x - p1.x, p3.y - p1.y)
                    If tDist1 < tDist2 Then
                        p2.x = p3.x : p2.y = p3.y
                    End If
                ElseIf Math.Round(Math.Abs(tAng1 - tAng2), 6) = Math.Round(Math.PI, 6) Then   '反対角度方向かつ距離が近い
                    Dim tDist1 As Double, tDist2 As Double
                    tDist1 = GetVecLen(tp.x - p1.x, tp.y - p1.y)
                    tDist2 = GetVecLen(p3.x - p1.x, p3.y - p1.y)
                    If tDist1 < tDist2 Then
                        tp.x = p3.x : tp.y = p3.y
                    End If
                End If
            End If
        Next
        sp.x = tp.x : sp.y = tp.y
        ep.x = p2.x : ep.y = p2.y
        tp = Nothing
        p1 = Nothing
        p2 = Nothing
        p3 = Nothing
    End Sub
    'セクションの矢印ポイントの取得
    Public Sub GetSecArrowPnt(sPnt As Point3, ePnt As Point3, ByRef stPnt() As Double, aWid As Double, aHit As Double)
        Dim tp1(2) As Double, tp2(2) As Double, Dist As Double
        ' Finds two points at distance aWid back from ePnt toward sPnt, each offset sideways by
        ' aHit/2. For sPnt (10,0), ePnt (0,0), aWid 3 and aHit 2 they are (3,1) and (3,−1). stPnt
        ' needs four elements, and coincident inputs make both points equal ePnt.
        Dist = Math.Sqrt(((sPnt.x - ePnt.x) ^ 2) + ((sPnt.y - ePnt.y) ^ 2))
        If Dist = 0 Then
            Dist = 1
        End If
        tp2(0) = (sPnt.x - ePnt.x) / Dist
        tp2(1) = (sPnt.y - ePnt.y) / Dist
        ' Since cos(π/2) is practically 0 and sin(π/2) is 1, this rotation turns (x,y) into
        ' (−y,x).
        tp1(0) = (Math.Cos(Math.PI / 2)) * tp2(0) - (Math.Sin(Math.PI / 2)) * tp2(1)
        tp1(1) = (Math.Sin(Math.PI / 2)) * tp2(0) - (Math.Cos(Math.PI / 2)) * tp2(1)
        tp1(0) = tp1(0) * aHit / 2
        tp1(1) = tp1(1) * aHit / 2
        tp2(0) = tp2(0) * aWid
        tp2(1) = tp2(1) * aWid
        stPnt(0) = tp2(0) + tp1(0) + ePnt.x
        stPnt(1) = tp2(1) + tp1(1) + ePnt.y
        stPnt(2) = tp2(0) - tp1(0) + ePnt.x
        stPnt(3) = tp2(1) - tp1(1) + ePnt.y
        tp1 = Nothing
        tp2 = Nothing
    End Sub
    '指定されたポイントで時計方向に回っているかを返します。
    Public Function GetClockWise(cp As Point3, vPolylines As Object, ByRef polyCount As Long) As Double
        Dim p1 As Point3, p2 As Point3, s_op As Point3, e_op As Point3
        ' Reads two points from the cursor and then rewinds it by 6, so the caller's position is
        ' unchanged. The result is the z of the cross product of p1−cp and p2−cp. It is positive
        ' when p1 to p2 turns counterclockwise about cp with y pointing up, negative when
        ' clockwise, and zero when collinear. For cp (0,0), p1 (1,0) and p2 (0,1) it is 1.
        p1 = GetPolyPoints(vPolylines, polyCount)
        p2 = GetPolyPoints(vPolylines, polyCount)
        s_op.x = p1.x - cp.x : s_op.y = p1.y - cp.y
        e_op.x = p2.x - cp.x : e_op.y = p2.y - cp.y
        polyCount = polyCount - 6
        GetClockWise = s_op.x * e_op.y - s_op.y * e_op.x
        p1 = Nothing
        p2 = Nothing
        s_op = Nothing
        e_op = Nothing
    End Function
    '指定されたポイントで時計方向に回っているかを返します。
    Public Function GetClockWiseEdge(vPolylCp As Object, vPolylines As Object) As Double
        Dim p1 As Point3, p2 As Point3, cp As Point3, s_op As Point3, e_op As Point3
        Dim dumCount As Long
        dumCount = 0
        ' cp comes from the first three values of vPolylCp and the two points from the first six
        ' values of vPolylines, each read from index 0. A zero cross product is replaced by
        ' vPolylCp(5).
        cp = GetPolyPoints(vPolylCp, dumCount)
        dumCount = 0
        p1 = GetPolyPoints(vPolylines, dumCount)
        p2 = GetPolyPoints(vPolylines, dumCount)
        s_op.x = p1.x - cp.x : s_op.y = p1.y - cp.y
        e_op.x = p2.x - cp.x : e_op.y = p2.y - cp.y
        dumCount = dumCount - 6
        GetClockWiseEdge = s_op.x * e_op.y - s_op.y * e_op.x
        If GetClockWiseEdge = 0 Then
            GetClockWiseEdge = vPolylCp(5)
        End If
        p1 = Nothing
        p2 = Nothing
        s_op = Nothing
        e_op = Nothing
    End Function
    '指定されたポイントで時計方向に回っているかを返します。
    Public Function GetClockWisePnt(cp() As Double, sp() As Double, ep() As Double) As Double
        Dim s_op As Point3, e_op As Point3
        ' Applies the same cross-product test to plain coordinate arrays, without any scaling.
        s_op.x = sp(0) - cp(0) : s_op.y = sp(1) - cp(1)
        e_op.x = ep(0) - cp(0) : e_op.y = ep(1) - cp(1)
        GetClockWisePnt = s_op.x * e_op.y - s_op.y * e_op.x
        s_op = Nothing
        e_op = Nothing
    End Function
    'アークの変形行列を求める
    Public Sub GetSPEP(edgeParms As Object, viewSR As Double, baseSR As Double, ByRef cmSp() As Double, ByRef cmEp() As Double)
        Dim edgeXform = Nothing, baseP(2) As Double
        ' Needs swView to be set, because the transform comes from GetXFormObj. The start point,
        ' edgeParms 0–2, and the end point, 3–5, are each multiplied as a row vector by elements
        ' 0–8 and scaled by 1000. Elements 9–10 times 1000 divided by baseSR are then added. An
        ' identity matrix with offset (0.1,0.2) and baseSR 2 gives an offset of (50,100), so the
        ' start (0.01,0.02,0) becomes (60,120).
        edgeXform = GetXFormObj()
        baseP(0) = edgeXform(9) * 1000 / baseSR
        baseP(1) = edgeXform(10) * 1000 / baseSR
        Dim t11 As Double, t12 As Double, t13 As Double, mulCo As Double
        mulCo = 1
        t11 = edgeParms(0) * edgeXform(0) + edgeParms(1) * edgeXform(3) + edgeParms(2) * edgeXform(6)
        t12 = edgeParms(0) * edgeXform(1) + edgeParms(1) * edgeXform(4) + edgeParms(2) * edgeXform(7)
        t13 = edgeParms(0) * edgeXform(2) + edgeParms(1) * edgeXform(5) + edgeParms(2) * edgeXform(8)
        cmSp(0) = t11 * 1000 * mulCo + baseP(0)
        cmSp(1) = t12 * 1000 * mulCo + baseP(1)
        t11 = edgeParms(3) * edgeXform(0) + edgeParms(4) * edgeXform(3) + edgeParms(5) * edgeXform(6)
        t12 = edgeParms(3) * edgeXform(1) + edgeParms(4) * edgeXform(4) + edgeParms(5) * edgeXform(7)
        t13 = edgeParms(3) * edgeXform(2) + edgeParms(4) * edgeXform(5) + edgeParms(5) * edgeXform(8)
        cmEp(0) = t11 * 1000 * mulCo + baseP(0)
        cmEp(1) = t12 * 1000 * mulCo + baseP(1)
        baseP = Nothing
        edgeXform = Nothing
    End Sub
    'スプラインの変形行列を求める
    Public Sub GetSPEP2(swCurvePData As CurveParamData, viewSR As Double, baseSR As Double, ByRef cmSp() As Double, ByRef cmEp() As Double)
        Dim edgeXform = Nothing, baseP(2) As Double
        edgeXform = GetXFormObj()
        baseP(0) = edgeXform(9) * 1000 / baseSR
        baseP(1) = edgeXform(10) * 1000 / baseSR
        Dim t11 As Double, t12 As Double, t13 As Double, mulCo As Double, rowWk = Nothing
        mulCo = 1
        ' Applies the same transform as GetSPEP to the curve data's start and end points, keeping
        ' only x and y.
        rowWk = swCurvePData.StartPoint
        t11 = rowWk(0) * edgeXform(0) + rowWk(1) * edgeXform(3) + rowWk(2) * edgeXform(6)
        t12 = rowWk(0) * edgeXform(1) + rowWk(1) * edgeXform(4) + rowWk(2) * edgeXform(7)
        t13 = rowWk(0) * edgeXform(2) + rowWk(1) * edgeXform(5) + rowWk(2) * edgeXform(8)
        cmSp(0) = t11 * 1000 * mulCo + baseP(0)
        cmSp(1) = t12 * 1000 * mulCo + baseP(1)
        rowWk = swCurvePData.EndPoint
        t11 = rowWk(0) * edgeXform(0) + rowWk(1) * edgeXform(3) + rowWk(2) * edgeXform(6)
        t12 = rowWk(0) * edgeXform(1) + rowWk(1) * edgeXform(4) + rowWk(2) * edgeXform(7)
        t13 = rowWk(0) * edgeXform(2) + rowWk(1) * edgeXform(5) + rowWk(2) * edgeXform(8)
        cmEp(0) = t11 * 1000 * mulCo + baseP(0)
        cmEp(1) = t12 * 1000 * mulCo + baseP(1)
        baseP = Nothing
        edgeXform = Nothing
        rowWk = Nothing
    End Sub
    'サークルの変形行列を求める
    Public Sub GetCP(cirParms As Object, viewSR As Double, baseSR As Double, ByRef cmCp() As Double)
        Dim cirXform = Nothing, baseP(2) As Double
        cirXform = GetXFormObj()
        baseP(0) = cirXform(9) * 1000 / baseSR
        baseP(1) = cirXform(10) * 1000 / baseSR
        Dim t11 As Double, t12 As Double, t13 As Double, mulCo As Double
        mulCo = 1
        ' Applies the same transform as GetSPEP to the centre held in cirParms 0–2.
        t11 = cirParms(0) * cirXform(0) + cirParms(1) * cirXform(3) + cirParms(2) * cirXform(6)
        t12 = cirParms(0) * cirXform(1) + cirParms(1) * cirXform(4) + cirParms(2) * cirXform(7)
        t13 = cirParms(0) * cirXform(2) + cirParms(1) * cirXform(5) + cirParms(2) * cirXform(8)
        cmCp(0) = t11 * 1000 * mulCo + baseP(0)
        cmCp(1) = t12 * 1000 * mulCo + baseP(1)
        baseP = Nothing
        cirXform = Nothing
    End Sub
    'リーダーの先の方向を返します
    Public Function GetLeaderDir(swDispDim As DisplayDimension, dP1() As Double, dP2() As Double, viewScaleratio As Double) As Integer
        Dim txtPnt = Nothing, noPnt(2) As Double
        ' Converts the first text position to millimetres at the view scale. The result is 2 when
        ' the text lies left of the midpoint of dP1 and dP2 in x, and 1 otherwise, including
        ' exactly at the midpoint.
        txtPnt = CType(swDispDim.GetDisplayData, DisplayData).GetTextPositionAtIndex(0)
        noPnt(0) = txtPnt(0) * 1000 / viewScaleratio
        noPnt(1) = txtPnt(1) * 1000 / viewScaleratio
        If noPnt(0) < (dP1(0) + dP2(0)) / 2 Then
            GetLeaderDir = 2
        Else
            GetLeaderDir = 1
        End If
    End Function
    'NURBS曲線を構成するポイントを取得します
    Public Sub GetNurbs(cirParms As Object, viewScaleRatio As Double, baseSR As Double, ByRef iDim As Integer, ByRef numCPnt As Integer, ByRef numKnots As Integer, ByRef knArry() As Double, ByRef pntArry() As Double, ByRef dwArry() As Double)
        Dim cirXform = Nothing, baseP(2) As Double
        cirXform = GetXFormObj()
        baseP(0) = 0 : baseP(1) = 0
        baseP(0) = cirXform(9) * 1000 / baseSR
        baseP(1) = cirXform(10) * 1000 / baseSR
        Dim iOrder As Integer, convTemp As Integer
        ' cirParms(0) packs the dimension and order, and cirParms(1) the control point count. Then
        ' come numKnots = order + count knots from index 2, then control points of iDim values
        ' each. With order 4 and five 3D points, the 9 knots sit at indices 2–10 and the points
        ' start at 11, 14, … 23. For iDim 4 the weight is each point's fourth value.
        DoubleIntConv.Unpack(cirParms(0), iDim, iOrder)
        DoubleIntConv.Unpack(cirParms(1), numCPnt, convTemp)
        numKnots = iOrder + numCPnt
        ' The ReDims use the counts as upper bounds, so each array has one spare element at its
        ' end.
        ReDim knArry(numKnots)
        ReDim pntArry(2 * numCPnt)
        ReDim dwArry(numCPnt)
        Dim ki As Integer, tx As Double, ty As Double, tz As Double
        For ind As Long = 0 To (numKnots - 1) Step 1
            knArry(ind) = cirParms(ind + 2)
        Next
        For ind As Long = 0 To (numCPnt - 1) Step 1
            ki = ind * iDim + 2 + (numKnots)
            tx = cirParms(ki) * cirXform(0) + cirParms(ki + 1) * cirXform(3) + cirParms(ki + 2) * cirXform(6)
            ty = cirParms(ki) * cirXform(1) + cirParms(ki + 1) * cirXform(4) + cirParms(ki + 2) * cirXform(7)
            '  Ignore Z coordinate
            tz = cirParms(ki) * cirXform(2) + cirParms(ki + 1) * cirXform(5) + cirParms(ki + 2) * cirXform(8)
            ' Control points are scaled by 1000·viewScaleRatio, while the offset added to them
            ' uses 1000/baseSR.
            pntArry(ind * 2 + 0) = tx * 1000 * viewScaleRatio + baseP(0)
            pntArry(ind * 2 + 1) = ty * 1000 * viewScaleRatio + baseP(1)
            If iDim = 4 Then
                ki = ind * iDim + 3 + 2 + (numKnots)
                dwArry(ind) = cirParms(ki)
            End If
        Next ind
        baseP = Nothing
        cirXform = Nothing
    End Sub
    'NURBS曲線を構成するポイントを取得します
    Public Sub GetNurbs2(cirParms As Object, viewScaleRatio As Double, baseSR As Double, ByRef polyCount As Long, iDim As Integer, numCPnt As Integer, numKnots As Integer, ByRef knArry() As Double, ByRef pntArry() As Double, ByRef dwArry() As Double)
        Dim cirXform = Nothing, baseP(2) As Double
        cirXform = GetXFormObj()
        baseP(0) = 0 : baseP(1) = 0
        baseP(0) = cirXform(9) * 1000 / baseSR
        baseP(1) = cirXform(10) * 1000 / baseSR
        ReDim knArry(numKnots)
        ReDim pntArry(2 * numCPnt)
        ReDim dwArry(numCPnt)
        Dim tx As Double, ty As Double, tz As Double
        ' Sequential layout from polyCount: each control point is three coordinates followed by
        ' its weight when iDim is 4, and all knots come after the points. The cursor ends just
        ' past the last knot, so iDim 4 with two points and six knots consumes 14 values.
        For ind As Long = 0 To (numCPnt - 1) Step 1
            tx = cirParms(polyCount) * cirXform(0) + cirParms(polyCount + 1) * cirXform(3) + cirParms(polyCount + 2) * cirXform(6)
            ty = cirParms(polyCount) * cirXform(1) + cirParms(polyCount + 1) * cirXform(4) + cirParms(polyCount + 2) * cirXform(7)
            '  Ignore Z coordinate
            tz = cirParms(polyCount) * cirXform(2) + cirParms(polyCount + 1) * cirXform(5) + cirParms(polyCount + 2) * cirXform(8)
            pntArry(ind * 2 + 0) = tx * 1000 * viewScaleRatio + baseP(0)
            pntArry(ind * 2 + 1) = ty * 1000 * viewScaleRatio + baseP(1)
            polyCount = polyCount + 3
            If iDim = 4 Then
                dwArry(ind) = GetDoubleValue(cirParms, polyCount)
            End If
        Next ind
        For ind As Long = 0 To (numKnots - 1) Step 1
            knArry(ind) = GetDoubleValue(cirParms, polyCount)
        Next
        baseP = Nothing
        cirXform = Nothing
    End Sub
    '非有理多項式の曲線を構成する点座標取得します
    Public Sub GetNurbs3(cirParms As Object, viewScaleRatio As Double, viewPos As Object, ByRef polyCount As Long, iDim As Integer, numCPnt As Integer, numKnots As Integer, ByRef knArry() As Double, ByRef pntArry() As Double, ByRef dwArry() As Double)
        ReDim knArry(numKnots)
        ReDim pntArry(2 * numCPnt)
        ReDim dwArry(numCPnt)
        'NURBSの曲線を構成する点を取得
        Dim tx As Double, ty As Double
        ' Each point supplies only x and y; the extra increment skips its third value. No view
        ' transform is applied: coordinates are scaled by 1000·viewScaleRatio and shifted by
        ' viewPos directly. Weights and knots follow as in GetNurbs2.
        For ind As Long = 0 To (numCPnt - 1) Step 1
            tx = GetDoubleValue(cirParms, polyCount)
            ty = GetDoubleValue(cirParms, polyCount)
            pntArry(ind * 2 + 0) = tx * 1000 * viewScaleRatio + viewPos(0)
            pntArry(ind * 2 + 1) = ty * 1000 * viewScaleRatio + viewPos(1)
            polyCount = polyCount + 1
            If iDim = 4 Then
                dwArry(ind) = GetDoubleValue(cirParms, polyCount)
            End If
        Next ind
        For ind As Long = 0 To (numKnots - 1) Step 1
            knArry(ind) = GetDoubleValue(cirParms, polyCount)
        Next ind
    End Sub
    '非有理多項式 x3の曲線を構成する点座標取得します
    Public Sub GetSParam(pnpArry As Object, viewScaleRatio As Double, baseSR As Double, iDim As Integer, numCPnt As Integer, numKnots As Integer, ByRef pntArry() As Double, ByRef dwArry() As Double)
        Dim cirXform = Nothing, baseP(2) As Double
        cirXform = GetXFormObj()
        baseP(0) = 0 : baseP(1) = 0
        baseP(0) = cirXform(9) * 1000 / baseSR
        baseP(1) = cirXform(10) * 1000 / baseSR
        ReDim pntArry(2 * numCPnt)
        ReDim dwArry(numCPnt)
        Dim ki As Integer, tx As Double, ty As Double, tz As Double
        ' Control points start at index 0 of pnpArry with stride iDim, and no knots are read here.
        For ind As Long = 0 To numCPnt - 1 Step 1
            ki = ind * iDim
            tx = pnpArry(ki) * cirXform(0) + pnpArry(ki + 1) * cirXform(3) + pnpArry(ki + 2) * cirXform(6)
            ty = pnpArry(ki) * cirXform(1) + pnpArry(ki + 1) * cirXform(4) + pnpArry(ki + 2) * cirXform(7)
            tz = pnpArry(ki) * cirXform(2) + pnpArry(ki + 1) * cirXform(5) + pnpArry(ki + 2) * cirXform(8)
            pntArry(ind * 2 + 0) = tx * 1000 * viewScaleRatio + baseP(0)
            pntArry(ind * 2 + 1) = ty * 1000 * viewScaleRatio + baseP(1)
            If iDim = 4 Then
                ki = ind * iDim + 3
                dwArry(ind) = pnpArry(ki)
            End If
        Next ind
        baseP = Nothing
        cirXform = Nothing
    End Sub
    'クローズのスプラインの確認を行います
    ' スプラインがCloseかを調べる
    Public Function IsCloseSpline(vPolylines As Object, numCPnt As Integer, ByRef polyCount As Long, viewScaleRatio As Double) As Integer
        Dim xPnta(1) As Double
        ReDim xPnta(2 * numCPnt)
        Dim ki As Integer
        ' Reads numCPnt points of stride 3, keeping x and y, and advances the cursor by 3·numCPnt.
        ' It returns 7 when the first and last points agree to 8 places and 6 otherwise; numCPnt
        ' must be at least 1.
        For ind As Integer = 0 To numCPnt - 1 Step 1
            ki = ind * 2
            xPnta(ki) = vPolylines(polyCount) * 1000 * viewScaleRatio
            xPnta(ki + 1) = vPolylines(polyCount + 1) * 1000 * viewScaleRatio
            polyCount = polyCount + 3
        Next ind
        '始点と終点をチェック
        If Math.Round(xPnta(0), 8) = Math.Round(xPnta(numCPnt * 2 - 2), 8) And Math.Round(xPnta(1), 8) = Math.Round(xPnta(numCPnt * 2 - 1), 8) Then
            IsCloseSpline = 7
        Else
            IsCloseSpline = 6
        End If
    End Function
    'アノテーション文字列の特殊文字設定を行う
    Public Function DrawSymbolData(symName As String, tCp() As Double, sPos As Integer, tJust As Integer, viewScaleRatio As Double, blkObj As Object, swEnv As Environment) As Boolean
        Dim baseP(2) As Double, conTx As Double, convTxt(2) As Double, editP(2) As Double
        ' tCp holds x, y, the text height, the character width and the total line width set by
        ' ReplaceSymbolText. conTx, the height at view scale, scales every symbol coordinate.
        conTx = tCp(2) / viewScaleRatio
        If tJust = 7 Or tJust = 8 Or tJust = 9 Then
            baseP(0) = tCp(0) - tCp(4) / viewScaleRatio
        ElseIf tJust = 4 Or tJust = 5 Or tJust = 6 Then
            baseP(0) = tCp(0) - (tCp(4) / viewScaleRatio / 2)
        Else
            baseP(0) = tCp(0)
        End If
        ' The symbol sits sPos−1 character widths to the right of the justified line start, so a
        ' symbol at width position 3 moves right by two widths.
        baseP(0) = baseP(0) + tCp(3) * (sPos - 1) / viewScaleRatio
        If tJust = 3 Or tJust = 6 Or tJust = 9 Then
            baseP(1) = tCp(1) - conTx
        ElseIf tJust = 2 Or tJust = 5 Or tJust = 8 Then
            baseP(1) = tCp(1) - (conTx / 2)
        Else
            baseP(1) = tCp(1)
        End If
        Dim drawObj = Nothing
        Dim retObj As Boolean
        Dim swLS = Nothing, swTP = Nothing
        Dim retEntity As Long
        retObj = False
        drawObj = pDBObj.NewIndexArray()
        Dim symcnt = Nothing
        ' GetSymEdgeCounts gives a count for each kind of part. This routine draws kinds 0, 2, 3
        ' and 4 through the line, circle, text and triangle getters; kind 1 is not drawn.
        symcnt = swEnv.GetSymEdgeCounts(symName)
        If symcnt(0) > 0 Then
            swLS = swEnv.GetSymLines(symName)
            For ind As Long = 0 To symcnt(0) - 1
                ' Each line takes 6 values, of which offsets 0–1 and 3–4 are used as the two ends.
                convTxt(0) = swLS(6 * ind + 0) * conTx + baseP(0)
                convTxt(1) = swLS(6 * ind + 1) * conTx + baseP(1)
                editP(0) = swLS(6 * ind + 3) * conTx + baseP(0)
                editP(1) = swLS(6 * ind + 4) * conTx + baseP(1)
                retEntity = MDOutMain.PutLineAn(convTxt(0), convTxt(1), editP(0), editP(1), viewScaleRatio)
                AddBlockArray(drawObj, retEntity)
            Next
            swLS = Nothing
            retObj = True
        End If
        If symcnt(2) > 0 Then
            swLS = swEnv.GetSymCircles(symName)
            Dim pCp As Point3, pSp As Point3, pEp As Point3, airRad As Double
            Dim fullCir As Boolean
            For ind As Long = 0 To symcnt(2) - 1
                pCp.x = 0 : pCp.y = 0
                pSp.x = 0 : pSp.y = 0
                ' Each circle takes 4 values, radius first and then the centre. The centre is
                ' passed as the third point, with the first two zeroed and fullCir True.
                pEp.x = swLS(4 * ind + 1) * conTx + baseP(0)
                pEp.y = swLS(4 * ind + 2) * conTx + baseP(1)
                airRad = swLS(4 * ind + 0) * conTx
                fullCir = True
                retEntity = MDOutMain.PutArcAn(pCp, pSp, pEp, airRad, fullCir, viewScaleRatio)
                AddBlockArray(drawObj, retEntity)
            Next
            swLS = Nothing
            retObj = True
        End If
        If symcnt(3) > 0 Then
            swLS = swEnv.GetSymTextPoints(symName)
            swTP = swEnv.GetSymText(symName)
            For ind As Long = 0 To symcnt(3) - 1
                ' Text is placed from tCp(0) and tCp(1) rather than from the justified base point,
                ' and SetDefJust(5) is applied before each string.
                convTxt(0) = swLS(3 * ind + 0) * conTx + tCp(0)
                convTxt(1) = swLS(3 * ind + 1) * conTx + tCp(1)
                pDBObj.SetDefJust(5) 'Left/Bottom
                retEntity = pDBObj.putText(convTxt, swTP(ind))
                AddBlockArray(drawObj, retEntity)
            Next
            swLS = Nothing
            swTP = Nothing
            retObj = True
        End If
        If symcnt(4) > 0 Then   '塗りつぶしポリライン
            swLS = swEnv.GetSymTriangles(symName)
            For ind As Long = 0 To symcnt(4) - 1
                ' Each triangle takes 11 values, with vertices at offsets 0–1, 3–4 and 6–7, and is
                ' drawn as three lines that close back on the first vertex.
                convTxt(0) = swLS(11 * ind + 0) * conTx + baseP(0)
                convTxt(1) = swLS(11 * ind + 1) * conTx + baseP(1)
                editP(0) = swLS(11 * ind + 3) * conTx + baseP(0)
                editP(1) = swLS(11 * ind + 4) * conTx + baseP(1)
                retEntity = MDOutMain.PutLineAn(convTxt(0), convTxt(1), editP(0), editP(1), viewScaleRatio)
                AddBlockArray(drawObj, retEntity)
                convTxt(0) = swLS(11 * ind + 6) * conTx + baseP(0)
                convTxt(1) = swLS(11 * ind + 7) * conTx + baseP(1)
                retEntity = MDOutMain.PutLineAn(editP(0), editP(1), convTxt(0), convTxt(1), viewScaleRatio)
                AddBlockArray(drawObj, retEntity)
                editP(0) = swLS(11 * ind + 0) * conTx + baseP(0)
                editP(1) = swLS(11 * ind + 1) * conTx + baseP(1)
                retEntity = MDOutMain.PutLineAn(convTxt(0), convTxt(1), editP(0), editP(1), viewScaleRatio)
                AddBlockArray(drawObj, retEntity)
            Next
            swLS = Nothing
            retObj = True
        End If
        ' All parts go into one block named after the symbol at baseP, and the block is added to
        ' the caller's blkObj. PutBlock runs even when no parts were drawn; the return value tells
        ' whether any were.
        retEntity = PutBlock(drawObj, symName, baseP, -1)
        drawObj.RemoveAll()
        '       作成したブロックアレイから作成インデックス分移動
        AddBlockArray(blkObj, retEntity)
        convTxt = Nothing
        editP = Nothing
        baseP = Nothing
        drawObj = Nothing
        DrawSymbolData = retObj
    End Function
    '文字の数を取得します  <FONT  SLD0001>
    Public Function GetCharCount(iText As String, swEnv As Environment) As Integer
        Dim Ret As Long
        Dim tStr As String
        Dim chkEnt As Integer
        Dim symLen As Integer
        Dim symStr As String
        Dim symCnt As Object
        Ret = 0
        ' Counts display width: a character above code 127 counts 2 and any other counts 1, so
        ' "あA" counts 3. A <...> tag that the environment knows as a symbol has its own length
        ' subtracted and counting stops there, so text after it is not counted. An unknown tag
        ' counts as ordinary text.
        For jnd As Long = 1 To Len(iText) Step 1
            tStr = Mid(iText, jnd, 1)
            If AscW(tStr) > 127 Then
                Ret = Ret + 2
            Else
                Ret = Ret + 1
            End If
            If tStr = "<" Then
                chkEnt = jnd
            ElseIf chkEnt > 0 And tStr = ">" Then
                symLen = jnd - chkEnt + 1
                symStr = Mid(iText, chkEnt, symLen)
                symCnt = swEnv.GetSymEdgeCounts(symStr)
                If symCnt(0) > 0 Or symCnt(1) > 0 Or symCnt(2) > 0 Or symCnt(3) > 0 Or symCnt(4) > 0 Then   '不等号で囲まれた文字列が見つかりました。
                    Ret = Ret - Len(symStr)
                    Exit For
                End If
                chkEnt = 0
            End If
        Next
        GetCharCount = CInt(Ret)
    End Function
    'シンボル文字の変換
    Public Function ReplaceSymbolText(iText As String, nCp() As Double, tJust As Integer, viewScaleRatio As Double, blkObj As Object) As String
        Dim symName As String, finName As String, retName As String
        Dim nextCp(5) As Double
        symName = iText
        finName = "<MOD-DIAM>"
        retName = "φ"                         '代替文字列（シンボル内で使用）
        ' The three <MOD-…> tokens are replaced case-insensitively by φ, ± and °. The length check
        ' skips a replace only when the text is shorter than the token.
        If symName.Length >= finName.Length Then
            iText = Replace(symName, finName, retName, 1, -1, CompareMethod.Text)
            symName = iText
        End If
        finName = "<MOD-PM>"
        retName = "±"
        If symName.Length >= finName.Length Then
            iText = Replace(symName, finName, retName, 1, -1, CompareMethod.Text)
            symName = iText
        End If
        finName = "<MOD-DEG>"
        retName = "°"
        If symName.Length >= finName.Length Then
            iText = Replace(symName, finName, retName, 1, -1, CompareMethod.Text)
        End If
        '       改行の置き換えを行う
        Dim strCr As String
        Dim strLf As String
        Dim tString As String
        symName = iText
        ' CRLF line breaks become the two-character marker Chr(&H1C)&"n", which is used both to
        ' split the lines below and to join them again in the result.
        strCr = Chr(&HD) & Chr(&HA)
        strLf = Chr(&H1C) & "n"
        iText = Replace(symName, strCr, strLf)
        Dim rep As Integer
        rep = 1
        Dim crCount As Integer
        crCount = 0
        ' crCount ends as the number of markers plus one. For "A"+marker+"B" the marker is found
        ' at position 2 and then no more, giving 2 lines.
        While rep > 0
            rep = InStr(rep, iText, strLf)
            crCount = crCount + 1
            If rep > 0 Then
                rep = rep + 1
            End If
        End While
        nextCp(0) = nCp(0)
        nextCp(1) = nCp(1)
        nextCp(2) = nCp(2)
        nextCp(3) = nCp(3)
        Dim dumCount As Long
        Dim tempVal As Integer
        Dim fStepCount As Integer
        Dim swEnv As Environment = Nothing
        Dim upDownS As String
        Dim chkEnt As Long
        Dim chkCount As Long
        Dim cutStr As String
        Dim fontPos As Long
        Dim symStart As Integer
        Dim symLen As Integer
        Dim convLen As Double
        Dim ChrWk0 As String, ChrWk1 As String
        swEnv = swAppObj.GetEnvironment                   ' 環境オブジェクト生成
        tString = iText
        ChrWk0 = iText
        rep = 1
        fStepCount = 1
        ChrWk1 = ""
        ' Each pass cuts out one line: fStepCount is its start and rep its length, and the step
        ' adds the line length plus 2 for the marker. For "AB"+marker+"C", line one is 2
        ' characters from position 1, the next start is 5, and line two runs from 5 to the end.
        For dumCount = 1 To crCount Step 1
            rep = InStr(rep, ChrWk0, strLf)    ' 改行文字位置検索
            If rep = 0 Then                               ' 改行が無い場合
                rep = ChrWk0.Length - fStepCount + 1      ' 文字列を最大まで設定
            Else
                rep = rep - fStepCount
            End If
            iText = Mid(ChrWk0, fStepCount, rep)       ' 前処理改行からの文字列所得
            tempVal = GetCharCount(iText, swEnv)
            ' The line's width in character units times the character width nCp(3) goes into
            ' nextCp(4), which DrawSymbolData uses for justification.
            convLen = nCp(3) * tempVal
            nextCp(4) = convLen
            symStart = 0 : symLen = 0
            fontPos = 0 : chkCount = 0 : chkEnt = 0
            tString = iText
            For jnd As Long = 1 To Len(iText) Step 1
                upDownS = Mid(iText, jnd, 1)
                If AscW(upDownS) > 127 Then
                    chkCount = chkCount + 2
                Else
                    chkCount = chkCount + 1
                End If
                ' chkCount is the running width position, and chkEnt records it at each "<" so
                ' DrawSymbolData can place the symbol where the tag began.
                If upDownS = "<" Then
                    chkEnt = chkCount
                    symStart = jnd
                ElseIf symStart > 0 And upDownS = ">" Then
                    symLen = jnd - symStart + 1
                    fontPos = fontPos + symStart
                    cutStr = Mid(iText, symStart, symLen)
                    ' <FONT…> tags are removed from the output line, and their length is taken off
                    ' the width position.
                    If Left(cutStr, 5) = "<FONT" Then
                        symName = tString
                        retName = ""
                        tString = Replace(symName, cutStr, retName, 1, 1)
                        chkCount = chkCount - Len(cutStr)
                    End If
                    ' A tag that DrawSymbolData drew is replaced by two spaces in the output, or
                    ' empties the line when the line is only that tag. Replace with count 1
                    ' changes only the first occurrence.
                    If DrawSymbolData(cutStr, nextCp, chkEnt, tJust, viewScaleRatio, blkObj, swEnv) = True Then                     'シンボル文字発見
                        If cutStr = iText Then
                            tString = ""
                        Else
                            symName = tString
                            retName = "  "
                            tString = Replace(symName, cutStr, retName, 1, 1)
                            chkCount = chkCount - Len(cutStr)
                        End If
                        chkEnt = 0
                    End If
                    symStart = 0
                End If
            Next jnd
            fStepCount = fStepCount + rep + 2
            rep = fStepCount
            ' Lines are rejoined with the marker rather than CRLF, so the result keeps the marker
            ' form.
            If ChrWk1 = "" Then
                ChrWk1 = tString
            Else
                ChrWk1 = ChrWk1 + strLf + tString
            End If
        Next
        tString = ChrWk1
        swEnv = Nothing
        ReplaceSymbolText = tString
    End Function
    '文字列の変換
    Public Function ConvSymText(iText As String) As String
        Dim symName As String, finName As String, retName As String
        symName = iText
        finName = "<MOD-DIAM>"
        retName = "φ"                                  '代替文字列
        ' Applies the same case-insensitive replacements as ReplaceSymbolText plus <MOD-BOX> to □,
        ' with no line splitting or drawing, so "R<mod-deg>" becomes "R°".
        If iText.Length >= finName.Length Then
            symName = Replace(iText, finName, retName, 1, -1, vbTextCompare)
            iText = symName
        End If
        finName = "<MOD-PM>"
        retName = "±"
        If iText.Length >= finName.Length Then
            symName = Replace(iText, finName, retName, 1, -1, vbTextCompare)
            iText = symName
        End If
        finName = "<MOD-DEG>"
        retName = "°"
        If iText.Length >= finName.Length Then
            symName = Replace(iText, finName, retName, 1, -1, vbTextCompare)
            iText = symName
        End If
        finName = "<MOD-BOX>"
        retName = "□"
        If iText.Length >= finName.Length Then
            symName = Replace(iText, finName, retName, 1, -1, vbTextCompare)
        End If
        ConvSymText = symName
    End Function
    '寸法精度に従った文字列を返します
    Public Function GetPremStr(srcVal As Double, tolVal As Double) As String
        ' Formats srcVal to tolVal decimal places by building a format string. 3.14159 with 2
        ' builds "{0:0.00}" and gives "3.14"; with 0 it gives "3". A value of zero always gives
        ' "0" with no decimals.
        GetPremStr = srcVal
        If srcVal = 0 Then
            GetPremStr = "0"
            Exit Function
        End If
        Dim premStr As String
        If tolVal > 0 Then
            premStr = "{0:0."
            For ind As Long = 0 To (tolVal - 1) Step 1
                premStr = premStr & "0"
            Next
            premStr = premStr & "}"
            GetPremStr = String.Format(premStr, srcVal)
        Else
            GetPremStr = String.Format("{0:0}", srcVal)
        End If
    End Function
    'プレファレンスに従った文字列を返します
    Public Function GetTolStr(srcVal As Double, tolVal As Double, ByRef subStr As String) As String
        ' Formats like GetPremStr and also returns a signed copy in subStr. Zero gets a leading
        ' space, positives get "+", and a negative that formats to "0" gets "-", while other
        ' negatives keep the minus from the format. 0.05 with 2 places gives "0.05" and subStr
        ' "+0.05".
        GetTolStr = srcVal
        Dim premStr As String
        If srcVal = 0 Then
            GetTolStr = "0"
        ElseIf tolVal > 0 Then
            premStr = "{0:0."
            For ind As Long = 0 To (tolVal - 1) Step 1
                premStr = premStr & "0"
            Next
            premStr = premStr & "}"
            GetTolStr = String.Format(premStr, srcVal)
        Else
            GetTolStr = String.Format("{0:0}", srcVal)
        End If
        subStr = GetTolStr
        If srcVal = 0 Then
            subStr = " " & GetTolStr
        ElseIf srcVal > 0 Then
            subStr = "+" & GetTolStr
        ElseIf srcVal < 0 And GetTolStr = "0" Then
            subStr = "-" & GetTolStr
        End If
    End Function
    'ブロックアレイの追加
    Public Sub AddBlockArray(blObj As Object, entIndex As Long)
        ' Negative indexes and a Nothing container are ignored, so a failed entity write never
        ' enters the block list.
        If IsNothing(blObj) = True Then Exit Sub
        If entIndex < 0 Then Exit Sub
        blObj.Add(entIndex)
    End Sub
    'ブロックデーターをDBに書き込み
    Public Function PutBlock(blObj As Object, blName As String, blPnt() As Double, blFlag As Integer) As Integer
        ' The indexes in blObj are passed to SelOnArray before the block is written and to
        ' SelOffArray afterwards, bracketing the PutBlock call; a Nothing list returns -1.
        If IsNothing(blObj) = True Then
            PutBlock = -1
            Exit Function
        End If
        Dim ret As Long
        pDBObj.SelOnArray(blObj, True)
        ret = pDBObj.PutBlock(blName, blPnt, 0, 0)
        pDBObj.SelOffArray(blObj)
        PutBlock = CInt(ret)
    End Function
End Module
