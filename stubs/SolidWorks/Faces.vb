' Stand-in for the SolidWorks API (faces, loops, edges, dowel symbols): the loops and edges of a hatched
' face, the curve data of an edge, and the dowel pin symbols of a drawing view, as read from the drawing
' text file; each member returns the value its object holds, or the objects below it (FORMAT.md).

Namespace SolidWorks.Interop.sldworks

    Partial Public Class Face2

        ''' <summary>The face's first loop (its Loop2 objects in file order).</summary>
        Public Function GetFirstLoop() As Object
            Return FirstKid(Of Loop2)()
        End Function
    End Class

    Public Class Loop2
        Inherits SwObject

        ''' <summary>The loop's edges, as an array of Edge.</summary>
        Public Function GetEdges() As Object
            Return KidArray(Of Edge)()
        End Function

        Public Function GetNext() As Object
            Return NextSibling()
        End Function

        Public Function IsOuter() As Boolean
            Return V("IsOuter")
        End Function
    End Class

    Partial Public Class CurveParamData

        ''' <summary>The curve type (swCurveTypes_e: 3001 line, 3002 circle, 3003 ellipse, 3004 intersection, 3005 B-curve).</summary>
        Public ReadOnly Property CurveType As Integer
            Get
                Return V("CurveType")
            End Get
        End Property
    End Class

    Partial Public Class Curve

        ''' <summary>B-curve data: packed dimension/order, packed control point count/periodicity, knots, control points.</summary>
        Public Function GetBCurveParams(wantCubicRational As Boolean) As Object
            Return V("GetBCurveParams")
        End Function

        ''' <summary>Centre (3), major radius, major axis (3), minor radius, minor axis (3).</summary>
        Public Function GetEllipseParams() As Object
            Return V("GetEllipseParams")
        End Function
    End Class

    Partial Public Class View

        Public Function GetFirstDowelSymbol() As Object
            Return FirstKid(Of DowelSymbol)()
        End Function
    End Class

    Public Class DowelSymbol
        Inherits SwObject

        Public Function GetAnnotation() As Object
            Return FirstKid(Of Annotation)()
        End Function

        Public Function GetNext() As Object
            Return NextSibling()
        End Function
    End Class

    Partial Public Class Annotation

        Public Function GetDisplayData() As Object
            Return FirstKid(Of DisplayData)()
        End Function
    End Class

End Namespace
