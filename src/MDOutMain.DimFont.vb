' Sets the default dimension font through pDBObj.SetDefDFont from a SolidWorks display dimension's
' annotation text format.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools


Partial Module MDOutMain

    Public Sub PutDefDimFont(ByVal index As Integer, ByVal swDispDim As DisplayDimension)
        Dim Anno As Annotation = Nothing

        Dim TextFmt As TextFormat = Nothing
        Dim FontName As String
        Anno = swDispDim.GetAnnotation

        ' With no annotation, or no text format at index 0, no default font is set.
        If Not IsNothing(Anno) Then
            ' Only an annotation that uses the document text format can supply its typeface;
            ' otherwise the default is "mdrafwin".
            If Anno.GetUseDocTextFormat(0) Then
                TextFmt = Anno.GetTextFormat(0)
                If Not IsNothing(TextFmt) Then
                    FontName = TextFmt.TypeFaceName
                    ' A useFont of 1 keeps the typeface; any other value uses "mdrafwin".
                    If (useFont = 1) Then
                        pDBObj.SetDefDFont(FontName)
                    Else
                        pDBObj.SetDefDFont("mdrafwin")
                    End If
                    FontName = Nothing
                    TextFmt = Nothing
                End If
            Else
                pDBObj.SetDefDFont("mdrafwin")
            End If
            Anno = Nothing
        End If

    End Sub

End Module
