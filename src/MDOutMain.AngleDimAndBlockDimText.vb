' Converts SolidWorks display-dimension data into dimension entities held by Utility.pDBObj.
' getAngDimParm works out start, end and centre points for an angular or arc dimension from the
' arcs and lines in its display data. ReplaceDText builds the dimension string from marker tokens,
' tolerance or fit values, prefix, suffix and parentheses. It then writes that string, the text
' position, the precision, the text orientation and the view scale onto the entity numbered
' entIndex.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports System.Runtime.InteropServices

Partial Module MDOutMain

    ''' <summary>
    ''' Returns True with sPnt, ePnt and cPnt filled from one display arc and up to two display
    ''' lines, and isOut set when the display has more than one arc. Returns False when there is no
    ''' display data or no arc. sPnt, ePnt and cPnt must each hold at least three elements.
    ''' </summary>
    Public Function getAngDimParm(ByVal index As Integer, ByRef sPnt() As Double, _
                                  ByRef ePnt() As Double, ByRef cPnt() As Double, ByRef isOut As Boolean, _
                                  ByVal swDispDim As DisplayDimension) As Boolean

        Dim swDispData As DisplayData = Nothing
        Dim numArcs As Long
        Dim numLines As Long

        Dim swArc As Object = Nothing
        Dim SLine As Object = Nothing

        Dim pnt As Point3

        'The dimension starts from this point
        Dim p1() As Double = New Double(3) {}
        Dim p2() As Double = New Double(3) {}
        Dim p3() As Double = New Double(3) {}
        Dim p4() As Double = New Double(3) {}
        Dim cnt() As Double = New Double(3) {}

        Dim aVec1() As Double = New Double(2) {}
        Dim aVec2() As Double = New Double(2) {}

        Dim isStartFirst As Boolean
        '---Init vars
        sPnt(0) = 0
        sPnt(1) = 0
        sPnt(2) = 0
        ePnt(0) = 0
        ePnt(1) = 0
        ePnt(2) = 0
        cPnt(0) = 0
        cPnt(1) = 0
        cPnt(2) = 0

        ' The outputs are zeroed above, so either False return leaves sPnt, ePnt and cPnt at the
        ' origin.
        swDispData = swDispDim.GetDisplayData()
        If IsNothing(swDispData) Then Return False

        numArcs = swDispData.GetArcCount()
        If numArcs < 1 Then Return False

        ' An arc-length dimension with more than one arc takes its geometry from the second arc;
        ' every other case uses the first.
        If swDispDim.Type2 = swDimensionType_e.swArcLengthDimension And numArcs > 1 Then
            swArc = swDispData.GetArcAtIndex2(1)
        Else
            swArc = swDispData.GetArcAtIndex2(0)
        End If

        ' GetPoints reads a point from the arc data at offsets 4, 7 and 10. The point at offset 10
        ' becomes cPnt, and every later direction vector is measured from it.
        pnt = GetPoints(swArc, 4)

        p1(0) = pnt.x
        p1(1) = pnt.y
        p1(2) = pnt.z
        ' p3 keeps the arc's first point because the first display line overwrites p1. The
        ' single-line case below may need to restore it.
        p3(0) = p1(0)
        p3(1) = p1(1)
        p3(2) = p1(2)

        pnt = GetPoints(swArc, 7)

        p2(0) = pnt.x
        p2(1) = pnt.y
        p2(2) = pnt.z
        pnt = GetPoints(swArc, 10)

        cPnt(0) = pnt.x
        cPnt(1) = pnt.y
        cPnt(2) = pnt.z

        ' Element 16 of the arc data is read as a flag that decides at the end whether p1 or p2 is
        ' the start point.
        isStartFirst = swArc(16)

        ' Only x and y go into aVec1, so the later direction test ignores z.
        aVec1(0) = p1(0) - cPnt(0)
        aVec1(1) = p1(1) - cPnt(1)

        isOut = False
        If numArcs > 1 Then isOut = True

        numLines = swDispData.GetLineCount()
        ' At most two lines are read. The first line replaces the start point p1 and the second
        ' replaces the end point p2.
        If numLines > 2 Then
            numLines = 2
        End If

        For i = 0 To numLines - 1
            SLine = swDispData.GetLineAtIndex3(CType(i, Integer))

            ' A missing line ends the loop and keeps the points gathered so far. With no lines at
            ' all, the result is the arc's own two points.
            If IsNothing(SLine) Then Exit For

            If i = 0 Then
                pnt = GetPoints(SLine, 4)
                p1(0) = pnt.x
                p1(1) = pnt.y
                p1(2) = pnt.z

                pnt = GetPoints(SLine, 7)
                p4(0) = pnt.x
                p4(1) = pnt.y
                p4(2) = pnt.z
                ' The line's two points are passed to ModDimPnt with the centre. p1 is then used
                ' for the direction test and as an output.
                ModDimPnt(p1, p4, cPnt)

            Else
                pnt = GetPoints(SLine, 4)
                p2(0) = pnt.x
                p2(1) = pnt.y
                p2(2) = pnt.z
                pnt = GetPoints(SLine, 7)
                cnt(0) = pnt.x
                cnt(1) = pnt.y
                cnt(2) = pnt.z
                ModDimPnt(p2, cnt, cPnt)
            End If

            ' With only one line, its point is compared against the arc's first point as seen from
            ' cPnt. If IsSameAng2 returns 0, the line point becomes the end p2 and the start goes
            ' back to the saved arc point p3.
            If numLines = 1 Then
                aVec2(0) = p1(0) - cPnt(0)
                aVec2(1) = p1(1) - cPnt(1)
                If IsSameAng2(aVec1, aVec2) = 0 Then
                    p2(0) = p1(0)
                    p2(1) = p1(1)
                    p2(2) = p1(2)
                    p1(0) = p3(0)
                    p1(1) = p3(1)
                    p1(2) = p3(2)

                End If
            End If

            SLine = Nothing

        Next i

        ' A True flag gives start = p1 and end = p2. A False flag swaps the two, so the caller
        ' always receives them in the arc's order.
        If isStartFirst Then
            sPnt(0) = p1(0)
            sPnt(1) = p1(1)
            sPnt(2) = p1(2)
            ePnt(0) = p2(0)
            ePnt(1) = p2(1)
            ePnt(2) = p2(2)
        Else
            sPnt(0) = p2(0)
            sPnt(1) = p2(1)
            sPnt(2) = p2(2)
            ePnt(0) = p1(0)
            ePnt(1) = p1(1)
            ePnt(2) = p1(2)
        End If

        swArc = Nothing
        swDispData = Nothing
        pnt = Nothing
        SLine = Nothing
        Return True
    End Function




    ''' <summary>
    ''' Builds and applies the display string for entity entIndex. Nothing is written unless the
    ''' display dimension has display data, a Dimension and a tolerance object. dimPrec is used both
    ''' as the fallback tolerance precision and as the precision stored on the entity.
    ''' </summary>
    Public Sub ReplaceDText(ByVal swDispDim As DisplayDimension, ByVal entIndex As Integer, _
                           ByVal txtPnt() As Double, ByVal dimPrec As Long, _
                           ByVal viewSR As Double, ByVal baseSR As Double)

        Dim swDispData As DisplayData = Nothing
        Dim swDim As Dimension = Nothing
        Dim swDimTol As DimensionTolerance = Nothing


        Dim SURL As String
        Dim EURL As String

        Dim SUDL As String
        Dim EUDL As String

        Dim SDDL As String
        Dim EDDL As String

        Dim dimStr As String
        Dim EDDD As String

        Dim preStr As String
        Dim postStr As String

        Dim degStr As String

        Dim numDimText As Long

        Dim preUTol As String
        Dim preLTol As String

        Dim maxVal As Double   ' maximum variable value 
        Dim minVal As Double     ' minimum variable value

        Dim dimValue As Double
        Dim tolStr As String

        Dim prePrec As Long
        Dim postPrec As Long

        Dim postUTol As String
        Dim postLTol As String

        Dim HolF As String
        Dim ShafF As String

        Dim entTxtPositions As Object = Nothing
        Dim objParam(2) As Double

        Dim objAtt As Object = Nothing

        Dim propNum As Long

        Dim dimLink As Short
        Dim dimTxtOri As Short

        Dim dimScale As Double

        ' A negative entIndex means there is no target entity, so the call does nothing.
        If entIndex < 0 Then Return

        ' Each token is ChrW(28) followed by a letter. dimStr starts as its own token, and the
        ' steps below splice tolerance and fit text around it using the other tokens.
        SURL = ChrW(28) & "u"
        EURL = ChrW(28) & "d"
        SUDL = ChrW(28) & "l"
        EUDL = ChrW(28) & "a"
        SDDL = ChrW(28) & "o"
        EDDL = ChrW(28) & "e"
        dimStr = ChrW(28) & "v"
        EDDD = ChrW(28) & "c"

        ' The entity scale is the view ratio over the base ratio. For example, viewSR 0.5 with
        ' baseSR 1 gives 0.5.
        dimScale = viewSR / baseSR

        swDispData = swDispDim.GetDisplayData()
        If IsNothing(swDispData) Then Return

        swDispDim.GetText(0)
        ' Only the prefix (index 1) and suffix (index 2) texts are kept for the string.
        preStr = swDispDim.GetText(1)
        postStr = swDispDim.GetText(2)
        swDispDim.GetText(3)
        swDispDim.GetText(4)

        If swDispDim.IsLinked Then
            swDispDim.GetLinkedText()
        End If

        numDimText = swDispData.GetTextCount()


        degStr = ""

        ' degStr stays empty for non-angular types, and it is also the test used below for
        ' converting tolerances to degrees.
        If swDispDim.Type2 = swDimensionType_e.swAngularDimension Then
            degStr = "°"
        End If

        swDim = swDispDim.GetDimension2(0)
        If Not IsNothing(swDim) Then
            dimValue = swDim.GetValue3(CType(swInConfigurationOpts_e.swThisConfiguration, Integer), "")(0)

            ' Abs keeps both digit counts non-negative. A tolerance precision of -2 is the
            ' document's for this dimension type, where -3 follows the value's precision.
            prePrec = Math.Abs(swDispDim.GetPrimaryPrecision2())
            If swDispDim.GetPrimaryTolPrecision2() = -2 Then
                postPrec = GetDimPrecValue(swDispDim.Type2, 2)
                ' A -3 from GetDimPrecValue is replaced by the caller's dimPrec.
                If postPrec = -3 Then postPrec = dimPrec
            Else
                postPrec = Math.Abs(swDispDim.GetPrimaryTolPrecision2())
            End If
            swDimTol = swDim.Tolerance
            tolStr = ""

            If Not IsNothing(swDimTol) Then
                swDimTol.GetMaxValue2(maxVal)
                swDimTol.GetMinValue2(minVal)
                ' Tolerance values are scaled by 1000. For example, 0.0001 becomes 0.1.
                maxVal = maxVal * 1000
                minVal = minVal * 1000

                If degStr.Length > 0 Then
                    ' For angular dimensions the raw values are read again and converted from
                    ' radians to degrees, replacing the scaled ones. For example, 0.0174533
                    ' becomes about 1.0.
                    swDimTol.GetMaxValue2(maxVal)
                    swDimTol.GetMinValue2(minVal)
                    maxVal = maxVal * 180 / Math.PI
                    minVal = minVal * 180 / Math.PI
                End If

                preUTol = ""
                postLTol = ""

                ' Both limits are formatted with the tolerance precision postPrec. The resulting
                ' strings and their companions preUTol and postLTol feed the stacked tolerance
                ' text built below.
                preLTol = GetTolStr(maxVal, postPrec, preUTol)
                postUTol = GetTolStr(minVal, postPrec, postLTol)


                Select Case swDimTol.Type

                    Case swTolType_e.swTolBASIC
                        'Put the basic dimension into the block
                        dimStr = EUDL & dimStr

                    Case swTolType_e.swTolBILAT
                        tolStr = SURL & preUTol & SUDL & EURL & postLTol & EDDD

                    Case swTolType_e.swTolLIMIT
                        ' Limit tolerances replace the value token entirely with two stacked
                        ' absolute limits. For example, dimValue 10 with maxVal 0.1 and minVal
                        ' -0.1 gives strings for 10.1 and 9.9.
                        preLTol = GetTolStr(dimValue + maxVal, postPrec, preUTol)
                        postUTol = GetTolStr(dimValue + minVal, postPrec, postLTol)
                        dimStr = SURL & preLTol & SUDL & EURL & postUTol & EDDD

                    Case swTolType_e.swTolSYMMETRIC
                        ' A symmetric tolerance shows only the formatted upper value after the ±
                        ' sign.
                        tolStr = "±" + preLTol

                    Case swTolType_e.swTolMIN
                        dimStr = dimStr & " min."

                    Case swTolType_e.swTolMAX
                        dimStr = dimStr & " max."

                    Case swTolType_e.swTolFIT

                        HolF = swDimTol.GetHoleFitValue()
                        ShafF = swDimTol.GetShaftFitValue()


                        ' Styles 1 and 2 stack hole over shaft. Style 2 first blanks the SDDL and
                        ' EDDL tokens, so the hole value is written without them.
                        If swDimTol.FitDisplayStyle = 1 Or swDimTol.FitDisplayStyle = 2 Then

                            If swDimTol.FitDisplayStyle = 2 Then

                                'Get rid the box display 
                                SDDL = ""
                                EDDL = ""
                            End If

                            If HolF.Length > 0 And ShafF.Length > 0 Then
                                dimStr = dimStr & SURL & SDDL & HolF & EDDL & SUDL & EURL & ShafF & EDDD

                            ElseIf HolF.Length > 0 Then
                                dimStr = dimStr & SURL & HolF & EDDD
                            ElseIf ShafF.Length > 0 Then
                                dimStr = dimStr & EURL & ShafF & EDDD
                            End If

                        Else

                            ' Any other style writes the fits inline as hole/shaft. If both are
                            ' empty, only the EURL and EDDD tokens are appended.
                            If HolF.Length > 0 And ShafF.Length > 0 Then
                                dimStr = dimStr & EURL & HolF & "/" & ShafF & EDDD

                            ElseIf HolF.Length > 0 Then
                                dimStr = dimStr & EURL & HolF & EDDD

                            Else
                                dimStr = dimStr & EURL & ShafF & EDDD
                            End If
                        End If


                    ' With both fits present, only the fit text is shown. With one fit or none,
                    ' the stacked plus/minus tolerance is added in tolStr as well.
                    Case swTolType_e.swTolFITWITHTOL
                        HolF = swDimTol.GetHoleFitValue()
                        ShafF = swDimTol.GetShaftFitValue()

                        If HolF.Length > 0 And ShafF.Length > 0 Then
                            If swDimTol.FitDisplayStyle = 1 Then
                                dimStr = dimStr & SURL & SDDL & HolF & EDDL & SUDL & EURL & ShafF & EDDD
                            ElseIf swDimTol.FitDisplayStyle = 2 Then
                                dimStr = dimStr & SURL & HolF & SUDL & EURL & ShafF & EDDD
                            Else
                                dimStr = dimStr & EURL & HolF & "/" & ShafF & EDDD
                            End If
                        ElseIf HolF.Length > 0 Then
                            If swDimTol.FitDisplayStyle = 1 Or swDimTol.FitDisplayStyle = 2 Then
                                dimStr = dimStr & SURL & HolF & EDDD
                                tolStr = SURL & preUTol & SUDL & EURL & postLTol & EDDD
                            Else
                                dimStr = dimStr & HolF
                                tolStr = SURL & preUTol & SUDL & EURL & postLTol & EDDD
                            End If
                        ElseIf ShafF.Length > 0 Then
                            dimStr = dimStr & EURL & ShafF & EDDD
                            tolStr = SURL & preUTol & SUDL & EURL & postLTol & EDDD

                        Else
                            tolStr = SURL & preUTol & SUDL & EURL & postLTol & EDDD
                        End If


                    Case swTolType_e.swTolFITTOLONLY
                        dimStr = dimStr & SURL & preUTol & SUDL & EURL & postLTol & EDDD

                    ' These types leave the value token unchanged and add no tolerance text.
                    Case swTolType_e.swTolNONE

                    Case swTolType_e.swTolBLOCK

                    Case swTolType_e.swTolGENERAL

                End Select

                ' Tolerance text follows the value and degree sign. For an angular bilateral
                ' tolerance this gives value, then °, then the stack.
                If tolStr.Length > 0 Then

                    If swDimTol.ShowParenthesis Then
                        tolStr = "(" + tolStr + ")"
                    End If

                    dimStr = dimStr & degStr & tolStr
                End If

                ' The prefix is added after the tolerance, so it leads the whole string. The
                ' suffix is added last, after the tolerance.
                If preStr.Length > 0 Then
                    preStr = ConvSymText(preStr)
                    dimStr = preStr & dimStr

                End If


                If postStr.Length > 0 Then
                    postStr = ConvSymText(postStr)
                    dimStr = dimStr & postStr
                End If


                ' The display-level parentheses wrap everything, including the prefix and suffix.
                If swDispDim.ShowParenthesis Then
                    dimStr = "(" + dimStr + ")"
                End If

                ' Only linear and angular dimensions get a text position. The first text position
                ' is scaled by 1000 and sent with mode 3 when the text is offset, or mode 2 when
                ' it is not.
                If swDispDim.Type2 = swDimensionType_e.swLinearDimension Or swDispDim.Type2 = swDimensionType_e.swAngularDimension Then
                    Dim shiftText As Boolean = swDispDim.OffsetText

                    If shiftText And numDimText > 0 Then
                        entTxtPositions = swDispData.GetTextPositionAtIndex(0)
                        objParam(0) = entTxtPositions(0) * 1000
                        objParam(1) = entTxtPositions(1) * 1000
                        Utility.pDBObj.CmdChxDimTxPosAt(entIndex, 3, 1, objParam, 1)

                        entTxtPositions = Nothing
                    End If

                    If Not shiftText Then
                        entTxtPositions = swDispData.GetTextPositionAtIndex(0)
                        objParam(0) = entTxtPositions(0) * 1000
                        objParam(1) = entTxtPositions(1) * 1000
                        Utility.pDBObj.CmdChxDimTxPosAt(entIndex, 2, 1, objParam, 1)

                        entTxtPositions = Nothing
                    End If

                End If

                ' CmdSChxDimStr takes no entity index, so the string is applied while entIndex is
                ' selected, and the entity is deselected afterwards.
                Utility.pDBObj.SelOnEnt(entIndex)
                Utility.pDBObj.CmdSChxDimStr(dimStr)


                Utility.pDBObj.SelOffEnt(entIndex)

                ' Setting 15 chooses the text orientation: 0 keeps the entity's current
                ' orientation, 1 forces 0, and any other value forces 1. The precision is always
                ' set to dimPrec.
                propNum = Libraries.GetSWIntVal(15)


                objAtt = Utility.pDBObj.GetEntObjAt(entIndex)


                objAtt.GetDimEtc(dimLink, dimTxtOri)

                If propNum = 0 Then
                    objAtt.SetDimEtc(dimPrec, dimTxtOri)

                ElseIf propNum = 1 Then
                    objAtt.SetDimEtc(dimPrec, 0)

                Else
                    objAtt.SetDimEtc(dimPrec, 1)

                End If


                ' The view-to-base ratio computed at the start becomes the entity's dimension
                ' scale.
                objAtt.SetDimScale(dimScale)
                dimStr = ""
                swDimTol = Nothing
            End If

            swDim = Nothing
        End If

        SURL = Nothing
        EURL = Nothing
        SUDL = Nothing
        EUDL = Nothing
        SDDL = Nothing
        EDDL = Nothing
        dimStr = Nothing
        EDDD = Nothing
        preStr = Nothing
        postStr = Nothing
        HolF = Nothing
        ShafF = Nothing
        tolStr = Nothing
        preLTol = Nothing
        preUTol = Nothing
        postUTol = Nothing
        postLTol = Nothing
        degStr = Nothing
        swDispData = Nothing

    End Sub

End Module
