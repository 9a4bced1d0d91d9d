' Exports the entities of drawing views, with each part of an assembly view optionally written out
' on its own. GetViewEntities reads the scale and origin of the view from GetFstView, resets the
' shared block and attribute state, and writes that view's lines, arcs, hatching, blocks and
' annotations. It then handles only the next view. Depending on layAMode, it exports that view
' whole or walks its components. The component walks run in a fixed order: count the parts (mode
' 0), save each part's visibility and hide it (mode 1), show one part at a time and export it,
' then restore (mode 2). hiddenArray links these passes, indexed by a running part counter that
' every pass must advance in the same traversal order.
Option Strict Off
Option Explicit On
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

Partial Module MDOutMain


    '-----------------------------------------------------
    'ビュー内のコンポーネントを取得
    '-----------------------------------------------------
    Sub GetTreeCtlItem(dTCItem As TreeControlItem, ByRef viewCount As Integer, ByRef hiddenArray() As Integer, mode As Integer)

        ' Walks the children of a FeatureManager tree item depth first, acting only on components
        ' whose model is a part and descending into sub-assemblies. Mode 0 counts parts, mode 1
        ' saves each part's Visible value at index viewCount and hides it, and mode 2 writes that
        ' value back; any other mode only recurses. Example: part A, sub-assembly S holding B and
        ' C, then part D gives A=0, B=1, C=2, D=3, and viewCount ends at 4. The caller must zero
        ' viewCount before each pass.
        Dim sItem As TreeControlItem = Nothing
        Dim dComp As Component2 = Nothing
        Dim dModel As ModelDoc2 = Nothing
        Dim bRet As Boolean
        Dim suberr As Boolean = False
        Dim errmsg As String

        sItem = dTCItem.GetFirstChild()
        Do While Not IsNothing(sItem)
            If (sItem.ObjectType = swTreeControlItemType_e.swFeatureManagerItem_Component) Then
                dComp = sItem.Object
                If Not IsNothing(dComp) Then
                    dModel = dComp.GetModelDoc2()
                    If Not IsNothing(dModel) Then
                        If (dModel.GetType() = swDocumentTypes_e.swDocPART) Then
                            If (mode = 0) Then
                                viewCount = viewCount + 1
                            ElseIf (mode = 1) Then
                                ' The visibility enum is kept as an Integer so mode 2 can assign
                                ' it straight back; hiddenArray must already hold at least as many
                                ' slots as mode 0 counted.
                                hiddenArray(viewCount) = dComp.Visible
                                dComp.Visible = swComponentVisibility_e.swComponentHidden
                                viewCount = viewCount + 1
                            ElseIf (mode = 2) Then
                                dComp.Visible = hiddenArray(viewCount)
                                viewCount = viewCount + 1
                            End If
                        End If
                        If (dModel.GetType() = swDocumentTypes_e.swDocASSEMBLY) Then
                            ' Recursion passes the tree item rather than the component, and
                            ' viewCount is ByRef, so numbering continues across nesting levels.
                            GetTreeCtlItem(sItem, viewCount, hiddenArray, mode)
                        End If
                    End If
                    dModel = Nothing
                End If
                dComp = Nothing
            End If
            sItem = sItem.GetNext()
            If (IsNothing(sItem)) Then Exit Do
        Loop
        sItem = Nothing
    End Sub

    '-----------------------------------------------------
    'ビュー内のコンポーネントを出力
    '-----------------------------------------------------
    Sub PutTreeCtlItem(dTCItem As TreeControlItem, addMode As Long, gupMode As Integer, cupMode As Integer, _
                                baseScaleRatio As Double, ByRef mp() As Double, swLView As View, pDocObj As Object)

        ' Visits parts in the same order as GetTreeCtlItem. Each part is made visible, the view is
        ' exported, and the part is hidden again. Each export therefore contains only that part,
        ' provided the mode 1 pass hid every part first. Parts end hidden whatever their earlier
        ' state, so the mode 2 pass must follow.
        Dim sItem As TreeControlItem = Nothing
        Dim dComp As Component2 = Nothing
        Dim dModel As ModelDoc2 = Nothing
        Dim bRet As Boolean
        Dim suberr As Boolean = False
        Dim errmsg As String

        sItem = dTCItem.GetFirstChild()
        Do While Not IsNothing(sItem)
            If (sItem.ObjectType = swTreeControlItemType_e.swFeatureManagerItem_Component) Then
                dComp = sItem.Object
                If Not IsNothing(dComp) Then
                    dModel = dComp.GetModelDoc2()
                    If Not IsNothing(dModel) Then
                        If (dModel.GetType() = swDocumentTypes_e.swDocPART) Then
                            dComp.Visible = swComponentVisibility_e.swComponentVisible
                            ' The export call receives the whole view. Isolation comes only from
                            ' the visibility toggles around it.
                            OutPutDrawData(addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                            dComp.Visible = swComponentVisibility_e.swComponentHidden
                        End If
                        If (dModel.GetType() = swDocumentTypes_e.swDocASSEMBLY) Then
                            PutTreeCtlItem(sItem, addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                        End If
                    End If
                    dModel = Nothing
                End If
                dComp = Nothing
            End If
            sItem = sItem.GetNext()
            If (IsNothing(sItem)) Then Exit Do
        Loop
        sItem = Nothing
    End Sub

    '-----------------------------------------------------
    'ビュー内のコンポーネントを取得
    '-----------------------------------------------------
    Sub SubDrawingComponent(swDrawComp As DrawingComponent, ByRef viewCount As Integer, _
                            ByRef hiddenArray() As Integer, mode As Integer, defView As View)

        ' Works like GetTreeCtlItem but over the DrawingComponent tree of a view. Hiding and
        ' showing go through the drawing's selection instead of setting Component2.Visible, so
        ' they act within defView only. Numbering into hiddenArray follows the child order of
        ' GetChildren, recursing into sub-assemblies at their position.
        Dim selfdModel As ModelDoc2 = Nothing
        Dim childModel As ModelDoc2 = Nothing
        Dim selData As SelectData = Nothing
        Dim childComp As DrawingComponent = Nothing
        Dim drawComp As Component2 = Nothing
        Dim vsubDComps As Object = Nothing
        Dim vDComp As Object = Nothing
        Dim swSubDComps As Object = Nothing
        Dim cntDComp As Integer

        selfdModel = GetModelObj()
        ' One SelectData is reused for every selection. Its View is set to defView each time so
        ' Select4 picks the component within that view.
        selData = CType(selfdModel.SelectionManager, SelectionMgr).CreateSelectData()
        swSubDComps = swDrawComp.GetChildren()
        cntDComp = swDrawComp.GetChildrenCount()
        If (Not (IsNothing(swSubDComps))) Then
            ' The bound comes from GetChildrenCount, not from the length of the returned array;
            ' the two are assumed to agree.
            For indx As Long = 0 To cntDComp - 1
                childComp = swSubDComps(indx)
                If (Not IsNothing(childComp)) Then
                    drawComp = childComp.Component

                    If Not IsNothing(drawComp) Then
                        childModel = drawComp.GetModelDoc2()
                        If Not IsNothing(childModel) Then
                            If (childModel.GetType() = swDocumentTypes_e.swDocPART) Then
                                If (mode = 0) Then
                                    viewCount = viewCount + 1
                                ElseIf (mode = 1) Then
                                    ' The visibility is recorded before hiding, under the same
                                    ' index mode 2 will read.
                                    hiddenArray(viewCount) = drawComp.Visible
                                    selData.View = defView
                                    ' Select4 with append False replaces the selection.
                                    ' HideComponent2 acts on it, and ClearSelection2 leaves
                                    ' nothing selected for the next component.
                                    drawComp.Select4(False, selData, False)
                                    selfdModel.HideComponent2()
                                    selfdModel.ClearSelection2(True)
                                    viewCount = viewCount + 1
                                ElseIf (mode = 2) Then
                                    selData.View = defView
                                    drawComp.Select4(False, selData, False)
                                    ' In restore mode, a saved value of 0 hides the component
                                    ' again and any other value shows it.
                                    If (hiddenArray(viewCount) = 0) Then
                                        selfdModel.HideComponent2()
                                    Else
                                        selfdModel.ShowComponent2()
                                    End If
                                    selfdModel.ClearSelection2(True)
                                    viewCount = viewCount + 1
                                End If
                            End If

                            If (childModel.GetType() = swDocumentTypes_e.swDocASSEMBLY) Then
                                SubDrawingComponent(childComp, viewCount, hiddenArray, mode, defView)
                            End If
                            childModel = Nothing
                        End If
                        drawComp = Nothing
                    End If
                    childComp = Nothing
                End If
            Next
        End If
        swSubDComps = Nothing
    End Sub

    '-----------------------------------------------------
    'ビュー内のコンポーネントを出力
    '-----------------------------------------------------
    Sub PutSubDrawItem(swDrawComp As DrawingComponent, addMode As Long, gupMode As Integer, cupMode As Integer, _
                                baseScaleRatio As Double, ByRef mp() As Double, swLView As View, pDocObj As Object)

        ' Same traversal as SubDrawingComponent. Each part is shown, the view is exported, and the
        ' part is hidden. Components are found by name within swLView rather than through a
        ' SelectData.
        Dim selfdModel As ModelDoc2 = Nothing
        Dim childModel As ModelDoc2 = Nothing
        Dim childComp As DrawingComponent = Nothing
        Dim drawComp As Component2 = Nothing
        Dim vsubDComps As Object = Nothing
        Dim vDComp As Object = Nothing
        Dim swSubDComps As Object = Nothing
        Dim cntDComp As Integer

        selfdModel = GetModelObj()
        swSubDComps = swDrawComp.GetChildren()
        cntDComp = swDrawComp.GetChildrenCount()
        If (Not (IsNothing(swSubDComps))) Then
            For indx As Long = 0 To cntDComp - 1
                childComp = swSubDComps(indx)
                If (Not IsNothing(childComp)) Then
                    drawComp = childComp.Component
                    ' A missing Component2 sets childModel to Nothing, so the entry is skipped
                    ' without calling GetModelDoc2.
                    If IsNothing(drawComp) Then childModel = Nothing Else childModel = drawComp.GetModelDoc2()
                    If Not IsNothing(childModel) Then
                        If (childModel.GetType() = swDocumentTypes_e.swDocPART) Then
                            ' The component is selected by its Name2 at its view, as a drawing names
                            ' it, with selection type COMPONENT before ShowComponent2 acts on it.
                            selfdModel.Extension.SelectByID2(drawComp.Name2 & "@" & swLView.GetName2(), "COMPONENT", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
                            selfdModel.ShowComponent2()
                            selfdModel.ClearSelection2(True)
                            OutPutDrawData(addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                            ' The selection was cleared after showing, so the component is
                            ' selected again by the same ID before HideComponent2.
                            selfdModel.Extension.SelectByID2(drawComp.Name2 & "@" & swLView.GetName2(), "COMPONENT", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
                            selfdModel.HideComponent2()
                            selfdModel.ClearSelection2(True)
                        End If
                        If (childModel.GetType() = swDocumentTypes_e.swDocASSEMBLY) Then
                            ' Recursion passes the DrawingComponent, so nested parts are reached
                            ' through their own children lists.
                            PutSubDrawItem(childComp, addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                        End If
                    End If
                    childComp = Nothing
                End If
            Next
        End If
        swSubDComps = Nothing
    End Sub


    '-----------------------------------------------------
    'ビュー内の要素抽出
    '-----------------------------------------------------
    Sub GetViewEntities(addMode As Long, gupMode As Integer, cupMode As Integer, layAMode As Integer, _
                                ByRef mp() As Double, pDocObj As Object)

        ' Entry point for one export run. mp is the placement offset added to the view origin.
        ' When gupMode is 0, mp is overwritten with a corner of the tagged selection, so a later
        ' call starts from there.
        Dim swLView As View = Nothing
        Dim minusMp() As Double = Nothing
        Dim vArray As Object = Nothing
        Dim vXform As Object = Nothing
        Dim i As Integer
        Dim scNumerator As Double
        Dim scDenominator As Double
        Dim bScaleX As Double
        Dim bScaleY As Double
        Dim bScaleR As Double
        Dim baseScaleRatio As Double
        Dim bRet As Boolean
        Dim selId As Long

        ' Clears block slots 0 to 6. When the loop ends, i is 7, so viewNum becomes 7 for the
        ' first view.
        For i = 0 To 6
            blkENumArry(i) = -1
            blkNameArry(i) = ""
        Next i
        viewNum = i

        swLView = GetFstView()
        If Not IsNothing(swLView) Then
            '縮尺比取得
            vArray = swLView.ScaleRatio()
            scNumerator = vArray(0)         'Numerator(分子)
            scDenominator = vArray(1)       ' Denominator(分母)
            If (scDenominator = 0) Then
                scDenominator = 1
            End If
            bScaleR = scNumerator / scDenominator
            If (bScaleR = 0) Then
                bScaleR = 1
            End If
            baseScaleRatio = bScaleR
            vArray = Nothing

            ' The same ratio goes to the database environment and to every Create and Put call
            ' below.
            pDBObj.SetEnvPscale(baseScaleRatio)

            '原点座標
            vXform = swLView.GetXform()
            ' Element 2 of the transform serves as the x scale, with 0 replaced by 1. The origin
            ' is multiplied by 1000 to convert the API's metres to millimetres, divided by that
            ' scale, and shifted by mp. Example: x 0.1, scale 2, mp(0) 50 gives 100.
            If (CDbl(vXform(2)) = 0) Then
                bScaleX = 1     'xScaleRatio
            Else
                bScaleX = vXform(2)  'xScaleRatio
            End If
            vXform(0) = ((vXform(0) * 1000) / bScaleX) + mp(0)
            vXform(1) = ((vXform(1) * 1000) / bScaleX) + mp(1)

            '登録用初期化
            antDbAttrOld.color = -9999
            antDbAttrOld.lineStyleIndex = -9999
            antDbAttrOld.lineWidth = -9999
            antDbLayerOld = ""
            pDbAttrOld.color = -9999
            pDbAttrOld.layerID = -9999
            pDbAttrOld.lineStyleIndex = -9999
            pDbAttrOld.lineWidth = -9999

            ' At this point bScaleR and baseScaleRatio hold the same value, so the calls that take
            ' both receive it twice.
            CreateLines(vXform, baseScaleRatio)
            CreateArcs(vXform, baseScaleRatio)
            CreateEllipses(vXform, baseScaleRatio)
            CreateSplines(vXform, baseScaleRatio)
            PutSectionLine(vXform, bScaleR, baseScaleRatio)
            CreateHatchings(vXform, bScaleR, baseScaleRatio)
            CreateBlock(vXform, baseScaleRatio)
            ' Annotations are exported only when the view reports at least one.
            If (swLView.GetAnnotationCount() > 0) Then
                CreateAnnotations(swLView, vXform, Nothing, bScaleR, baseScaleRatio)
            End If
            PutDetailCircle(swLView, vXform, Nothing, baseScaleRatio)
            PutBreakLine(swLView, vXform, Nothing, baseScaleRatio)

            ' Only the single view after the first is handled. If there is none, nothing below
            ' runs, including the property tagging and deletion steps.
            swLView = swLView.GetNextView()
            If Not IsNothing(swLView) Then
                ' Block numbering for this view starts at 0, unlike the 7 used for the first view.
                viewNum = 0
                ' Mode 1 walks the bottom FeatureManager pane of the view's referenced document.
                If (layAMode = 1) Then
                    Dim partlModel As ModelDoc2 = Nothing
                    Dim swFtrMgr As FeatureManager = Nothing
                    Dim swTCItem As TreeControlItem = Nothing
                    ' hiddenArray(7) has slots 0 to 7. ReDim to viewCount gives viewCount+1 slots,
                    ' enough for indices 0 to viewCount-1. Example: 10 parts gives slots 0 to 10.
                    Dim hiddenArray(7) As Integer
                    Dim viewCount As Integer = 0
                    partlModel = swLView.ReferencedDocument
                    If (IsNothing(partlModel)) = False Then
                        swFtrMgr = partlModel.FeatureManager
                        If (IsNothing(swFtrMgr)) = False Then
                            swTCItem = swFtrMgr.GetFeatureTreeRootItem2(swFeatMgrPane_e.swFeatMgrPaneBottom)
                            If (IsNothing(swTCItem)) = False Then
                                GetTreeCtlItem(swTCItem, viewCount, hiddenArray, 0)
                                If (viewCount > 7) Then
                                    ReDim hiddenArray(viewCount)
                                End If
                                ' Reserves seven block slots per part, so 3 parts give an upper
                                ' bound of 21, and never fewer than the seven of one view.
                                ' ReDim without Preserve discards the -1 and empty values set
                                ' above.
                                ReDim blkENumArry(Math.Max(viewCount * 7, 7))
                                ReDim blkNameArry(Math.Max(viewCount * 7, 7))
                                ' Each pass must start counting at 0 so that index n names the
                                ' same part in all three passes.
                                viewCount = 0
                                GetTreeCtlItem(swTCItem, viewCount, hiddenArray, 1)
                                ' Export happens between hiding every part and restoring them, so
                                ' each OutPutDrawData call sees one part.
                                PutTreeCtlItem(swTCItem, addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                                viewCount = 0
                                GetTreeCtlItem(swTCItem, viewCount, hiddenArray, 2)
                            End If
                            swFtrMgr = Nothing
                        End If
                    End If
                    partlModel = Nothing
                ElseIf (layAMode = 2) Then
                    Dim partlModel As ModelDoc2 = Nothing
                    Dim swDrawComp As DrawingComponent = Nothing
                    Dim hiddenArray(7) As Integer
                    Dim viewCount As Integer = 0
                    partlModel = swLView.ReferencedDocument
                    If Not IsNothing(partlModel) Then
                        If (partlModel.GetType() = swDocumentTypes_e.swDocASSEMBLY) Then
                            swDrawComp = swLView.RootDrawingComponent
                            If Not IsNothing(swDrawComp) Then
                                SubDrawingComponent(swDrawComp, viewCount, hiddenArray, 0, swLView)
                                If (viewCount > 7) Then
                                    ReDim hiddenArray(viewCount)
                                End If
                                viewCount = 0
                                SubDrawingComponent(swDrawComp, viewCount, hiddenArray, 1, swLView)
                                PutSubDrawItem(swDrawComp, addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                                viewCount = 0
                                SubDrawingComponent(swDrawComp, viewCount, hiddenArray, 2, swLView)
                            End If
                            swDrawComp = Nothing
                        End If
                    End If
                    partlModel = Nothing
                Else
                    ' Any other layAMode exports the whole view in one call.
                    OutPutDrawData(addMode, gupMode, cupMode, baseScaleRatio, mp, swLView, pDocObj)
                End If
                swLView = Nothing
                ' When gupMode is 0, everything in the database is tagged. The property M-Draf3D
                ' gets 1, and M-Draf3DAp gets 2 as well when addMode is 1. The tagged selection's
                ' rectangle then supplies the new mp.
                If (gupMode = 0) Then
                    Dim propWPos() As Double = New Double(2) {}
                    Dim propPPnt() As Double = New Double(2) {}
                    Dim propWPropArray As Object = Nothing

                    propWPropArray = mdAppObj.NewPropArray()
                    If Not IsNothing(propWPropArray) Then
                        Dim s As Integer
                        s = propWPropArray.AddItem("M-Draf3D", "1")
                        If (addMode = 1) Then
                            '2017.02.03⇒
                            s = propWPropArray.AddItem("M-Draf3DAp", "2")
                            '2017.02.03⇐
                        End If
                        ' Only the result of the last AddItem is tested. When addMode is 1, a
                        ' failure of the first AddItem is not seen.
                        If (s = 1) Then
                            pDBObj.SelOnAll()
                            s = pDBObj.SSetPropArray(propWPropArray)
                            If (s = 1) Then
                                pDBObj.GetSelRect(propWPos, propPPnt)
                                ' Only the first two elements of the first rectangle point are
                                ' used. Because mp is ByRef, the caller sees the new offset.
                                mp(0) = propWPos(0)
                                mp(1) = propWPos(1)
                            End If
                            pDBObj.SelOffAll()
                        End If
                    End If
                    ' The document returns to its default operation whether or not tagging
                    ' succeeded.
                    pDocObj.OpToDefault()
                    propWPropArray = Nothing
                Else
                    pDBObj.SelOffAll()
                    ' The loop body is empty. The loop leaves i at 7, so viewNum is set to 7.
                    For i = 0 To 6
                        If (blkENumArry(i) = NULL_VAL) Then
                        End If
                    Next i
                    viewNum = i
                    If (cupMode = 1) Then
                        ' When cupMode is 1, entities matching the filter property 3DView with
                        ' value Delete are selected and removed with CmdSDel. The filter is
                        ' cleared afterwards even if setting it failed.
                        If (pDBObj.SetSFilterProp("3DView", "Delete")) Then
                            bRet = pDBObj.SelectAll(0)
                            Dim count As Long = pDBObj.GetSelCount()
                            ' Reads each selected id in turn; the ids are not kept.
                            For i = 0 To count - 1
                                selId = pDBObj.GetSelAt(i)
                            Next i
                            bRet = pDBObj.CmdSDel()
                            bRet = pDBObj.DeselectAll(0)
                            pDBObj.SelOffAll()
                        End If
                        pDBObj.ClearSFilter()
                        pDocObj.OpToDefault()
                    End If
                End If
            End If
        End If
        Return
    End Sub

End Module
