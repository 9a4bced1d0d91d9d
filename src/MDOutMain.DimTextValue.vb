' Rebuilds the text of one SolidWorks display dimension in the target drawing entity at entIndex,
' which is reached through pDBObj. It walks the dimension's display-data text items and turns
' diameter, radius, plus/minus and upper/lower tolerance parts into a single string with control
' sequences that start with character code 28. The user's prefix and suffix text, parentheses and
' the arc-length marker are then added. Next it moves the text position for linear and angular
' dimensions and writes the string to the selected entity. Last it sets precision and the
' view-to-base scale on the entity object.
Imports System.Runtime.InteropServices
Imports MD3DOutMAddIn.Utility
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Module MDOutMain


    Public Sub ReplaceDimTextVal(ByVal entIndex As Integer, ByVal chNum As Integer, ByVal txtPnt() As Double, ByVal isDual As Boolean,
                                    ByVal dimPrec As Long, ByVal dimVal As Double, ByVal viewSR As Double, ByVal baseSR As Double, ByVal swDispDim As DisplayDimension)

        Dim swDispData As DisplayData = Nothing
        Dim strUpperStr As String
        Dim strLowerStr As String
        Dim strLeftStr As String
        Dim strMidStr As String
        Dim strCenterStr As String
        Dim strMainTextStr As String = Nothing
        Dim insLineScale As Double
        Dim paperScale As Double
        Dim textVal1Str As String
        Dim textVal2Str As String
        Dim dimValStr As String
        Dim textCount As Long
        Dim prefixCount As Long
        Dim plusMinusFlg As Long
        Dim dispTextStr As String
        Dim offsetFlg As Boolean
        Dim posObj As Object = Nothing
        Dim dispTextPnt(2) As Double
        Dim valNum As Long
        Dim obj As Object = Nothing
        Dim insIndex As Long
        Dim fontScale As Short = Nothing
        Dim decDigit As Short = Nothing
        Dim precDigit As Long

        ' A negative index means there is no target entity, so nothing is read or written.
        If entIndex < 0 Then
            Exit Sub
        End If

        strUpperStr = ChrW(28) & "u"
        strLowerStr = ChrW(28) & "d"
        strLeftStr = ChrW(28) & "l"
        strMidStr = ChrW(28) & "v"
        strCenterStr = ChrW(28) & "c"

        strMainTextStr = ChrW(28) & "k"

        insLineScale = baseSR
        ' The paper scale is the view scale relative to the base scale; for example viewSR 2 and
        ' baseSR 1 give 2, while viewSR 1 and baseSR 2 give 0.5.
        paperScale = viewSR / baseSR

        textVal1Str = ""
        textVal2Str = ""
        dimValStr = ""

        swDispData = swDispDim.GetDisplayData()

        If IsNothing(swDispData) Then
            GoTo TRAP_ERR
        End If

        textCount = swDispData.GetTextCount()

        prefixCount = 0
        plusMinusFlg = 0

        If textCount > 0 Then
            ' A diameter or radius item restarts the string with its symbol and the value marker,
            ' and the text item after it is skipped.
            For insIndex = 0 To textCount - 1
                dispTextStr = swDispData.GetTextAtIndex(insIndex)

                If dispTextStr <> "(" AndAlso dispTextStr <> ")" Then

                    If dispTextStr = "<MOD-DIAM>" Then
                        dimValStr = "φ" & strMidStr
                        insIndex = insIndex + 1
                    End If

                    If dispTextStr = "R" Then
                        dimValStr = "R" & strMidStr
                        insIndex = insIndex + 1
                    End If


                    ' This check comes before the ± and +/- checks, so the item that sets
                    ' prefixCount is not appended; only the next item is, followed by the center
                    ' marker.
                    If prefixCount = 1 Then
                        dimValStr = dimValStr & dispTextStr & strCenterStr
                        prefixCount = 0
                    End If

                    If dispTextStr = "<MOD-PM>" Then
                        dimValStr = dimValStr & "±"
                        prefixCount = 1
                    End If


                    ' For the items "+", "0.1", "-", "0.05", the "+" gets the upper marker and
                    ' sets the flag. The "-" then sees the flag, so it gets the left marker plus
                    ' the lower marker and clears the flag.
                    If dispTextStr = "+" Then
                        If plusMinusFlg = 1 Then
                            dimValStr = dimValStr & strLeftStr & strUpperStr & "+"
                            plusMinusFlg = 0
                        Else
                            dimValStr = dimValStr & strUpperStr & "+"
                            plusMinusFlg = 1
                        End If
                        prefixCount = 1
                    End If

                    If dispTextStr = "-" Then
                        If plusMinusFlg = 1 Then
                            dimValStr = dimValStr & strLeftStr & strLowerStr & "-"
                            plusMinusFlg = 0
                        Else
                            dimValStr = dimValStr & strLowerStr & "-"
                            plusMinusFlg = 1
                        End If
                        prefixCount = 1
                    End If

                End If

            Next insIndex
        End If

        textVal1Str = swDispDim.GetText(1)
        textVal2Str = swDispDim.GetText(2)


        If chNum = 2 Then chNum = 0

        precDigit = Math.Abs(swDispDim.GetPrimaryPrecision2)
        precDigit = Math.Abs(swDispDim.GetPrimaryTolPrecision2)


        ' The text before and after the value goes around the value code of the dimension string.
        If textVal1Str.Length > 0 Then
            textVal1Str = ConvSymText(textVal1Str)
            ' Replace acts on every occurrence of the value marker. Prefix text goes before each
            ' marker and suffix text goes after it.
            dimValStr = dimValStr.Replace(strMidStr, textVal1Str & strMidStr)
        End If

        If textVal2Str.Length > 0 Then
            textVal2Str = ConvSymText(textVal2Str)
            dimValStr = dimValStr.Replace(strMidStr, strMidStr & textVal2Str)
        End If

        If swDispDim.ShowParenthesis Then
            dimValStr = "(" & dimValStr & ")"
        End If

        If swDispDim.Type2 = swDimensionType_e.swArcLengthDimension Then
            dimValStr = strMainTextStr & dimValStr
        End If


        If (swDispDim.Type2 = swDimensionType_e.swLinearDimension) _
            Or (swDispDim.Type2 = swDimensionType_e.swAngularDimension) Then
            offsetFlg = swDispDim.OffsetText
            ' Offset text takes its position from the first display-data item. SolidWorks gives
            ' this in meters, so 0.05 with a base scale of 2 becomes 25.
            If offsetFlg And textCount > 0 Then

                posObj = swDispData.GetTextPositionAtIndex(0)
                dispTextPnt(0) = posObj(0) * 1000 / insLineScale
                dispTextPnt(1) = posObj(1) * 1000 / insLineScale

                pDBObj.CmdChxDimTxPosAt(entIndex, 3, 1, dispTextPnt, 1)


                posObj = Nothing
            End If
            If Not offsetFlg Then
                pDBObj.CmdChxDimTxPosAt(entIndex, 1L, 1, txtPnt, 1)
            End If
        End If


        ' The entity is selected only around the string change, so the change applies just to this
        ' entity.
        If dimValStr.Length > 0 Then

            pDBObj.SelOnEnt(entIndex)
            pDBObj.CmdSChxDimStr(dimValStr)


            pDBObj.SelOffEnt(entIndex)

        End If

        valNum = GetSWIntVal(15)

        obj = pDBObj.GetEntObjAt(entIndex)

        obj.GetDimEtc(fontScale, decDigit)


        ' A setting of 0 keeps the entity's current second value, 1 forces it to 0, and any other
        ' value forces it to 1. Precision is always set to dimPrec.
        If valNum = 0 Then
            obj.SetDimEtc(dimPrec, decDigit)
        ElseIf valNum = 1 Then
            obj.SetDimEtc(dimPrec, 0)
        Else
            obj.SetDimEtc(dimPrec, 1)
        End If

        obj.SetDimScale(paperScale)

' This label is reached when there is no display data and also at the normal end, so the
' display-data reference is released either way.
TRAP_ERR:
        swDispData = Nothing

    End Sub

End Module
