' Stand-in for the SolidWorks API: sketches, sketch segments, blocks and points of a drawing view as read
' from the drawing text file; each member returns the value its object holds (FORMAT.md).
Imports System.Collections.Generic

Namespace SolidWorks.Interop.sldworks

    Partial Public Class MathPoint
        Inherits SwObject

        Public ReadOnly Property ArrayData As Object
            Get
                Return V("ArrayData")
            End Get
        End Property
    End Class

    Partial Public Class MathUtility
        Inherits SwObject
    End Class

    Partial Public Class Sketch
        Inherits SwObject

        Public Function GetArcs2() As Object
            Return V("GetArcs2")
        End Function

        Public Function GetEllipses3() As Object
            Return V("GetEllipses3")
        End Function

        ''' <summary>
        ''' The cross-hatch option is ignored here and in GetLines2, so the held value comes back
        ''' whatever is passed; in SolidWorks the option decides whether cross-hatch lines are
        ''' included, excluded or the only ones returned.
        ''' </summary>
        Public Function GetLineCount2(crossHatchOption As Object) As Integer
            Return V("GetLineCount2")
        End Function

        Public Function GetLines2(crossHatchOption As Object) As Object
            Return V("GetLines2")
        End Function

        Public Function GetSketchBlockInstanceCount() As Integer
            Return Kids(Of SketchBlockInstance)().Count
        End Function

        Public Function GetSketchBlockInstances() As Object
            Return KidArray(Of SketchBlockInstance)()
        End Function

        Public Function GetSketchHatches() As Object
            Return KidArray(Of SketchHatch)()
        End Function
    End Class

    Partial Public Class SketchSegment
        Inherits ISketchSegment

        Public Function GetSketch() As Sketch
            Return If(FirstKid(Of Sketch)(), TryCast(Parent, Sketch))
        End Function
    End Class

    ''' <summary>A sketch segment with a start and an end point (line, arc, ellipse).</summary>
    Public MustInherit Class SketchCurve
        Inherits SketchSegment

        Public Function GetEndPoint2() As SketchPoint
            Return SketchPoint.At(V("GetEndPoint2"))
        End Function

        Public Function GetStartPoint2() As SketchPoint
            Return SketchPoint.At(V("GetStartPoint2"))
        End Function
    End Class

    Partial Public Class SketchArc
        Inherits SketchCurve

        Public Function GetCenterPoint2() As SketchPoint
            Return SketchPoint.At(V("GetCenterPoint2"))
        End Function

        Public Function GetRadius() As Double
            Return V("GetRadius")
        End Function

        Public Function GetRotationDir() As Integer
            Return V("GetRotationDir")
        End Function
    End Class

    Partial Public Class SketchBlockDefinition
        Inherits SwObject

        Public Function GetArcCount() As Integer
            Return V("GetArcCount")
        End Function

        Public Function GetArcs() As Object
            Return V("GetArcs")
        End Function

        Public Function GetDisplayDimensionCount() As Integer
            Return Kids(Of DisplayDimension)().Count
        End Function

        Public Function GetDisplayDimensions() As Object
            Return KidArray(Of DisplayDimension)()
        End Function

        Public Function GetEllipseCount() As Integer
            Return V("GetEllipseCount")
        End Function

        Public Function GetEllipses() As Object
            Return V("GetEllipses")
        End Function

        Public Function GetInstanceCount() As Integer
            Return V("GetInstanceCount")
        End Function

        Public Function GetLineCount() As Integer
            Return V("GetLineCount")
        End Function

        Public Function GetLines() As Object
            Return V("GetLines")
        End Function

        Public Function GetNoteCount() As Integer
            Return V("GetNoteCount")
        End Function

        Public Function GetParabolaCount() As Integer
            Return V("GetParabolaCount")
        End Function

        Public Function GetSplineCount(ByRef PointCount As Integer) As Integer
            PointCount = V("GetSplineCount.PointCount")
            Return V("GetSplineCount")
        End Function

        Public Function GetSplineInterpolateCount(ByRef PointCount As Integer) As Integer
            PointCount = V("GetSplineInterpolateCount.PointCount")
            Return V("GetSplineInterpolateCount")
        End Function

        Public Function GetSplineParamsCount(ByRef PointCount As Integer) As Integer
            PointCount = V("GetSplineParamsCount.PointCount")
            Return V("GetSplineParamsCount")
        End Function

        Public Function GetSplines2() As Object
            Return V("GetSplines2")
        End Function

        Public Function GetUserPointsCount() As Integer
            Return V("GetUserPointsCount")
        End Function
    End Class

    Partial Public Class SketchBlockInstance
        Inherits SwObject

        Public ReadOnly Property Definition As SketchBlockDefinition
            Get
                Return FirstKid(Of SketchBlockDefinition)()
            End Get
        End Property

        Public Function InstancePosition() As MathPoint
            Return MathPoint.At(V("InstancePosition"))
        End Function
    End Class

    Partial Public Class SketchEllipse
        Inherits SketchCurve

        Public Function GetCenterPoint2() As SketchPoint
            Return SketchPoint.At(V("GetCenterPoint2"))
        End Function

        Public Function GetMajorPoint2() As SketchPoint
            Return SketchPoint.At(V("GetMajorPoint2"))
        End Function

        Public Function GetMinorPoint2() As SketchPoint
            Return SketchPoint.At(V("GetMinorPoint2"))
        End Function

        Public Function GetRotationDir() As Integer
            Return V("GetRotationDir")
        End Function
    End Class

    ''' <summary>What a sketch hatch and a face hatch share: colour, layer, pattern and solid fill.</summary>
    Public MustInherit Class Hatch
        Inherits SwObject

        Public ReadOnly Property Color As Integer
            Get
                Return V("Color")
            End Get
        End Property

        Public ReadOnly Property Layer As String
            Get
                Return CStr(If(V("Layer"), ""))
            End Get
        End Property

        Public ReadOnly Property Pattern As String
            Get
                Return CStr(If(V("Pattern"), ""))
            End Get
        End Property

        Public ReadOnly Property SolidFill As Boolean
            Get
                Return V("SolidFill")
            End Get
        End Property
    End Class

    Partial Public Class SketchHatch
        Inherits Hatch

        Public Function GetFace() As Face2
            Return FirstKid(Of Face2)()
        End Function

        Public ReadOnly Property LayerOverride As Integer
            Get
                Return V("LayerOverride")
            End Get
        End Property
    End Class

    Partial Public Class SketchLine
        Inherits SketchCurve
    End Class

    Partial Public Class SketchParabola
        Inherits SketchSegment
    End Class

    Partial Public Class SketchPoint
        Inherits SwObject

        Public ReadOnly Property X As Double
            Get
                Return V("X")
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return V("Y")
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return V("Z")
            End Get
        End Property
    End Class

    Partial Public Class SketchSpline
        Inherits SketchSegment

        Public Function GetPointCount() As Integer
            Return V("GetPointCount")
        End Function

        Public Function GetPoints2() As Object
            Dim pts = TryCast(V("GetPoints2"), Object())
            If pts Is Nothing Then Return Nothing
            Return pts.Select(Function(p) CObj(SketchPoint.At(p))).ToArray()
        End Function
    End Class

    Partial Public Class SketchText
        Inherits SketchSegment

        Public Function GetCoordinates() As Object
            Return V("GetCoordinates")
        End Function

        Public Function GetTextFormat() As TextFormat
            Return FirstKid(Of TextFormat)()
        End Function
    End Class

End Namespace
