' Rebuilds one drawing entity held by pDBObj from a SOLIDWORKS display dimension, through the
' single routine ReplaceDimText. The routine reads the dimension's value, precisions, tolerance,
' fit codes, prefix, suffix and lower text. It composes them into one string that mixes literal
' text with two-character markers, and adds a bracketed alternate-unit part when dual display is
' requested. It then writes that string to the entity and applies the text position, precision
' setting and arrow styles. The steps run in a fixed order: scale first, then text building,
' positioning, writing the string, and finally the entity's own settings.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Module MDOutMain

#Region "Modify Dimensions"
    ''' <summary>
    ''' entIndex selects the target entity in pDBObj, and chNum selects which dimension of swDispDim
    ''' to read. txtPnt is the text position used for non-offset and radial cases. isDual adds the
    ''' alternate-unit text, and dimPrec is written through SetDimEtc. baseSR is used as a divisor,
    ''' so it must be nonzero.
    ''' </summary>
    Public Sub ReplaceDimText(ByVal index As Integer, ByVal entIndex As Integer,
                              ByVal chNum As Integer, ByVal txtPnt() As Double, ByVal isDual As Boolean, ByVal isLeader As Boolean,
                              ByVal dimPrec As Integer,
                              ByVal viewSR As Double, ByVal baseSR As Double, ByVal swDispDim As DisplayDimension)

        Dim swDimData As DisplayData = Nothing ' DisplayData
        Dim swDim As Dimension = Nothing
        Dim swTol As DimensionTolerance = Nothing

        Dim codeN As String = Nothing
        Dim codeU As String = Nothing
        Dim codeD As String = Nothing
        Dim codeL As String = Nothing
        Dim codeA As String = Nothing
        Dim codeO As String = Nothing
        Dim codeE As String = Nothing
        Dim premTxt As String = Nothing
        Dim codeC As String = Nothing
        Dim codeK As String = Nothing
        Dim markOut As Double = 0
        Dim entOut As Double = 0
        Dim prefixTxt As String = Nothing
        Dim suffixTxt As String = Nothing
        Dim textCount As Long = 0

        Dim degTxt As String = Nothing
        Dim objAs As Object = Nothing
        Dim valOut As Double = 0 ' dimension value from SOLIDWORKS
        Dim dualValOut As Double = 0
        Dim primDimPrec As Long = 0
        Dim primTolPrec As Long = 0
        Dim altDimPrec As Long = 0
        Dim altTolPrec As Long = 0
        Dim dualTxt As String = Nothing
        Dim pTolTxt As String = Nothing
        Dim dualTolTxt As String = Nothing
        Dim TolMaxOut As Double = 0
        Dim TolMinOut As Double = 0
        Dim dualTolMax As Double = 0
        Dim dualTolMin As Double = 0
        Dim dbVaMaTx As String = Nothing
        Dim dbVaMiTx As String = Nothing
        Dim dbVaBaTx As String = Nothing
        Dim dbVaBiTx As String = Nothing
        Dim VaMaTxt As String = Nothing
        Dim VaMiTxt As String = Nothing
        Dim VaBaTxt As String = Nothing
        Dim VaBiTxt As String = Nothing
        Dim swFit As String = Nothing
        Dim swShrFit As String = Nothing
        Dim offsetText As Boolean = False
        Dim txtPos As Object = Nothing
        Dim txtP(0 To 2) As Double
        Dim symFitMark As Long = 0
        Dim specifyPos As Integer
        Dim lowText As Boolean
        Dim lowTextStr As String
        Dim dimVal1 As Short
        Dim dimVal2 As Short
        Dim arrowStyleR As Integer
        Dim arrowStyleT As Integer
        Dim aAndst As Double
        Dim dimSplit As Boolean
        Dim swAnnot As Annotation

        ' A negative entIndex means there is no target entity, so the routine leaves before
        ' touching SOLIDWORKS or pDBObj.
        If entIndex < 0 Then Exit Sub
        ' Each marker is character 28 followed by a letter. They are embedded in the composed
        ' string, and most groups opened with codeU, codeD or codeN are closed with codeC. premTxt
        ' starts as the codeV-style marker and becomes literal digits only in the foreshortened or
        ' broken branch below.
        codeN = ChrW(28) & "n"
        codeU = ChrW(28) & "u"
        codeD = ChrW(28) & "d"
        codeL = ChrW(28) & "l"
        codeA = ChrW(28) & "a"
        codeO = ChrW(28) & "o"
        codeE = ChrW(28) & "e"
        premTxt = ChrW(28) & "v"
        codeC = ChrW(28) & "c"
        codeK = ChrW(28) & "k"

        ' Text positions are divided by markOut, and the entity scale is the view-to-base ratio.
        ' For example, viewSR 0.5 and baseSR 2 give entOut 0.25.
        markOut = baseSR
        entOut = viewSR / baseSR

        swDimData = swDispDim.GetDisplayData
        ' Without display data there is no text count and no text positions, so the routine stops
        ' before the entity is scaled.
        If IsNothing(swDimData) Then Exit Sub

        ' Only the prefix (index 1) and suffix (index 2) are kept. Each passes through ConvSymText
        ' later, and only when it is non-empty.
        prefixTxt = swDispDim.GetText(1)
        suffixTxt = swDispDim.GetText(2)
        swDispDim.GetText(3)
        swDispDim.GetText(4)
        If swDispDim.IsLinked = True Then swDispDim.GetLinkedText()
        ' textCount guards the later read of text position index 0 for offset text.
        textCount = swDimData.GetTextCount()
        dimSplit = swDispDim.Split
        degTxt = ""
        ' chNum 2 marks an angular dimension. It is reset to 0 so GetDimension2 reads the first
        ' dimension, and degTxt carries the degree sign instead.
        If chNum = 2 Then 'Degree
            degTxt = "°"
            chNum = 0
        End If
        ' GetDimension2 can return Nothing. In that case only the scale set just below has been
        ' applied.
        swDim = swDispDim.GetDimension2(chNum)
        objAs = pDBObj.GetEntObjAt(entIndex)
        Call objAs.SetDimScale(entOut)

        If Not IsNothing(swDim) Then
            ' The first element of the GetValue3 array is the primary value, and GetDualValue
            ' derives the alternate-unit value from it.
            valOut = swDim.GetValue3(1, Nothing)(0) ' First dimension value from SOLIDWORKS
            dualValOut = GetDualValue(valOut)
            ' A precision of -2 means the value is taken from GetDimPrecValue by dimension type. A
            ' tolerance precision that comes back as -3 falls back to the matching value
            ' precision. Any other value is used as its absolute value, so 3 stays 3.
            If swDispDim.GetPrimaryPrecision2 = -2 Then
                primDimPrec = GetDimPrecValue(swDispDim.Type2, 1)
            Else
                primDimPrec = Math.Abs(swDispDim.GetPrimaryPrecision2)
            End If
            If swDispDim.GetPrimaryTolPrecision2 = -2 Then
                primTolPrec = GetDimPrecValue(swDispDim.Type2, 2)
                If primTolPrec = -3 Then primTolPrec = primDimPrec
            Else
                primTolPrec = Math.Abs(swDispDim.GetPrimaryTolPrecision2)
            End If
            If swDispDim.GetAlternatePrecision2 = -2 Then
                altDimPrec = GetDimPrecValue(swDispDim.Type2, 3)
            Else
                altDimPrec = Math.Abs(swDispDim.GetAlternatePrecision2)
            End If
            If swDispDim.GetAlternateTolPrecision2 = -2 Then
                altTolPrec = GetDimPrecValue(swDispDim.Type2, 4)
                If altTolPrec = -3 Then altTolPrec = altDimPrec
            Else
                altTolPrec = Math.Abs(swDispDim.GetAlternateTolPrecision2)
            End If

            swTol = swDim.Tolerance
            ' symFitMark decides how a foreshortened or broken value is formatted. It also decides
            ' the second argument passed to SetDimEtc near the end.
            symFitMark = GetSWIntVal(15)

            ' When the dimension is foreshortened or broken, the marker is replaced by the literal
            ' value. GetPremStr formats it with primDimPrec when symFitMark is 1, or when it is 0
            ' and the tolerance is a limit. Other cases keep valOut.ToString.
            If swDispDim.Foreshortened Or GetIsBroken() Or GetIsModelBreak() Then
                premTxt = valOut.ToString
                If symFitMark = 0 Then
                    If swTol.Type = swTolType_e.swTolLIMIT Then premTxt = GetPremStr(valOut, primDimPrec)
                ElseIf symFitMark = 1 Then
                    premTxt = GetPremStr(valOut, primDimPrec)
                End If
            End If

            ' The alternate value text uses altDimPrec. pTolTxt and dualTolTxt are then cleared so
            ' each tolerance case starts from empty strings.
            dualTxt = GetTolStr(dualValOut, altDimPrec, dualTolTxt)
            pTolTxt = ""
            dualTolTxt = ""

            If (IsNothing(swTol) = False) Then
                ' Tolerance limits are scaled by 1000, so 0.0001 becomes 0.1.
                swTol.GetMaxValue2(TolMaxOut)
                swTol.GetMinValue2(TolMinOut)
                TolMaxOut = TolMaxOut * 1000
                TolMinOut = TolMinOut * 1000

                ' For angular dimensions the limits are read again and converted from radians to
                ' degrees, which replaces the ×1000 result. For example, 0.0174533 becomes about
                ' 1.0.
                If degTxt.Length > 0 Then ' Degree
                    swTol.GetMaxValue2(TolMaxOut)
                    swTol.GetMinValue2(TolMinOut)
                    TolMaxOut = TolMaxOut * 180 / Math.PI
                    TolMinOut = TolMinOut * 180 / Math.PI
                End If

                dualTolMax = GetDualValue(TolMaxOut)
                dualTolMin = GetDualValue(TolMinOut)
                dbVaMaTx = ""
                dbVaMiTx = ""
                dbVaBaTx = ""
                dbVaBiTx = ""
                ' The return values of these GetTolStr calls feed the symmetric case. The strings
                ' written into the dbVa* arguments are what the bilateral and fit cases place
                ' between the markers.
                VaMaTxt = GetTolStr(TolMaxOut, primTolPrec, dbVaMaTx)
                VaMiTxt = GetTolStr(TolMinOut, primTolPrec, dbVaMiTx)
                VaBaTxt = GetTolStr(dualTolMax, altTolPrec, dbVaBaTx)
                VaBiTxt = GetTolStr(dualTolMin, altTolPrec, dbVaBiTx)

                ' Tolerance text goes into pTolTxt and dualTolTxt rather than straight into the
                ' value text, so parentheses and the degree sign can later wrap only the tolerance
                ' part.
                Select Case swTol.Type
                    Case swTolType_e.swTolBASIC ' Basic
                        premTxt = codeA & premTxt
                        dualTxt = codeA & dualTxt
                    Case swTolType_e.swTolBILAT ' Bilateral
                        pTolTxt = codeU & dbVaMaTx & codeL & codeD & dbVaMiTx & codeC
                        dualTolTxt = codeU & dbVaBaTx & codeL & codeD & dbVaBiTx & codeC
                    Case swTolType_e.swTolLIMIT ' Limit
                        ' A limit replaces the value with its two limits. For example, valOut 10
                        ' with limits +0.1 and -0.1 gives "10.1" & codeN & "9.9" & codeC, and the
                        ' alternate text is built the same way from dualValOut.
                        VaMaTxt = GetTolStr(valOut + TolMaxOut, primTolPrec, dbVaMaTx)
                        VaMiTxt = GetTolStr(valOut + TolMinOut, primTolPrec, dbVaMiTx)
                        premTxt = VaMaTxt & codeN & VaMiTxt & codeC
                        VaBaTxt = GetTolStr(dualValOut + dualTolMax, altTolPrec, dbVaBaTx)
                        VaBiTxt = GetTolStr(dualValOut + dualTolMin, altTolPrec, dbVaBiTx)
                        dualTxt = VaBaTxt & codeN & VaBiTxt & codeC
                    Case swTolType_e.swTolSYMMETRIC ' Symmetric
                        ' The symmetric case uses only the upper limit. For example, VaMaTxt "0.1"
                        ' gives "±0.1".
                        pTolTxt = "±" & VaMaTxt
                        dualTolTxt = "±" & VaBaTxt
                    Case swTolType_e.swTolMIN ' Min
                        premTxt = premTxt & " min."
                        dualTxt = dualTxt & " min."
                    Case swTolType_e.swTolMAX ' Max
                        premTxt = premTxt & " max."
                        dualTxt = dualTxt & " max."
                    Case swTolType_e.swTolFIT ' Fit
                        swFit = swTol.GetHoleFitValue
                        swShrFit = swTol.GetShaftFitValue
                        ' Styles 1 and 2 put the hole and shaft codes in separate codeU and codeD
                        ' groups. Other styles join them with "/" in one codeD group, such as
                        ' codeD & "H7/g6" & codeC. When both codes are empty, that last branch
                        ' still appends an empty codeD group.
                        If swTol.FitDisplayStyle = 1 Or swTol.FitDisplayStyle = 2 Then
                            ' Style 2 clears codeO and codeE for the rest of this call. Case 8 is
                            ' not reached in the same call, so it still uses the original markers.
                            If swTol.FitDisplayStyle = 2 Then
                                codeO = ""
                                codeE = ""
                            End If
                            If swFit.Length > 0 And swShrFit.Length > 0 Then
                                premTxt = premTxt & codeU & codeO & swFit & codeE & codeL & codeD & swShrFit & codeC
                                dualTxt = dualTxt & codeU & codeO & swFit & codeE & codeL & codeD & swShrFit & codeC
                            ElseIf swFit.Length > 0 Then
                                premTxt = premTxt & codeU & swFit & codeC
                                dualTxt = dualTxt & codeU & swFit & codeC
                            ElseIf swShrFit.Length > 0 Then
                                premTxt = premTxt & codeD & swShrFit & codeC
                                dualTxt = dualTxt & codeD & swShrFit & codeC
                            End If
                        Else
                            If swFit.Length > 0 And swShrFit.Length > 0 Then
                                premTxt = premTxt & codeD & swFit & "/" & swShrFit & codeC
                                dualTxt = dualTxt & codeD & swFit & "/" & swShrFit & codeC
                            ElseIf swFit.Length > 0 Then
                                premTxt = premTxt & codeD & swFit & codeC
                                dualTxt = dualTxt & codeD & swFit & codeC
                            Else
                                premTxt = premTxt & codeD & swShrFit & codeC
                                dualTxt = dualTxt & codeD & swShrFit & codeC
                            End If
                        End If

                    Case swTolType_e.swTolFITWITHTOL ' Fit with tolerance
                        swFit = swTol.GetHoleFitValue
                        swShrFit = swTol.GetShaftFitValue
                        ' With both fit codes present, no separate tolerance text is produced.
                        ' Otherwise the bilateral tolerance groups are always set in pTolTxt and
                        ' dualTolTxt, whether one fit code or neither is present.
                        If swFit.Length > 0 And swShrFit.Length > 0 Then
                            If swTol.FitDisplayStyle = 1 Then
                                premTxt = premTxt & codeU & codeO & swFit & codeE & codeL & codeD & swShrFit & codeC
                                dualTxt = dualTxt & codeU & codeO & swFit & codeE & codeL & codeD & swShrFit & codeC
                            ElseIf swTol.FitDisplayStyle = 2 Then
                                premTxt = premTxt & codeU & swFit & codeL & codeD & swShrFit & codeC
                                dualTxt = dualTxt & codeU & swFit & codeL & codeD & swShrFit & codeC
                            Else
                                premTxt = premTxt & codeD & swFit & "/" & swShrFit & codeC
                                dualTxt = dualTxt & codeD & swFit & "/" & swShrFit & codeC
                            End If
                        Else
                            If swFit.Length > 0 Then
                                If swTol.FitDisplayStyle = 1 Or swTol.FitDisplayStyle = 2 Then
                                    premTxt = premTxt & codeU & swFit & codeC
                                    pTolTxt = codeU & dbVaMaTx & codeL & codeD & dbVaMiTx & codeC
                                    dualTxt = dualTxt & codeU & swFit & codeC
                                    dualTolTxt = codeU & dbVaBaTx & codeL & codeD & dbVaBiTx & codeC
                                Else
                                    premTxt = premTxt & swFit
                                    pTolTxt = codeU & dbVaMaTx & codeL & codeD & dbVaMiTx & codeC
                                    dualTxt = dualTxt & swFit
                                    dualTolTxt = codeU & dbVaBaTx & codeL & codeD & dbVaBiTx & codeC
                                End If
                            Else
                                If swShrFit.Length > 0 Then
                                    premTxt = premTxt & codeD & swShrFit & codeC
                                    pTolTxt = codeU & dbVaMaTx & codeL & codeD & dbVaMiTx & codeC
                                    dualTxt = dualTxt & codeD & swShrFit & codeC
                                    dualTolTxt = codeU & dbVaBaTx & codeL & codeD & dbVaBiTx & codeC
                                Else
                                    pTolTxt = codeU & dbVaMaTx & codeL & codeD & dbVaMiTx & codeC
                                    dualTolTxt = codeU & dbVaBaTx & codeL & codeD & dbVaBiTx & codeC
                                End If
                            End If
                        End If

                    Case swTolType_e.swTolFITTOLONLY ' Fit tolerance only
                        ' For a fit tolerance only, the bilateral groups are appended directly to
                        ' the value text, so parentheses and the degree sign are not applied to
                        ' them.
                        premTxt = premTxt & codeU & dbVaMaTx & codeL & codeD & dbVaMiTx & codeC
                        dualTxt = dualTxt & codeU & dbVaBaTx & codeL & codeD & dbVaBiTx & codeC
                    ' None, block and general tolerances leave the value and tolerance strings
                    ' unchanged.
                    Case swTolType_e.swTolNONE ' None
                    Case swTolType_e.swTolBLOCK
                    Case swTolType_e.swTolGENERAL
                End Select

                ' The degree sign is inserted only when tolerance text exists, giving for example
                ' "30" & "°" & "±0.5". Parentheses from the tolerance wrap only that tolerance
                ' part.
                If pTolTxt.Length > 0 Then
                    If swTol.ShowParenthesis = True Then pTolTxt = "(" & pTolTxt & ")"
                    premTxt = premTxt & degTxt & pTolTxt
                End If
                ' The prefix goes in front of the value and the suffix after its tolerance, both
                ' outside the tolerance parentheses.
                If prefixTxt.Length > 0 Then
                    prefixTxt = ConvSymText(prefixTxt)
                    premTxt = prefixTxt & premTxt
                End If
                If suffixTxt.Length > 0 Then
                    suffixTxt = ConvSymText(suffixTxt)
                    premTxt = premTxt & suffixTxt
                End If

                ' The alternate text gets its own tolerance and is then bracketed. GetDualPosValue
                ' picks its placement: 2 puts it first with codeN between, 4 puts it last with
                ' codeN, 3 puts it first with nothing between, and anything else appends it. For
                ' example, with tolStack 2, "10" and "[0.39]" become "[0.39]" & codeN & "10".
                If isDual = True Then
                    If dualTolTxt.Length > 0 Then
                        If swTol.ShowParenthesis = True Then dualTolTxt = "(" & dualTolTxt & ")"
                        dualTxt = dualTxt & degTxt & dualTolTxt
                    End If
                    dualTxt = "[" & dualTxt & "]"
                    Dim tolStack As Long = GetDualPosValue(swDispDim.Type2)
                    If tolStack = 2 Then
                        premTxt = dualTxt & codeN & premTxt
                    ElseIf tolStack = 4 Then
                        premTxt = premTxt & codeN & dualTxt
                    ElseIf tolStack = 3 Then
                        premTxt = dualTxt & premTxt
                    Else
                        premTxt = premTxt & dualTxt
                    End If
                End If
                ' Dimension parentheses enclose the whole text including the dual part. The arc
                ' marker codeK is added outside those parentheses.
                If swDispDim.ShowParenthesis = True Then premTxt = "(" & premTxt & ")"
                If swDispDim.Type2 = MD3DIMTYPE.MD3_ARCDIM Then premTxt = codeK & premTxt
                If swDispDim.Type2 = MD3DIMTYPE.MD3_LINEARDIM Or swDispDim.Type2 = MD3DIMTYPE.MD3_ANGLEDIM Or swDispDim.Type2 = MD3DIMTYPE.MD3_ARCDIM Then
                    offsetText = swDispDim.OffsetText
                    ' For offset text, SOLIDWORKS text position 0 is converted by ×1000 and
                    ' divided by markOut. For example, 0.05 with markOut 2 gives 25. It is sent
                    ' with mode 3, and txtP(2) stays 0.
                    If offsetText And textCount > 0 Then
                        txtPos = swDimData.GetTextPositionAtIndex(0)
                        txtP(0) = (txtPos(0) * 1000) / markOut
                        txtP(1) = (txtPos(1) * 1000) / markOut
                        Call pDBObj.CmdChxDimTxPosAt(entIndex, 3, 1, txtP, ldrTDir)
                        txtPos = Nothing
                    End If
                    If offsetText = False Then
                        ' Without offset text, txtPnt is used directly: mode 4 for a leader, mode
                        ' 2 otherwise.
                        If isLeader = True Then
                            Call pDBObj.CmdChxDimTxPosAt(entIndex, 4, 1, txtPnt, ldrTDir)
                        Else
                            Call pDBObj.CmdChxDimTxPosAt(entIndex, 2, 1, txtPnt, ldrTDir)
                        End If
                    End If

                    swAnnot = swDispDim.GetAnnotation
                End If
                If swDispDim.Type2 = MD3DIMTYPE.MD3_RADDIM Then
                    ' A radial dimension with broken leader value 2 gets two position calls. The
                    ' first uses a last argument of 2 when the text reference position is 0 or 1,
                    ' and 1 otherwise. The second uses ldrTDir.
                    If swDispDim.GetBrokenLeader2 = 2 Then
                        specifyPos = swDimData.GetTextRefPositionAtIndex(0)
                        If specifyPos = 1 Or specifyPos = 0 Then
                            Call pDBObj.CmdChxDimTxPosAt(entIndex, 3, 1, txtPnt, 2)
                        Else
                            Call pDBObj.CmdChxDimTxPosAt(entIndex, 3, 1, txtPnt, 1)
                        End If
                        Call pDBObj.CmdChxDimTxPosAt(entIndex, 3, 1, txtPnt, ldrTDir)
                    End If
                End If
                ' Lower text is appended as a codeN group only when the type allows it and the
                ' text is non-empty.
                lowText = GetLowTextValue(swDispDim.Type2)
                lowTextStr = swDispDim.GetLowerText
                If lowTextStr.Length > 0 And lowText Then premTxt = premTxt & codeN & lowTextStr & codeC

                ' The composed string is sent between SelOnEnt and SelOffEnt for the same
                ' entIndex. The entity object is then fetched again before its settings are read
                ' and changed.
                Call pDBObj.SelOnEnt(entIndex)
                Call pDBObj.CmdSChxDimStr(premTxt)
                Call pDBObj.SelOffEnt(entIndex)
                objAs = pDBObj.GetEntObjAt(entIndex)
                Call objAs.GetDimEtc(dimVal1, dimVal2)
                ' The first argument is always dimPrec. The second is 0 for a limit tolerance when
                ' symFitMark is 0, or whenever symFitMark is 1. It stays at the value just read
                ' for other tolerances when symFitMark is 0, and is 1 for any other symFitMark.
                If symFitMark = 0 Then
                    If swTol.Type = swTolType_e.swTolLIMIT Then
                        Call objAs.SetDimEtc(dimPrec, 0)
                    Else
                        Call objAs.SetDimEtc(dimPrec, dimVal2)
                    End If
                ElseIf symFitMark = 1 Then
                    Call objAs.SetDimEtc(dimPrec, 0)
                Else
                    Call objAs.SetDimEtc(dimPrec, 1)
                End If

                ' GetDimTm is read first so aAndst is written back unchanged with the new arrow
                ' styles.
                Call objAs.GetDimTm(dimVal1, dimVal2, aAndst)
                swDispDim.GetArrowHeadStyle2(arrowStyleR, arrowStyleT)
                ' Both arrow ends use the same mapping: SOLIDWORKS style 10→0, 5→1, 2→2, 4→3 and
                ' 3→4. Any other style becomes 1.
                Select Case arrowStyleR
                    Case 10
                        arrowStyleR = 0
                    Case 5
                        arrowStyleR = 1
                    Case 2
                        arrowStyleR = 2
                    Case 4
                        arrowStyleR = 3
                    Case 3
                        arrowStyleR = 4
                    Case Else
                        arrowStyleR = 1
                End Select
                Select Case arrowStyleT
                    Case 10
                        arrowStyleT = 0
                    Case 5
                        arrowStyleT = 1
                    Case 2
                        arrowStyleT = 2
                    Case 4
                        arrowStyleT = 3
                    Case 3
                        arrowStyleT = 4
                    Case Else
                        arrowStyleT = 1
                End Select

                ' A chained ordinate dimension forces the first arrow style to 0 and repositions
                ' its text with mode 2 and a last argument of 1.
                If swDispDim.DisplayAsChain And swDispDim.Type2 = MD3DIMTYPE.MD3_ORDERDIM Then
                    arrowStyleR = 0
                    Call objAs.SetDimTm(arrowStyleR, arrowStyleT, aAndst)
                    Call pDBObj.CmdChxDimTxPosAt(entIndex, 2, 1, txtPnt, 1)
                Else
                    Call objAs.SetDimTm(arrowStyleR, arrowStyleT, aAndst)
                End If

                premTxt = ""
                swTol = Nothing
            End If

            swDim = Nothing
        End If

        swDimData = Nothing
    End Sub
#End Region

End Module
