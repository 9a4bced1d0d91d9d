' Stand-in for the SolidWorks API: the documents (ModelDoc2 and its part, assembly and drawing kinds). A
' drawing is read from the drawing text file (FORMAT.md); its views are the View objects below it, the
' first being the sheet. What the add-in changes in a document is kept in it and recorded in SldWorks.Log.
Imports System.Collections.Generic
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Partial Public Class ModelDoc2
        Inherits SwObject

        ''' <summary>The application that has this document open, and the file it was read from.</summary>
        Public App As SldWorks
        Public PathName As String = ""

        ''' <summary>The document's swDocumentTypes_e kind: by class, or the held value for a plain ModelDoc2.</summary>
        Public Shadows Function [GetType]() As Integer
            If TypeOf Me Is PartDoc Then Return swDocumentTypes_e.swDocPART
            If TypeOf Me Is AssemblyDoc Then Return swDocumentTypes_e.swDocASSEMBLY
            If TypeOf Me Is DrawingDoc Then Return swDocumentTypes_e.swDocDRAWING
            Return V("GetType")
        End Function

        ''' <summary>The document's object of a kind held in the file, or a new empty one (every document has one).</summary>
        Private Function Part(Of T As {SwObject, New})() As T
            Dim found = FirstKid(Of T)()
            If found Is Nothing Then
                found = New T()
                AddKid(found)
            End If
            Return found
        End Function

        Public Function ClearSelection2(all As Boolean) As Boolean
            SelectionManager.Selected.Clear()
            SelectionManager.Children.Clear()
            Return True
        End Function

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return Part(Of ModelDocExtension)()
            End Get
        End Property

        Public ReadOnly Property FeatureManager As FeatureManager
            Get
                Return Part(Of FeatureManager)()
            End Get
        End Property

        Public ReadOnly Property SelectionManager As SelectionMgr
            Get
                Return Part(Of SelectionMgr)()
            End Get
        End Property

        Public Function GetLayerManager() As LayerMgr
            Return Part(Of LayerMgr)()
        End Function

        Public ReadOnly Property FirstFeature As Feature
            Get
                Return FirstKid(Of Feature)()
            End Get
        End Property

        ''' <summary>The next document open in the application, or Nothing.</summary>
        Public Function GetNext() As ModelDoc2
            If App Is Nothing Then Return Nothing
            Dim i = App.Documents.IndexOf(Me) + 1
            Return If(i > 0 AndAlso i < App.Documents.Count, App.Documents(i), Nothing)
        End Function

        ''' <summary>The name on the document's line in its file, or else its file name.</summary>
        Public Function GetTitle() As String
            Return If(Name <> "", Name, System.IO.Path.GetFileName(PathName))
        End Function

        Public Function GetUserPreferenceDoubleValue(pref As Integer) As Double
            Return V("GetUserPreferenceDoubleValue(" & pref & ")")
        End Function

        Public Function GetUserPreferenceIntegerValue(pref As Integer) As Integer
            Return V("GetUserPreferenceIntegerValue(" & pref & ")")
        End Function

        Public Function GetUserPreferenceToggle(pref As Integer) As Boolean
            Return V("GetUserPreferenceToggle(" & pref & ")")
        End Function

        ''' <summary>Hides the selected components.</summary>
        Public Sub HideComponent2()
            For Each comp In SelectionManager.Selected.OfType(Of Component2)()
                comp.Visible = swComponentVisibility_e.swComponentHidden
                SldWorks.Log.Add("HideComponent2 " & comp.Name2)
            Next
        End Sub

        ''' <summary>Shows the selected components.</summary>
        Public Sub ShowComponent2()
            For Each comp In SelectionManager.Selected.OfType(Of Component2)()
                comp.Visible = swComponentVisibility_e.swComponentVisible
                SldWorks.Log.Add("ShowComponent2 " & comp.Name2)
            Next
        End Sub

        Public Sub InsertSketch2(updateEditRebuild As Boolean)
            Dim sketch As New Sketch With {.Name = "Sketch" & (Kids(Of Sketch)().Count + 1)}
            AddKid(sketch)
            SldWorks.Log.Add("InsertSketch2 " & GetTitle() & " " & sketch.Name)
        End Sub

        Public Function SketchRectangle(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, virtualCorners As Boolean) As Boolean
            Dim sketch = Kids(Of Sketch)().LastOrDefault()
            If sketch Is Nothing Then Return False
            sketch.SetV("Rectangle", New Object() {x1, y1, z1, x2, y2, z2})
            SldWorks.Log.Add("SketchRectangle " & GetTitle() & " " & x1 & "," & y1 & "," & z1 & " " & x2 & "," & y2 & "," & z2)
            Return True
        End Function
    End Class

    Partial Public Class PartDoc
        Inherits ModelDoc2
    End Class

    Partial Public Class AssemblyDoc
        Inherits ModelDoc2
    End Class

    Partial Public Class DrawingDoc
        Inherits ModelDoc2

        Public Function CreateLayer(name As String, description As String, color As Integer, style As Integer, width As Integer, visible As Boolean) As Boolean
            Dim layers = GetLayerManager()
            If layers.GetLayer(name) IsNot Nothing Then Return False
            Dim l As New Layer With {.Name = name}
            l.SetV("Description", description) : l.SetV("Color", color) : l.SetV("Style", style)
            l.SetV("Width", width) : l.SetV("Visible", visible) : l.SetV("GetID", layers.GetCount())
            layers.AddKid(l)
            SldWorks.Log.Add("CreateLayer " & name)
            Return True
        End Function

        Public Function GetFirstView() As View
            Return FirstKid(Of View)()
        End Function

        Public Function GetLineFontCount2() As Integer
            Return V("GetLineFontCount2")
        End Function

        Public Function GetLineFontName2(index As Integer) As String
            Return CStr(If(VAt("GetLineFontName2", index), ""))
        End Function
    End Class

End Namespace
