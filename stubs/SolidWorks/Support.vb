' Stand-in for the SolidWorks API: helpers the stand-in members share (finding a view or document by
' name in the loaded tree, points made from held coordinates, attached entities of an annotation).
Imports System.Collections.Generic

Namespace SolidWorks.Interop.sldworks

    Friend Module Lookup

        ''' <summary>The object and every object below it, depth first.</summary>
        Public Function Descendants(obj As SwObject) As IEnumerable(Of SwObject)
            Dim found As New List(Of SwObject)
            If obj Is Nothing Then Return found
            found.Add(obj)
            For Each c In obj.Children
                found.AddRange(Descendants(c))
            Next
            Return found
        End Function

        ''' <summary>The nearest document above the object.</summary>
        Public Function OwnerDoc(obj As SwObject) As ModelDoc2
            Do While obj IsNot Nothing AndAlso Not TypeOf obj Is ModelDoc2
                obj = obj.Parent
            Loop
            Return obj
        End Function

        ''' <summary>The view of the object's document whose name is held (views are named on their line).</summary>
        Public Function ViewNamed(obj As SwObject, name As Object) As View
            Dim doc = OwnerDoc(obj)
            If doc Is Nothing OrElse name Is Nothing Then Return Nothing
            Return doc.Kids(Of View)().FirstOrDefault(Function(v) v.Name = CStr(name))
        End Function
    End Module

    Partial Public Class SketchPoint
        ''' <summary>A point made from held coordinates [x y z], or Nothing.</summary>
        Friend Shared Function At(xyz As Object) As SketchPoint
            Dim a = TryCast(xyz, Object())
            If a Is Nothing Then Return Nothing
            Dim p As New SketchPoint()
            p.SetV("X", a(0)) : p.SetV("Y", a(1)) : p.SetV("Z", If(a.Length > 2, a(2), 0))
            Return p
        End Function
    End Class

    Partial Public Class MathPoint
        ''' <summary>A point made from held coordinates [x y z], or Nothing.</summary>
        Friend Shared Function At(xyz As Object) As MathPoint
            If TypeOf xyz IsNot Object() Then Return Nothing
            Dim p As New MathPoint()
            p.SetV("ArrayData", xyz)
            Return p
        End Function
    End Class

    Partial Public Class Dimension
        ''' <summary>Math points made from a held list of coordinates [[x y z] ...].</summary>
        Private Function MathPoints(member As String) As Object
            Dim pts = TryCast(V(member), Object())
            If pts Is Nothing Then Return Nothing
            Return pts.Select(Function(p) CObj(MathPoint.At(p))).ToArray()
        End Function
    End Class

    Partial Public Class Annotation
        ''' <summary>The entities the annotation is attached to: its Edge and sketch segment kids.</summary>
        Private Function Attached() As Object()
            Dim found = Children.Where(Function(c) TypeOf c Is Edge OrElse TypeOf c Is SketchSegment).Cast(Of Object)().ToArray()
            Return If(found.Length = 0, Nothing, found)
        End Function

        ''' <summary>The swSelectType_e code of each attached entity.</summary>
        Private Function AttachedTypes() As Object
            Dim found = Attached()
            If found Is Nothing Then Return Nothing
            Return found.Select(Function(c) CObj(If(TypeOf c Is Edge, swconst.swSelectType_e.swSelEDGES, swconst.swSelectType_e.swSelSKETCHSEGS))).ToArray()
        End Function
    End Class

    Partial Public Class TableAnnotation
        ''' <summary>A cell's horizontal text justification, held as "CellTextHorizontalJustification(row,column)".</summary>
        Public ReadOnly Property CellTextHorizontalJustification(row As Integer, column As Integer) As Integer
            Get
                Return V("CellTextHorizontalJustification(" & row & "," & column & ")")
            End Get
        End Property
    End Class

    Partial Public Class SelectionMgr
        ''' <summary>Objects selected while the add-in runs (Select4, SelectByID2), after those held in the file.</summary>
        Public ReadOnly Selected As New List(Of Object)

        Private Function Items() As List(Of Object)
            Return Children.Cast(Of Object)().Concat(Selected).ToList()
        End Function
    End Class

End Namespace
