' Stand-in for the SolidWorks API: the annotations of a drawing view (notes, dimensions, symbols,
' tables) as read from the drawing text file; each member returns the value its object holds (FORMAT.md).
Imports System.Collections.Generic

Namespace SolidWorks.Interop.sldworks

    ''' <summary>An annotation object of a view: its Annotation kid, and the next object of its kind in the view.</summary>
    Public MustInherit Class AnnotationObject(Of T As SwObject)
        Inherits SwObject

        Public Function GetAnnotation() As Annotation
            Return FirstKid(Of Annotation)()
        End Function

        Public Function GetNext() As T
            Return NextSibling()
        End Function
    End Class

    ''' <summary>The counted arcs, arrow heads, lines and texts an annotation is drawn with (DisplayData and the symbols).</summary>
    Public MustInherit Class AnnotationGraphics
        Inherits SwObject

        Public Function GetArcCount() As Integer
            Return V("GetArcCount")
        End Function

        Public Function GetArrowHeadCount() As Integer
            Return V("GetArrowHeadCount")
        End Function

        Public Function GetLineCount() As Integer
            Return V("GetLineCount")
        End Function

        Public Function GetTextAngleAtIndex(index As Integer) As Double
            Return VAt("GetTextAngleAtIndex", index)
        End Function

        Public Function GetTextAtIndex(index As Integer) As String
            Return CStr(If(VAt("GetTextAtIndex", index), ""))
        End Function

        Public Function GetTextCount() As Integer
            Return V("GetTextCount")
        End Function

        Public Function GetTextHeightAtIndex(index As Integer) As Double
            Return VAt("GetTextHeightAtIndex", index)
        End Function

        Public Function GetTextInvertAtIndex(index As Integer) As Boolean
            Return VAt("GetTextInvertAtIndex", index)
        End Function

        Public Function GetTextPositionAtIndex(index As Integer) As Object
            Return VAt("GetTextPositionAtIndex", index)
        End Function

        Public Function GetTextRefPositionAtIndex(index As Integer) As Integer
            Return VAt("GetTextRefPositionAtIndex", index)
        End Function
    End Class

    ''' <summary>A symbol annotation of a view (datum tag, datum target, Gtol, surface finish, weld): its graphics with
    ''' the arcs, arrow heads, lines and triangles by index, its Annotation kid and the next symbol of its kind.</summary>
    Public MustInherit Class AnnotationSymbol(Of T As SwObject)
        Inherits AnnotationGraphics

        Public Function GetAnnotation() As Annotation
            Return FirstKid(Of Annotation)()
        End Function

        Public Function GetArcAtIndex(index As Integer) As Object
            Return VAt("GetArcAtIndex", index)
        End Function

        Public Function GetArrowHeadAtIndex(index As Integer) As Object
            Return VAt("GetArrowHeadAtIndex", index)
        End Function

        Public Function GetLineAtIndex(index As Integer) As Object
            Return VAt("GetLineAtIndex", index)
        End Function

        Public Function GetNext() As T
            Return NextSibling()
        End Function

        Public Function GetTriangleAtIndex(index As Integer) As Object
            Return VAt("GetTriangleAtIndex", index)
        End Function

        Public Function GetTriangleCount() As Integer
            Return V("GetTriangleCount")
        End Function
    End Class

    Partial Public Class Annotation
        Inherits SwObject

        Public ReadOnly Property Color As Integer
            Get
                Return V("Color")
            End Get
        End Property

        Public Function GetAttachedEntities3() As Object
            Return Attached()
        End Function

        Public Function GetAttachedEntityCount3() As Integer
            Return If(Attached(), New Object() {}).Length
        End Function

        Public Function GetAttachedEntityTypes() As Object
            Return AttachedTypes()
        End Function

        Public Function GetLeaderCount() As Integer
            Return V("GetLeaderCount")
        End Function

        Public Function GetLeaderPointsAtIndex(index As Integer) As Object
            Return VAt("GetLeaderPointsAtIndex", index)
        End Function

        Public Function GetLeaderStyle() As Integer
            Return V("GetLeaderStyle")
        End Function

        Public Function GetMultiJogLeaderCount() As Integer
            Return V("GetMultiJogLeaderCount")
        End Function

        Public Function GetPosition() As Object
            Return V("GetPosition")
        End Function

        Public Function GetTextFormat(index As Integer) As TextFormat
            Return Kids(Of TextFormat)().ElementAtOrDefault(index)
        End Function

        Public Function GetUseDocTextFormat(index As Integer) As Boolean
            Return VAt("GetUseDocTextFormat", index)
        End Function

        Public ReadOnly Property Layer As String
            Get
                Return CStr(If(V("Layer"), ""))
            End Get
        End Property

        Public ReadOnly Property Style As Integer
            Get
                Return V("Style")
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                Return V("Width")
            End Get
        End Property
    End Class

    Partial Public Class CThread
        Inherits AnnotationObject(Of CThread)

        Public Function GetDisplayData() As DisplayData
            Return FirstKid(Of DisplayData)()
        End Function

        Public ReadOnly Property ThreadCallout As Object
            Get
                Return V("ThreadCallout")
            End Get
        End Property
    End Class

    Partial Public Class CenterMark
        Inherits AnnotationObject(Of CenterMark)

        Public ReadOnly Property ConnectionLines As Boolean
            Get
                Return V("ConnectionLines")
            End Get
        End Property

        Public ReadOnly Property Style As Integer
            Get
                Return V("Style")
            End Get
        End Property
    End Class

    Partial Public Class DatumOrigin
        Inherits AnnotationObject(Of DatumOrigin)

        Public Function GetAxisPoints2() As Object
            Return V("GetAxisPoints2")
        End Function

        Public ReadOnly Property Table As Object
            Get
                Return V("Table")
            End Get
        End Property

        Public ReadOnly Property XLabel As String
            Get
                Return CStr(If(V("XLabel"), ""))
            End Get
        End Property

        Public ReadOnly Property YLabel As String
            Get
                Return CStr(If(V("YLabel"), ""))
            End Get
        End Property
    End Class

    Partial Public Class DatumTag
        Inherits AnnotationSymbol(Of DatumTag)

        Public ReadOnly Property FilledTriangle As Boolean
            Get
                Return V("FilledTriangle")
            End Get
        End Property

        Public ReadOnly Property ForcedShoulder As Boolean
            Get
                Return V("ForcedShoulder")
            End Get
        End Property

        Public Function GetDisplayStyle() As Integer
            Return V("GetDisplayStyle")
        End Function

        Public Function GetLabel() As String
            Return CStr(If(V("GetLabel"), ""))
        End Function

        Public ReadOnly Property LeaderOrientation As Integer
            Get
                Return V("LeaderOrientation")
            End Get
        End Property

        Public ReadOnly Property Shoulder As Boolean
            Get
                Return V("Shoulder")
            End Get
        End Property
    End Class

    Partial Public Class DatumTargetSym
        Inherits AnnotationSymbol(Of DatumTargetSym)

        Public Function GetDatumReferenceLabel(index As Integer) As String
            Return CStr(If(VAt("GetDatumReferenceLabel", index), ""))
        End Function

        Public Function GetDisplaySizeOutside() As Boolean
            Return V("GetDisplaySizeOutside")
        End Function

        Public Function GetDisplaySymbol() As Boolean
            Return V("GetDisplaySymbol")
        End Function

        Public Function GetDisplayTargetArea() As Boolean
            Return V("GetDisplayTargetArea")
        End Function

        Public Function GetTargetAreaSize(index As Integer) As Double
            Return VAt("GetTargetAreaSize", index)
        End Function

        Public Function GetTargetShape() As Integer
            Return V("GetTargetShape")
        End Function
    End Class

    Partial Public Class DetailCircle
        Inherits SwObject

        Public Function GetDisplay() As Integer
            Return V("GetDisplay")
        End Function

        Public Function GetLabel() As String
            Return CStr(If(V("GetLabel"), ""))
        End Function

        Public Function GetLabelPosition(ByRef X As Double, ByRef Y As Double) As Boolean
            X = V("GetLabelPosition.X")
            Y = V("GetLabelPosition.Y")
            Return V("GetLabelPosition.X") IsNot Nothing
        End Function

        Public Function GetProfileItems() As Object
            Return KidArray(Of SketchSegment)()
        End Function

        Public Function GetProfileItemsCount() As Integer
            Return Kids(Of SketchSegment)().Count
        End Function

        Public Function GetStyle() As Integer
            Return V("GetStyle")
        End Function

        Public Function GetTextFormat() As TextFormat
            Return FirstKid(Of TextFormat)()
        End Function

        Public Function HasFullOutline() As Boolean
            Return V("HasFullOutline")
        End Function

        Public ReadOnly Property JaggedOutline As Boolean
            Get
                Return V("JaggedOutline")
            End Get
        End Property
    End Class

    Partial Public Class Dimension
        Inherits SwObject

        ''' <summary>
        ''' Both arguments are ignored in this stub, so the single value stored for the dimension
        ''' comes back whatever configurations are asked for, whereas SolidWorks returns the values
        ''' for the configurations the arguments select.
        ''' </summary>
        Public Function GetValue3(whichConfigurations As Object, configNames As Object) As Object
            Return V("GetValue3")
        End Function

        Public Function ReferencePoints() As Object
            Return MathPoints("ReferencePoints")
        End Function

        Public ReadOnly Property Tolerance As DimensionTolerance
            Get
                Return FirstKid(Of DimensionTolerance)()
            End Get
        End Property
    End Class

    Partial Public Class DimensionTolerance
        Inherits SwObject

        Public ReadOnly Property FitDisplayStyle As Integer
            Get
                Return V("FitDisplayStyle")
            End Get
        End Property

        Public Function GetHoleFitValue() As String
            Return CStr(If(V("GetHoleFitValue"), ""))
        End Function

        Public Function GetMaxValue2(ByRef MaxValue As Double) As Boolean
            MaxValue = V("GetMaxValue2.MaxValue")
            Return V("GetMaxValue2.MaxValue") IsNot Nothing
        End Function

        Public Function GetMinValue2(ByRef MinValue As Double) As Boolean
            MinValue = V("GetMinValue2.MinValue")
            Return V("GetMinValue2.MinValue") IsNot Nothing
        End Function

        Public Function GetShaftFitValue() As String
            Return CStr(If(V("GetShaftFitValue"), ""))
        End Function

        Public ReadOnly Property ShowParenthesis As Boolean
            Get
                Return V("ShowParenthesis")
            End Get
        End Property

        Public ReadOnly Property [Type] As Integer
            Get
                Return V("Type")
            End Get
        End Property
    End Class

    Partial Public Class DisplayData
        Inherits AnnotationGraphics

        Public Function GetArcAtIndex2(index As Integer) As Object
            Return VAt("GetArcAtIndex2", index)
        End Function

        Public Function GetArrowHeadAtIndex2(index As Integer) As Object
            Return VAt("GetArrowHeadAtIndex2", index)
        End Function

        Public Function GetLineAtIndex3(index As Integer) As Object
            Return VAt("GetLineAtIndex3", index)
        End Function
    End Class

    Partial Public Class DisplayDimension
        Inherits SwObject

        Public ReadOnly Property Diametric As Boolean
            Get
                Return V("Diametric")
            End Get
        End Property

        Public ReadOnly Property DisplayAsChain As Boolean
            Get
                Return V("DisplayAsChain")
            End Get
        End Property

        Public ReadOnly Property DisplayAsLinear As Boolean
            Get
                Return V("DisplayAsLinear")
            End Get
        End Property

        Public ReadOnly Property Foreshortened As Boolean
            Get
                Return V("Foreshortened")
            End Get
        End Property

        Public Function GetAlternatePrecision2() As Integer
            Return V("GetAlternatePrecision2")
        End Function

        Public Function GetAlternateTolPrecision2() As Integer
            Return V("GetAlternateTolPrecision2")
        End Function

        Public Function GetAnnotation() As Annotation
            Return FirstKid(Of Annotation)()
        End Function

        Public Function GetArcLengthLeader() As Integer
            Return V("GetArcLengthLeader")
        End Function

        Public Function GetArrowHeadStyle2(ByRef ArrowHeadStyle1 As Integer, ByRef ArrowHeadStyle2 As Integer) As Boolean
            ArrowHeadStyle1 = V("GetArrowHeadStyle2.ArrowHeadStyle1")
            ArrowHeadStyle2 = V("GetArrowHeadStyle2.ArrowHeadStyle2")
            Return V("GetArrowHeadStyle2.ArrowHeadStyle1") IsNot Nothing
        End Function

        Public Function GetBrokenLeader2() As Integer
            Return V("GetBrokenLeader2")
        End Function

        Public Function GetDimension2(index As Integer) As Dimension
            Return Kids(Of Dimension)().ElementAtOrDefault(index)
        End Function

        Public Function GetDisplayData() As DisplayData
            Return FirstKid(Of DisplayData)()
        End Function

        Public Function GetLinkedText() As String
            Return CStr(If(V("GetLinkedText"), ""))
        End Function

        Public Function GetLowerText() As String
            Return CStr(If(V("GetLowerText"), ""))
        End Function

        Public Function GetPrimaryPrecision2() As Integer
            Return V("GetPrimaryPrecision2")
        End Function

        Public Function GetPrimaryTolPrecision2() As Integer
            Return V("GetPrimaryTolPrecision2")
        End Function

        Public Function GetText(whichText As Integer) As String
            Return CStr(If(VAt("GetText", whichText), ""))
        End Function

        Public Function IsHoleCallout() As Boolean
            Return V("IsHoleCallout")
        End Function

        Public Function IsLinked() As Boolean
            Return V("IsLinked")
        End Function

        Public ReadOnly Property OffsetText As Boolean
            Get
                Return V("OffsetText")
            End Get
        End Property

        Public ReadOnly Property ShowParenthesis As Boolean
            Get
                Return V("ShowParenthesis")
            End Get
        End Property

        Public ReadOnly Property Split As Boolean
            Get
                Return V("Split")
            End Get
        End Property

        Public ReadOnly Property Type2 As Integer
            Get
                Return V("Type2")
            End Get
        End Property
    End Class

    Partial Public Class DrSection
        Inherits SwObject

        Public Function GetArrowInfo() As Object
            Return V("GetArrowInfo")
        End Function

        Public Function GetLabel() As String
            Return CStr(If(V("GetLabel"), ""))
        End Function

        Public Function GetLineInfo() As Object
            Return V("GetLineInfo")
        End Function

        Public Function GetTextFormat() As TextFormat
            Return FirstKid(Of TextFormat)()
        End Function

        Public Function GetTextInfo() As Object
            Return V("GetTextInfo")
        End Function

        Public Function GetView() As View
            Return ViewNamed(Me, V("GetView"))
        End Function
    End Class

    Partial Public Class Gtol
        Inherits AnnotationSymbol(Of Gtol)

        Public Function GetAllAround() As Boolean
            Return V("GetAllAround")
        End Function

        Public Function GetArrowHeadInfo() As Object
            Return V("GetArrowHeadInfo")
        End Function

        Public Function GetAttachPos() As Object
            Return V("GetAttachPos")
        End Function

        Public Function GetBetweenTwoPoints() As Boolean
            Return V("GetBetweenTwoPoints")
        End Function

        Public Function GetBetweenTwoPointsText(index As Integer) As String
            Return CStr(If(VAt("GetBetweenTwoPointsText", index), ""))
        End Function

        Public Function GetCompositeFrame() As Boolean
            Return V("GetCompositeFrame")
        End Function

        Public Function GetDatumIdentifier() As String
            Return CStr(If(V("GetDatumIdentifier"), ""))
        End Function

        Public Function GetFrameCount() As Integer
            Return V("GetFrameCount")
        End Function

        Public Function GetFrameDiameterSymbols(frameNumber As Integer) As Object
            Return VAt("GetFrameDiameterSymbols", frameNumber)
        End Function

        Public Function GetFrameSymbols2(frameNumber As Integer) As Object
            Return VAt("GetFrameSymbols2", frameNumber)
        End Function

        Public Function GetFrameValues(frameNumber As Integer) As Object
            Return VAt("GetFrameValues", frameNumber)
        End Function

        Public Function GetHeight() As Double
            Return V("GetHeight")
        End Function

        Public Function GetLeaderAtIndex2(index As Integer) As Object
            Return VAt("GetLeaderAtIndex2", index)
        End Function

        Public Function GetLeaderCount() As Integer
            Return V("GetLeaderCount")
        End Function

        Public Function GetLeaderInfo() As Object
            Return V("GetLeaderInfo")
        End Function

        Public Function GetLeaderSide() As Integer
            Return V("GetLeaderSide")
        End Function

        Public Function GetNextGTOL() As Gtol
            Return NextSibling()
        End Function

        ''' <summary>
        ''' FrameNumber and TolNumber are ignored in this stub, so every frame and tolerance gets
        ''' the same projected tolerance zone flag and height, whereas SolidWorks reads them for the
        ''' frame and tolerance given.
        ''' </summary>
        Public Function GetPTZHeight2(FrameNumber As Integer, TolNumber As Integer, ByRef PtzDisplay As Boolean, ByRef PtzHt As String) As Boolean
            PtzDisplay = V("GetPTZHeight2.PtzDisplay")
            PtzHt = CStr(V("GetPTZHeight2.PtzHt"))
            Return V("GetPTZHeight2.PtzHt") IsNot Nothing
        End Function

        Public Function GetTextFont() As String
            Return CStr(If(V("GetTextFont"), ""))
        End Function

        Public Function GetTextPoint() As Object
            Return V("GetTextPoint")
        End Function

        Public Function HasExtraLeader() As Boolean
            Return V("HasExtraLeader")
        End Function

        Public Function IsAttached() As Boolean
            Return V("IsAttached")
        End Function
    End Class

    Partial Public Class MultiJogLeader
        Inherits AnnotationObject(Of MultiJogLeader)

        Public Function GetArrowHeadAtIndex(index As Integer) As Object
            Return VAt("GetArrowHeadAtIndex", index)
        End Function

        Public Function GetArrowHeadCount() As Integer
            Return V("GetArrowHeadCount")
        End Function

        Public Function GetLineAtIndex(index As Integer) As Object
            Return VAt("GetLineAtIndex", index)
        End Function

        Public Function GetLineCount() As Integer
            Return V("GetLineCount")
        End Function
    End Class

    Partial Public Class Note
        Inherits AnnotationObject(Of Note)

        Public ReadOnly Property Angle As Double
            Get
                Return V("Angle")
            End Get
        End Property

        Public Function GetBalloonInfo() As Object
            Return V("GetBalloonInfo")
        End Function

        Public Function GetBalloonSize() As Integer
            Return V("GetBalloonSize")
        End Function

        Public Function GetBalloonStyle() As Integer
            Return V("GetBalloonStyle")
        End Function

        Public Function GetBomBalloonText(whichOne As Object) As String
            Return CStr(If(V("GetBomBalloonText(" & whichOne & ")"), ""))
        End Function

        Public Function GetBomBalloonTextStyle(whichOne As Object) As Integer
            Return V("GetBomBalloonTextStyle(" & whichOne & ")")
        End Function

        Public Function GetLeaderAtIndex(index As Integer) As Object
            Return VAt("GetLeaderAtIndex", index)
        End Function

        Public Function GetText() As String
            Return CStr(If(V("GetText"), ""))
        End Function

        ' A note's text items count from 1 (GetTextAtIndex, GetTextJustificationAtIndex, GetTextPositionAtIndex).
        Public Function GetTextAtIndex(index As Integer) As String
            Return CStr(If(VAt("GetTextAtIndex", index - 1), ""))
        End Function

        Public Function GetTextCount() As Integer
            Return V("GetTextCount")
        End Function

        Public Function GetTextJustification() As Integer
            Return V("GetTextJustification")
        End Function

        Public Function GetTextJustificationAtIndex(index As Integer) As Integer
            Return VAt("GetTextJustificationAtIndex", index - 1)
        End Function

        Public Function GetTextPoint2() As Object
            Return V("GetTextPoint2")
        End Function

        Public Function GetTextPositionAtIndex(index As Integer) As Object
            Return VAt("GetTextPositionAtIndex", index - 1)
        End Function

        Public Function IsBomBalloon() As Boolean
            Return V("IsBomBalloon")
        End Function

        Public Function IsCompoundNote() As Boolean
            Return V("IsCompoundNote")
        End Function

        Public Function IsStackedBalloon() As Boolean
            Return V("IsStackedBalloon")
        End Function

        Public Function IsStackedBalloonMaster() As Boolean
            Return V("IsStackedBalloonMaster")
        End Function
    End Class

    Partial Public Class SFSymbol
        Inherits AnnotationSymbol(Of SFSymbol)

        Public Function GetAngle() As Double
            Return V("GetAngle")
        End Function

        Public Function GetDirectionOfLay() As Integer
            Return V("GetDirectionOfLay")
        End Function

        Public Function GetLeaderAtIndex(index As Integer) As Object
            Return VAt("GetLeaderAtIndex", index)
        End Function

        Public Function GetLeaderCount() As Integer
            Return V("GetLeaderCount")
        End Function

        Public Function GetSymbol() As Integer
            Return V("GetSymbol")
        End Function

        Public Function GetSymbolAllAround() As Boolean
            Return V("GetSymbolAllAround")
        End Function

        Public ReadOnly Property Orientation As Integer
            Get
                Return V("Orientation")
            End Get
        End Property
    End Class

    ''' <summary>The values of a surface finish symbol's line code, as a record that the caller fills.</summary>
    Public Structure LineCodeInfo
        Public nOriantation As Integer
        Public Angle As Double
        Public AllAround As Boolean
        Public Type As Integer
    End Structure

    Partial Public Class TableAnnotation
        Inherits AnnotationObject(Of TableAnnotation)

        Public ReadOnly Property AnchorType As Integer
            Get
                Return V("AnchorType")
            End Get
        End Property

        Public ReadOnly Property Anchored As Boolean
            Get
                Return V("Anchored")
            End Get
        End Property

        Public ReadOnly Property BorderLineWeight As Integer
            Get
                Return V("BorderLineWeight")
            End Get
        End Property

        Public Function CellTextVerticalJustification(row As Integer, column As Integer) As Integer
            Return V("CellTextVerticalJustification(" & row & "," & column & ")")
        End Function

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return V("ColumnCount")
            End Get
        End Property

        Public Function DisplayedText(row As Integer, column As Integer) As String
            Return CStr(If(V("DisplayedText(" & row & "," & column & ")"), ""))
        End Function

        Public Function GetCellTextFormat(row As Integer, column As Integer) As TextFormat
            Return If(Kids(Of TextFormat)().FirstOrDefault(Function(t) t.Name = row & "," & column), GetTextFormat())
        End Function

        Public Function GetColumnWidth(index As Integer) As Double
            Return VAt("GetColumnWidth", index)
        End Function

        Public Function GetHeaderStyle() As Integer
            Return V("GetHeaderStyle")
        End Function

        Public Function GetRowHeight(index As Integer) As Double
            Return VAt("GetRowHeight", index)
        End Function

        Public Function GetRowVerticalGap(index As Integer) As Double
            Return VAt("GetRowVerticalGap", index)
        End Function

        Public Function GetTextFormat() As TextFormat
            Return Kids(Of TextFormat)().FirstOrDefault(Function(t) t.Name = "")
        End Function

        Public ReadOnly Property GridLineWeight As Integer
            Get
                Return V("GridLineWeight")
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return V("RowCount")
            End Get
        End Property

        Public ReadOnly Property TextHorizontalJustification As Integer
            Get
                Return V("TextHorizontalJustification")
            End Get
        End Property

        Public ReadOnly Property TextVerticalJustification As Integer
            Get
                Return V("TextVerticalJustification")
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return CStr(If(V("Title"), ""))
            End Get
        End Property

        Public ReadOnly Property [Type] As Integer
            Get
                Return V("Type")
            End Get
        End Property
    End Class

    Partial Public Class TextFormat
        Inherits SwObject

        Public ReadOnly Property CharHeight As Double
            Get
                Return V("CharHeight")
            End Get
        End Property

        Public ReadOnly Property CharSpacingFactor As Double
            Get
                Return V("CharSpacingFactor")
            End Get
        End Property

        Public ReadOnly Property LineSpacing As Double
            Get
                Return V("LineSpacing")
            End Get
        End Property

        Public ReadOnly Property ObliqueAngle As Double
            Get
                Return V("ObliqueAngle")
            End Get
        End Property

        Public ReadOnly Property TypeFaceName As String
            Get
                Return CStr(If(V("TypeFaceName"), ""))
            End Get
        End Property

        Public ReadOnly Property WidthFactor As Double
            Get
                Return V("WidthFactor")
            End Get
        End Property
    End Class

    Partial Public Class WeldSymbol
        Inherits AnnotationSymbol(Of WeldSymbol)

        Public Function GetContour(top As Object) As Integer
            Return V("GetContour(" & top & ")")
        End Function

        Public Function GetFieldWeld() As Boolean
            Return V("GetFieldWeld")
        End Function

        Public Function GetLeaderAtIndex(index As Integer) As Object
            Return VAt("GetLeaderAtIndex", index)
        End Function

        Public Function GetLeaderCount() As Integer
            Return V("GetLeaderCount")
        End Function

        Public Function GetPeripheral() As Boolean
            Return V("GetPeripheral")
        End Function

        Public Function GetProcess() As Integer
            Return V("GetProcess")
        End Function

        Public Function GetProcessReference() As Integer
            Return V("GetProcessReference")
        End Function

        Public Function GetStagger() As Boolean
            Return V("GetStagger")
        End Function

        Public Function GetSymmetric() As Boolean
            Return V("GetSymmetric")
        End Function

        Public Function GetText(whichText As Integer) As String
            Return CStr(If(VAt("GetText", whichText), ""))
        End Function

        Public Function HasExtraLeader() As Boolean
            Return V("HasExtraLeader")
        End Function

        Public Function IsAttached() As Boolean
            Return V("IsAttached")
        End Function
    End Class

End Namespace
