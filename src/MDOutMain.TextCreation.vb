' Converts SolidWorks note annotations into text and leader entities in the output database held
' by pDBObj. PutLText picks the output form from the note's leader count and style: a combined
' leader-text entity, separate leaders followed by text, or text alone. CreateAnnoText walks the
' note's text lines and turns each position from sheet metres into millimetres divided by the view
' scale. It hands each line to CreateText, which sets the shared font, justification and character
' defaults on pDBObj before placing the string. Each call therefore overwrites the defaults left
' by the previous one.
Imports System
Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdocumentmgr
Imports VB = Microsoft.VisualBasic

Partial Module MDOutMain
    ''' <summary>
    ''' Places one string at tCp and returns pDBObj.putText's result, or -1 when symbol replacement
    ''' leaves nothing to draw; swAnn may be Nothing, which skips the leader wrapping and attribute
    ''' step.
    ''' </summary>
    Function CreateText(ByVal swAnn As SolidWorks.Interop.sldworks.Annotation, ByVal swTextFormat As SolidWorks.Interop.sldworks.TextFormat, ByVal sText As String, ByVal tCp() As Double, ByVal tJust As Integer, ByVal viewScaleRatio As Double, ByVal blkObj As Object) As Long
        Dim tChrH As Double
        Dim tChrW As Double
        Dim tSpacing As Double
        Dim tChrSpacing As Double
        Dim tAng As Double
        Dim tDatas(4) As Double
        Dim tTFont As String
        Dim lLeader As Long
        Dim lLeaderStyle As Long

        ' Text format sizes come in metres and are scaled by 1000 to millimetres; width is height
        ' times the width factor, so 0.0035 m with factor 0.8 gives 3.5 by 2.8.
        tChrH = swTextFormat.CharHeight * 1000
        tSpacing = swTextFormat.LineSpacing * 1000
        tChrW = tChrH * swTextFormat.WidthFactor
        tDatas(0) = tCp(0)
        tDatas(1) = tCp(1)
        tDatas(2) = tChrH
        tDatas(3) = tChrW
        tTFont = swTextFormat.TypeFaceName
        ' The note's own typeface is used only when useFont is 1; any other value falls back to
        ' the fixed "mdrafwin" font.
        If useFont = 1 Then
            pDBObj.SetDefTFont(tTFont)
        Else
            pDBObj.SetDefTFont("mdrafwin")
        End If

        ' tDatas carries the insertion point and character size so ReplaceSymbolText can place
        ' symbol entities beside the text; an empty result ends the call before any defaults are
        ' changed.
        sText = ReplaceSymbolText(sText, tDatas, tJust, viewScaleRatio, blkObj)

        If sText = "" Then
            CreateText = -1
            Exit Function
        End If

        If Not IsNothing(swAnn) Then
            lLeader = swAnn.GetLeaderCount
            lLeaderStyle = swAnn.GetLeaderStyle
            ' Only smart-style leaders get the control-character prefix and suffix; bent and other
            ' styles keep the plain string.
            If lLeader > 0 And lLeaderStyle = swLeaderStyle_e.swLS_SMART Then
                sText = Chr(28) & "o" & sText & Chr(28) & "c"
            End If
        End If

        ' Extra gap is width times (factor minus one): width 3.5 with factor 1.2 gives 0.7, while
        ' any factor below 1 would be negative and is clamped to 0.
        tChrSpacing = (tChrW * (swTextFormat.CharSpacingFactor)) - tChrW

        If tChrSpacing < 0 Then
            tChrSpacing = 0
        End If

        ' The oblique angle is stored as its complement, so an upright face with ObliqueAngle 0 is
        ' passed on as 90.
        tAng = (90 - swTextFormat.ObliqueAngle)

        Call pDBObj.SetDefJust(tJust)
        pDBObj.SetDefTCspec(tChrH, tChrW, tSpacing, tChrSpacing, tAng)
        If Not IsNothing(swAnn) Then
            Call PutAnnotDbAttr(swAnn)
        End If
        CreateText = pDBObj.putText(tCp, sText)
    End Function

    ''' <summary>
    ''' Emits every non-empty text line of the note through CreateText and returns the result of the
    ''' last index only, so an empty final line yields -1 and a note with no lines yields 0.
    ''' </summary>
    Function CreateAnnoText(ByVal swNote As SolidWorks.Interop.sldworks.Note, ByVal viewScaleRatio As Double, _
                            ByVal blkObj As Object) As Long
        Dim swAnn As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swTextFormat As SolidWorks.Interop.sldworks.TextFormat = Nothing
        Dim tcP = Nothing
        Dim tSP = Nothing
        Dim ta(2) As Double
        Dim m_T As String
        Dim tJust As Long
        Dim tInt As Integer
        Dim tRota As Double
        Dim i As Integer
        Dim lAnnoCount As Integer
        Dim lText As Long
        Dim lAng As Double

        swAnn = swNote.GetAnnotation
        swTextFormat = swAnn.GetTextFormat(0)
        lAnnoCount = swNote.GetTextCount
        tcP = swNote.GetTextPoint2
        tJust = swNote.GetTextJustification
        ' Note text indices are 1-based, so the loop runs from 1 to the count inclusive.
        For i = 1 To lAnnoCount
            m_T = swNote.GetTextAtIndex(i)
            lText = -1
            If m_T.Length > 0 Then
                tSP = swNote.GetTextPositionAtIndex(i)
                ' Sheet metres become millimetres at view scale: a position of 0.05 with
                ' viewScaleRatio 0.5 gives 100.
                ta(0) = tSP(0) * 1000 / viewScaleRatio
                ta(1) = tSP(1) * 1000 / viewScaleRatio
                tJust = swNote.GetTextJustificationAtIndex(i)
                ' Justification is mapped to the codes 9, 6 and 3, but those codes survive only
                ' for the "tempmdout" line; every other line is forced to code 1 below.
                If tJust = swTextJustification_e.swTextJustificationRight Then
                    tInt = 9
                ElseIf tJust = swTextJustification_e.swTextJustificationCenter Then
                    tInt = 6
                Else
                    tInt = 3
                End If
                ' The "tempmdout" placeholder is replaced by drawTitleName and anchored at the
                ' note's overall text point instead of its own line position.
                If m_T = "tempmdout" Then
                    m_T = drawTitleName
                    ta(0) = tcP(0) * 1000 / viewScaleRatio
                    ta(1) = tcP(1) * 1000 / viewScaleRatio
                Else
                    tInt = 1
                End If

                ' The current default rotation is saved and restored after CreateText, so the
                ' note's angle applies only to this line and not to later entities.
                tRota = pDBObj.GetDefSTRota()
                ' Note angles are in radians; the database rotation expects degrees, so 0.5236
                ' becomes 30.
                lAng = swNote.Angle * 180 / PI

                Call pDBObj.SetDefSTRota(lAng)
                ' When a two-line note starts with this exact literal, the second line is appended
                ' and i is advanced, so the loop ends without emitting that second line again.
                If m_T = "断面図 " And lAnnoCount = 2 And i = 1 Then
                    i = i + 1
                    m_T = m_T & swNote.GetTextAtIndex(i)
                End If

                lText = CreateText(swAnn, swTextFormat, m_T, ta, tInt, viewScaleRatio, blkObj)
                Call pDBObj.SetDefSTRota(tRota)
                tSP = Nothing
            End If
        Next
        tSP = Nothing
        swTextFormat = Nothing
        swAnn = Nothing
        CreateAnnoText = lText
    End Function


    ''' <summary>
    ''' Writes a note with leaders; notes with no leaders produce nothing here.
    ''' </summary>
    Sub PutLText(ByVal swNote As SolidWorks.Interop.sldworks.Note, ByVal viewScaleRatio As Double, _
                 ByVal blkObj As Object)
        Dim swAnn As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim mText As String
        Dim lLeaderCount As Long
        Dim lLeaderStyle As Long
        Dim lMultiJogLeaderCount As Long
        Dim i As Integer
        Dim m_Tp = Nothing
        Dim jTp() As Double
        Dim tTa() As Double
        Dim tTb() As Double
        Dim ta(2) As Double
        Dim tJust As Long
        Dim tInt As Integer
        Dim tChrH As Double
        Dim tChrW As Double
        Dim tSpacing As Double
        Dim tDatas(4) As Double
        Dim tTFont As String
        Dim swTextFormat As SolidWorks.Interop.sldworks.TextFormat = Nothing
        Dim swLeader = Nothing
        Dim lAng As Double

        ReDim tTa(2)
        ReDim tTb(2)
        ReDim jTp(2)

        swAnn = swNote.GetAnnotation
        mText = swNote.GetText
        lLeaderCount = swAnn.GetLeaderCount
        lLeaderStyle = swAnn.GetLeaderStyle
        lMultiJogLeaderCount = swAnn.GetMultiJogLeaderCount


        If lLeaderCount > 0 Then
            ' Multi-jog leaders are not drawn here; only the text is emitted.
            If lMultiJogLeaderCount > 0 Then
                CreateAnnoText(swNote, viewScaleRatio, blkObj)
            ElseIf lLeaderStyle = swLeaderStyle_e.swBENT Or lLeaderStyle = swLeaderStyle_e.swLS_SMART Then
                Call PutAnnotDbAttr(swAnn)
                If mText.Length > 0 Then
                    m_Tp = swNote.GetTextPoint2
                    ta(0) = m_Tp(0) * 1000 / viewScaleRatio
                    ta(1) = m_Tp(1) * 1000 / viewScaleRatio
                    tJust = swNote.GetTextJustification
                    If tJust = swTextJustification_e.swTextJustificationRight Then
                        tInt = 9
                    ElseIf tJust = swTextJustification_e.swTextJustificationCenter Then
                        tInt = 6
                    Else
                        tInt = 3
                    End If
                    ' Only the first text format is read, so mixed formatting within the note
                    ' collapses to the first run's size and typeface.
                    swTextFormat = swAnn.GetTextFormat(0)

                    tChrH = swTextFormat.CharHeight * 1000
                    tSpacing = swTextFormat.LineSpacing
                    tChrW = tChrH * swTextFormat.WidthFactor
                    tDatas(0) = ta(0)
                    tDatas(1) = ta(1)
                    tDatas(2) = tChrH
                    tDatas(3) = tChrW
                    tTFont = swTextFormat.TypeFaceName
                    If useFont = 1 Then
                        pDBObj.SetDefTFont(tTFont)
                    Else
                        pDBObj.SetDefTFont("mdrafwin")
                    End If
                    mText = ReplaceSymbolText(mText, tDatas, tInt, viewScaleRatio, blkObj)
                    m_Tp = Nothing
                End If

                ' Leader index 0 is special-cased by style; every later leader is drawn alone
                ' through PutAnnoLeader.
                For i = 0 To lLeaderCount - 1
                    swLeader = swNote.GetLeaderAtIndex(i)
                    If i = 0 Then
                        If lLeaderStyle = swLeaderStyle_e.swBENT Then
                            ' Each leader array holds consecutive x, y, z triples; only x and y of
                            ' the first three points are read, at offsets 0, 3 and 6.
                            jTp(0) = swLeader(0) * 1000 / viewScaleRatio
                            jTp(1) = swLeader(1) * 1000 / viewScaleRatio
                            tTa(0) = swLeader(3) * 1000 / viewScaleRatio
                            tTa(1) = swLeader(4) * 1000 / viewScaleRatio
                            tTb(0) = swLeader(6) * 1000 / viewScaleRatio
                            tTb(1) = swLeader(7) * 1000 / viewScaleRatio
                            swTextFormat = swAnn.GetTextFormat(0)
                            tTFont = swTextFormat.TypeFaceName
                            If useFont = 1 Then
                                pDBObj.SetDefPFont(tTFont)
                            Else
                                pDBObj.SetDefPFont("mdrafwin")
                            End If
                            ' A bent first leader becomes one combined leader-text entity, with
                            ' the line font chosen by the same useFont rule as the text.
                            pDBObj.putLtex(tTb, tTa, jTp, mText)
                        Else
                            ' A smart first leader is drawn as a separate leader, followed by the
                            ' note's text through CreateAnnoText, which re-reads each line from
                            ' the note.
                            tTa(0) = swLeader(0) * 1000 / viewScaleRatio
                            tTa(1) = swLeader(1) * 1000 / viewScaleRatio
                            tTb(0) = swLeader(3) * 1000 / viewScaleRatio
                            tTb(1) = swLeader(4) * 1000 / viewScaleRatio
                            lAng = swNote.Angle
                            jTp(0) = (Cos(lAng) * mText.Length * tChrW) + tTa(0)
                            jTp(1) = (Sin(lAng) * mText.Length * tChrW) + tTa(1)
                            PutAnnoLeader(swLeader, lLeaderStyle, swAnn, viewScaleRatio)
                            CreateAnnoText(swNote, viewScaleRatio, blkObj)
                        End If
                    Else
                        PutAnnoLeader(swLeader, lLeaderStyle, swAnn, viewScaleRatio)
                    End If
                    swLeader = Nothing
                Next i
            Else
                ' Any other style draws all leaders first and then the text once after the loop.
                For i = 0 To lLeaderCount - 1
                    swLeader = swNote.GetLeaderAtIndex(i)
                    PutAnnoLeader(swLeader, lLeaderStyle, swAnn, viewScaleRatio)
                    swLeader = Nothing
                Next i
                CreateAnnoText(swNote, viewScaleRatio, blkObj)
            End If
        End If
        Erase ta
        ta = Nothing
        swAnn = Nothing
        m_Tp = Nothing
        swLeader = Nothing
        swTextFormat = Nothing
    End Sub

End Module
