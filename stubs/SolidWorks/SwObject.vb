' Stand-in for the SolidWorks API (SolidWorks is a CAD system and is not rebuilt here).
' SwObject is the base of every stand-in object: it holds the values its members return, by member
' name, and the objects below it (views of a drawing, notes of a view, ...), as read by
' DrawingFile from a drawing text file (format in FORMAT.md).
Imports System.Collections.Generic

Namespace SolidWorks.Interop.sldworks

    Public Class SwObject
        Public TypeName As String = ""
        Public Name As String = ""
        Public Parent As SwObject
        Public ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Children As New List(Of SwObject)

        ''' <summary>The value held for a member, or Nothing. An array comes as a copy, as SolidWorks hands out a new array on each call.</summary>
        Public Function V(member As String) As Object
            Dim value As Object = Nothing
            Values.TryGetValue(member, value)
            If TypeOf value Is Array Then Return DirectCast(value, Array).Clone()
            Return value
        End Function

        ''' <summary>Element index of the array held for a member, or Nothing.</summary>
        Public Function VAt(member As String, index As Integer) As Object
            Dim arr = TryCast(V(member), Object())
            If arr Is Nothing OrElse index < 0 OrElse index >= arr.Length Then Return Nothing
            Return arr(index)
        End Function

        Public Sub SetV(member As String, value As Object)
            Values(member) = value
        End Sub

        ''' <summary>The objects of a type directly below this one, in file order.</summary>
        Public Function Kids(Of T As SwObject)() As List(Of T)
            Dim found As New List(Of T)
            For Each c In Children
                If TypeOf c Is T Then found.Add(DirectCast(c, T))
            Next
            Return found
        End Function

        ''' <summary>Kids as an Object array, as the API returns lists of objects, or Nothing when there are none.</summary>
        Public Function KidArray(Of T As SwObject)() As Object
            Dim found = Kids(Of T)()
            If found.Count = 0 Then Return Nothing
            Return found.Cast(Of Object)().ToArray()
        End Function

        Public Function FirstKid(Of T As SwObject)() As T
            Dim found = Kids(Of T)()
            Return If(found.Count = 0, Nothing, found(0))
        End Function

        ''' <summary>The next object of the same type under the same parent, or Nothing.</summary>
        Public Function NextSibling() As Object
            If Parent Is Nothing Then Return Nothing
            Dim i = Parent.Children.IndexOf(Me) + 1
            Do While i < Parent.Children.Count
                If Parent.Children(i).GetType() Is Me.GetType() Then Return Parent.Children(i)
                i += 1
            Loop
            Return Nothing
        End Function

        Public Sub AddKid(kid As SwObject)
            kid.Parent = Me
            Children.Add(kid)
        End Sub
    End Class

End Namespace
