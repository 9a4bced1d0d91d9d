' Stand-in for the SolidWorks API: drawing views, components, layers, features, selection and the other
' document objects as read from the drawing text file; each member returns the value its object holds
' (FORMAT.md).
Imports System.Collections.Generic

Namespace SolidWorks.Interop.sldworks

    Partial Public Class Component2
        Inherits SwObject

        Public Function GetChildren() As Object
            Return Kids(Of Component2)().Cast(Of Object)().ToArray()
        End Function

        Public Function GetModelDoc2() As ModelDoc2
            Return FirstKid(Of ModelDoc2)()
        End Function

        Public Function IsHidden(considerSuppressed As Object) As Boolean
            ' The considerSuppressed argument is ignored and only the held flag is returned,
            ' unlike SolidWorks, where passing True makes a suppressed component count as hidden.
            Return V("IsHidden")
        End Function

        Public Function IsSuppressed() As Boolean
            Return V("IsSuppressed")
        End Function

        Public ReadOnly Property Name2 As String
            Get
                Return CStr(If(V("Name2"), ""))
            End Get
        End Property

        ''' <summary>Selects the component; in a drawing, only with select data that names the view it is in.</summary>
        Public Function Select4(append As Object, data As Object, callout As Object) As Boolean
            Dim doc = OwnerDoc(Me)
            If doc Is Nothing Then Return False
            If TypeOf doc Is DrawingDoc AndAlso (TryCast(data, SelectData)?.View Is Nothing) Then Return False
            If Not append Then doc.ClearSelection2(True)
            doc.SelectionManager.Selected.Add(Me)
            SldWorks.Log.Add("Select4 " & Name2)
            Return True
        End Function

        Public Property Visible As Integer
            Get
                Return V("Visible")
            End Get
            Set(value As Integer)
                SetV("Visible", value)
            End Set
        End Property
    End Class

    Partial Public Class Curve
        Inherits SwObject

        Public ReadOnly Property CircleParams As Object
            Get
                Return V("CircleParams")
            End Get
        End Property

        Public Function IsBcurve() As Boolean
            Return V("IsBcurve")
        End Function

        Public Function IsCircle() As Boolean
            Return V("IsCircle")
        End Function

        Public Function IsEllipse() As Boolean
            Return V("IsEllipse")
        End Function

        Public Function IsLine() As Boolean
            Return V("IsLine")
        End Function
    End Class

    Partial Public Class CurveParamData
        Inherits SwObject

        Public ReadOnly Property EndPoint As Object
            Get
                Return V("EndPoint")
            End Get
        End Property

        Public ReadOnly Property StartPoint As Object
            Get
                Return V("StartPoint")
            End Get
        End Property
    End Class

    Partial Public Class DocumentSpecification
        Inherits SwObject

        Public Property FileName As String
            Get
                Return CStr(If(V("FileName"), ""))
            End Get
            Set(value As String)
                SetV("FileName", value)
            End Set
        End Property

        Public Property DocumentType As Integer
            Get
                Return V("DocumentType")
            End Get
            Set(value As Integer)
                SetV("DocumentType", value)
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return V("ReadOnly")
            End Get
            Set(value As Boolean)
                SetV("ReadOnly", value)
            End Set
        End Property

        Public Property Silent As Boolean
            Get
                Return V("Silent")
            End Get
            Set(value As Boolean)
                SetV("Silent", value)
            End Set
        End Property
    End Class

    Partial Public Class DrawingComponent
        Inherits SwObject

        Public ReadOnly Property Component As Component2
            Get
                Return FirstKid(Of Component2)()
            End Get
        End Property

        Public Function GetChildren() As Object
            Return KidArray(Of DrawingComponent)()
        End Function

        Public Function GetChildrenCount() As Integer
            Return Kids(Of DrawingComponent)().Count
        End Function

        Public Function IsRoot() As Boolean
            Return Not TypeOf Parent Is DrawingComponent
        End Function

        Public Property Layer As String
            Get
                Return CStr(If(V("Layer"), ""))
            End Get
            Set(value As String)
                SetV("Layer", value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return V("Visible")
            End Get
            Set(value As Boolean)
                SetV("Visible", value)
            End Set
        End Property
    End Class

    Partial Public Class Edge
        Inherits SwObject

        Public Function GetCurve() As Curve
            Return FirstKid(Of Curve)()
        End Function

        Public Function GetCurveParams3() As CurveParamData
            Return FirstKid(Of CurveParamData)()
        End Function
    End Class

    Partial Public Class Environment
        Inherits SwObject

        Public Function GetSymCircles(name As Object) As Object
            Return V("GetSymCircles(" & name & ")")
        End Function

        Public Function GetSymEdgeCounts(name As Object) As Object
            Return V("GetSymEdgeCounts(" & name & ")")
        End Function

        Public Function GetSymLines(name As Object) As Object
            Return V("GetSymLines(" & name & ")")
        End Function

        Public Function GetSymText(name As Object) As Object
            Return V("GetSymText(" & name & ")")
        End Function

        Public Function GetSymTextPoints(name As Object) As Object
            Return V("GetSymTextPoints(" & name & ")")
        End Function

        Public Function GetSymTriangles(name As Object) As Object
            Return V("GetSymTriangles(" & name & ")")
        End Function
    End Class

    Partial Public Class Face2
        Inherits SwObject

        Public Function GetLoopCount() As Integer
            Return V("GetLoopCount")
        End Function
    End Class

    Partial Public Class FaceHatch
        Inherits Hatch

        Public ReadOnly Property Face As Face2
            Get
                Return FirstKid(Of Face2)()
            End Get
        End Property
    End Class

    Partial Public Class Feature
        Inherits SwObject

        Public Function GetNextFeature() As Feature
            Return NextSibling()
        End Function

        Public Function GetSpecificFeature2() As Object
            Return Children.FirstOrDefault()
        End Function

        Public Function GetTypeName2() As String
            Return CStr(If(V("GetTypeName2"), ""))
        End Function

        Public ReadOnly Property Visible As Integer
            Get
                Return V("Visible")
            End Get
        End Property
    End Class

    Partial Public Class FeatureManager
        Inherits SwObject

        Public Function GetFeatureTreeRootItem2(whichPane As Object) As TreeControlItem
            ' The pane argument is ignored and the first held tree item is returned, whereas
            ' SolidWorks uses it to choose the top or bottom pane of the FeatureManager tree.
            Return FirstKid(Of TreeControlItem)()
        End Function

        Public Function FeatureExtrusion(sd As Object, flip As Object, dir As Object, t1 As Object, t2 As Object, d1 As Object, d2 As Object, dchk1 As Object, dchk2 As Object, ddir1 As Object, ddir2 As Object, dang1 As Object, dang2 As Object, offsetReverse1 As Object, offsetReverse2 As Object, translateSurface1 As Object, translateSurface2 As Object, merge As Object, useFeatScope As Object, useAutoSelect As Object) As Feature
            ' Every argument but d1 is ignored, and no selected sketch is needed, so this stub
            ' always adds a feature and never returns Nothing. In SolidWorks the extrusion is
            ' built from the current selection with all the given options, and Nothing comes back
            ' when it cannot be made. The name counts the Feature kids already present, so the
            ' first call gives "Boss-Extrude1" and the next "Boss-Extrude2".
            Dim f As New Feature With {.Name = "Boss-Extrude" & (Kids(Of Feature)().Count + 1)}
            f.SetV("GetTypeName2", "Extrusion") : f.SetV("Depth", d1)
            AddKid(f)
            SldWorks.Log.Add("FeatureExtrusion depth " & d1)
            Return f
        End Function
    End Class

    Partial Public Class Layer
        Inherits SwObject

        Public ReadOnly Property Color As Integer
            Get
                Return V("Color")
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return CStr(If(V("Description"), ""))
            End Get
        End Property

        Public Function GetID() As Integer
            Return V("GetID")
        End Function

        Public ReadOnly Property Style As Integer
            Get
                Return V("Style")
            End Get
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                Return V("Visible")
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                Return V("Width")
            End Get
        End Property
    End Class

    Partial Public Class LayerMgr
        Inherits SwObject

        Public Function GetCount() As Integer
            Return Kids(Of Layer)().Count
        End Function

        Public Function GetLayer(name As Object) As Layer
            Return Kids(Of Layer)().FirstOrDefault(Function(l) l.Name = CStr(name))
        End Function

        Public Function GetLayerById(id As Object) As Layer
            Return Kids(Of Layer)().FirstOrDefault(Function(l) l.GetID = CInt(id))
        End Function

        Public Function GetLayerList() As Object
            Dim names = Kids(Of Layer)().Select(Function(l) CObj(l.Name)).ToArray()
            Return If(names.Length = 0, Nothing, names)
        End Function
    End Class

    Partial Public Class ModelDocExtension
        Inherits SwObject

        Public Function GetUserPreferenceInteger(pref As Object, prefOption As Object) As Integer
            Return V("GetUserPreferenceInteger(" & pref & "," & prefOption & ")")
        End Function

        Public Function HideFeatureManager(hide As Object) As Boolean
            SetV("FeatureManagerHidden", hide)
            SldWorks.Log.Add("HideFeatureManager " & hide)
            Return True
        End Function

        ''' <summary>Selects a component by name; a drawing names it with its view, "Part-1@Drawing View1".</summary>
        Public Function SelectByID2(name As Object, type As Object, x As Object, y As Object, z As Object, append As Object, mark As Object, callout As Object, selectOption As Object) As Boolean
            ' Only components are found, by an exact match on Name2 below the chosen view or the
            ' document. The type, the x, y, z point, the mark and the select option are only
            ' logged or dropped, unlike SolidWorks, which selects any entity of the given type and
            ' can pick by point.
            Dim compName = CStr(name), data As New SelectData()
            If TypeOf Parent Is DrawingDoc AndAlso compName.Contains("@") Then
                data.View = ViewNamed(Parent, compName.Substring(compName.LastIndexOf("@") + 1))
                compName = compName.Substring(0, compName.LastIndexOf("@"))
            End If
            Dim comp = Descendants(If(CType(data.View, SwObject), Parent)).OfType(Of Component2)().FirstOrDefault(Function(c) c.Name2 = compName)
            SldWorks.Log.Add("SelectByID2 " & name & " " & type)
            If comp Is Nothing Then Return False
            Return comp.Select4(append, data, False)
        End Function
    End Class

    Partial Public Class SelectData
        Inherits SwObject

        Public Property View As View
            Get
                Return V("View")
            End Get
            Set(value As View)
                SetV("View", value)
            End Set
        End Property
    End Class

    Partial Public Class SelectionMgr
        Inherits SwObject

        Public Function CreateSelectData() As SelectData
            Return New SelectData()
        End Function

        Public Function GetSelectedObject6(index As Integer, mark As Object) As Object
            ' The mark is ignored here and in GetSelectedObjectCount2, so every held and added
            ' selection counts; in SolidWorks a mark other than -1 limits them to selections made
            ' with that mark.
            Return Items().ElementAtOrDefault(index - 1)
        End Function

        Public Function GetSelectedObjectCount2(mark As Object) As Integer
            Return Items().Count
        End Function

        Public Function GetSelectedObjectType3(index As Integer, mark As Object) As Integer
            ' The type comes from a held array by position, not from the selected object. An
            ' object added by Select4 or SelectByID2 beyond the held entries finds no element, and
            ' the resulting Nothing becomes 0 as an Integer.
            Return VAt("GetSelectedObjectType3", index - 1)
        End Function

        Public Function GetSelectedObjectsDrawingView2(index As Integer, mark As Object) As View
            ' Like the type, the view comes from a held list of view names by position, so an
            ' object selected during the run gives Nothing here.
            Return ViewNamed(Me, VAt("GetSelectedObjectsDrawingView2", index - 1))
        End Function
    End Class

    Partial Public Class TreeControlItem
        Inherits SwObject

        Public Function GetFirstChild() As TreeControlItem
            Return FirstKid(Of TreeControlItem)()
        End Function

        Public Function GetNext() As TreeControlItem
            Return NextSibling()
        End Function

        Public Function [Object]() As Object
            Return Children.FirstOrDefault(Function(c) Not TypeOf c Is TreeControlItem)
        End Function

        Public ReadOnly Property ObjectType As Integer
            Get
                Return V("ObjectType")
            End Get
        End Property
    End Class

    Partial Public Class View
        Inherits SwObject

        Public Function GetAnnotationCount() As Integer
            Return V("GetAnnotationCount")
        End Function

        Public Function GetArcCount() As Integer
            Return V("GetArcCount")
        End Function

        Public Function GetArcs4() As Object
            Return V("GetArcs4")
        End Function

        Public Function GetBaseView() As View
            Return ViewNamed(Me, V("GetBaseView"))
        End Function

        Public Function GetBreakLineCount2(ByRef Size As Integer) As Integer
            Size = V("GetBreakLineCount2.Size")
            Return V("GetBreakLineCount2")
        End Function

        Public Function GetBreakLineInfo2() As Object
            Return V("GetBreakLineInfo2")
        End Function

        Public Function GetCenterLineSketch() As Sketch
            Return Kids(Of Sketch)().FirstOrDefault(Function(s) s.Name = "CenterLine")
        End Function

        Public Function GetDetailCircleCount2(ByRef NumStyles As Integer) As Integer
            NumStyles = V("GetDetailCircleCount2.NumStyles")
            Return Kids(Of DetailCircle)().Count
        End Function

        Public Function GetDetailCircles() As Object
            Return KidArray(Of DetailCircle)()
        End Function

        Public Function GetDimensionCount4() As Integer
            Return V("GetDimensionCount4")
        End Function

        Public Function GetDimensionDisplayInfo5() As Object
            Return V("GetDimensionDisplayInfo5")
        End Function

        Public Function GetDimensionInfo6() As Object
            Return V("GetDimensionInfo6")
        End Function

        Public Function GetDisplayDimensions() As Object
            Return KidArray(Of DisplayDimension)()
        End Function

        Public Function GetDisplayEdgesInShadedMode() As Boolean
            Return V("GetDisplayEdgesInShadedMode")
        End Function

        Public Function GetDisplayMode2() As Integer
            Return V("GetDisplayMode2")
        End Function

        Public Function GetEllipseCount() As Integer
            Return V("GetEllipseCount")
        End Function

        Public Function GetEllipses5() As Object
            Return V("GetEllipses5")
        End Function

        Public Function GetFaceHatchCount() As Integer
            Return Kids(Of FaceHatch)().Count
        End Function

        Public Function GetFaceHatches() As Object
            Return KidArray(Of FaceHatch)()
        End Function

        Public Function GetFacettedHlrDisplay() As Boolean
            Return V("GetFacettedHlrDisplay")
        End Function

        Public Function GetFirstCThread() As CThread
            Return FirstKid(Of CThread)()
        End Function

        Public Function GetFirstCenterMark() As CenterMark
            Return FirstKid(Of CenterMark)()
        End Function

        Public Function GetFirstDatumOrigin() As DatumOrigin
            Return FirstKid(Of DatumOrigin)()
        End Function

        Public Function GetFirstDatumTag() As DatumTag
            Return FirstKid(Of DatumTag)()
        End Function

        Public Function GetFirstDatumTargetSym() As DatumTargetSym
            Return FirstKid(Of DatumTargetSym)()
        End Function

        Public Function GetFirstGTOL() As Gtol
            Return FirstKid(Of Gtol)()
        End Function

        Public Function GetFirstMultiJogLeader() As MultiJogLeader
            Return FirstKid(Of MultiJogLeader)()
        End Function

        Public Function GetFirstNote() As Note
            Return FirstKid(Of Note)()
        End Function

        Public Function GetFirstSFSymbol() As SFSymbol
            Return FirstKid(Of SFSymbol)()
        End Function

        Public Function GetFirstTableAnnotation() As TableAnnotation
            Return FirstKid(Of TableAnnotation)()
        End Function

        Public Function GetFirstWeldSymbol() As WeldSymbol
            Return FirstKid(Of WeldSymbol)()
        End Function

        Public Function GetLineCount2(crossHatchOption As Object) As Integer
            ' The cross-hatch option is ignored here, in GetLines4 and in both
            ' GetPolyLinesAndCurves members; SolidWorks uses it to include, exclude or keep only
            ' cross-hatch lines.
            Return V("GetLineCount2")
        End Function

        Public Function GetLines4(crossHatchOption As Object) As Object
            Return V("GetLines4")
        End Function

        Public Function GetName2() As String
            Return CStr(If(V("GetName2"), Name))
        End Function

        Public Function GetNextView() As View
            Return NextSibling()
        End Function

        ''' <summary>The view's edges as held, then its tangent edges (held as TangentPolyLinesAndCurves) unless
        ''' SetDisplayTangentEdges2(0) hid them; else those of its shown components (ShownParts), one after another.</summary>
        Public Function GetPolyLinesAndCurves(crossHatchOption As Object) As Object
            Dim parts = ShownParts()
            If parts.Count = 0 OrElse Values.ContainsKey("GetPolyLinesAndCurves") Then
                If Not TangentShown() Then Return V("GetPolyLinesAndCurves")
                Return If(TryCast(V("GetPolyLinesAndCurves"), Object()), {}).Concat(DirectCast(V("TangentPolyLinesAndCurves"), Object())).ToArray()
            End If
            Return parts.SelectMany(Function(c) DirectCast(c.V("GetPolyLinesAndCurves"), Object())).ToArray()
        End Function

        Public Function GetPolyLinesAndCurvesCount(CrossHatchOption As Short, ByRef PointCount As Integer) As Integer
            Dim parts = ShownParts()
            If parts.Count = 0 OrElse Values.ContainsKey("GetPolyLinesAndCurvesCount") Then
                PointCount = V("GetPolyLinesAndCurvesCount.PointCount")
                If Not TangentShown() Then Return V("GetPolyLinesAndCurvesCount")
                PointCount += CInt(V("TangentPolyLinesAndCurvesCount.PointCount"))
                Return CInt(V("GetPolyLinesAndCurvesCount")) + CInt(V("TangentPolyLinesAndCurvesCount"))
            End If
            PointCount = parts.Sum(Function(c) CInt(c.V("GetPolyLinesAndCurvesCount.PointCount")))
            Return parts.Sum(Function(c) CInt(c.V("GetPolyLinesAndCurvesCount")))
        End Function

        Private Function TangentShown() As Boolean
            Return Values.ContainsKey("TangentPolyLinesAndCurves") AndAlso Not Equals(V("TangentEdges"), 0)
        End Function

        ''' <summary>The components below the view (drawing components, or the referenced assembly's tree) that hold
        ''' edges of their own and are shown (Visible = swComponentVisible): hidden ones give no edges, as in SolidWorks.</summary>
        Private Function ShownParts() As List(Of Component2)
            Return Descendants(Me).OfType(Of Component2)().Where(Function(c) c.Values.ContainsKey("GetPolyLinesAndCurves") AndAlso c.Visible = 1).ToList()
        End Function

        Public Function GetReferencedModelName() As String
            Return CStr(If(V("GetReferencedModelName"), ""))
        End Function

        Public Function GetSection() As DrSection
            Return FirstKid(Of DrSection)()
        End Function

        Public Function GetSectionLineCount2(ByRef Size As Integer) As Integer
            Size = V("GetSectionLineCount2.Size")
            Return V("GetSectionLineCount2")
        End Function

        Public Function GetSectionLineInfo2() As Object
            Return V("GetSectionLineInfo2")
        End Function

        Public Function GetSectionLineStrings() As Object
            Return V("GetSectionLineStrings")
        End Function

        Public Function GetSketch() As Sketch
            Return Kids(Of Sketch)().FirstOrDefault(Function(s) s.Name <> "CenterLine")
        End Function

        Public Function GetSplines3() As Object
            Return V("GetSplines3")
        End Function

        Public Function GetUseParentDisplayMode() As Boolean
            Return V("GetUseParentDisplayMode")
        End Function

        Public Function GetViewXform() As Object
            Return V("GetViewXform")
        End Function

        Public Function GetVisible() As Boolean
            Return If(V("GetVisible"), True)
        End Function

        Public Function GetVisibleComponentCount() As Integer
            Return Kids(Of Component2)().Count
        End Function

        Public Function GetVisibleComponents() As Object
            Return KidArray(Of Component2)()
        End Function

        Public Function GetVisibleEntities2(component As Component2, entityType As Integer) As Object
            ' The view and entityType are both ignored: every Edge held below the component comes
            ' back, whatever its type and whether or not this view shows it. In SolidWorks only
            ' the entities of the given type that are visible in this view are returned.
            Return component.KidArray(Of Edge)()
        End Function

        Public Function GetVisibleEntityCount2(component As Component2, entityType As Integer) As Integer
            Return component.Kids(Of Edge)().Count
        End Function

        Public Function GetXform() As Object
            Return V("GetXform")
        End Function

        Public Function IsBroken() As Boolean
            Return V("IsBroken")
        End Function

        Public Function IsModelBreakState() As Boolean
            Return V("IsModelBreakState")
        End Function

        Public ReadOnly Property ReferencedDocument As ModelDoc2
            Get
                Return FirstKid(Of ModelDoc2)()
            End Get
        End Property

        Public ReadOnly Property RootDrawingComponent As DrawingComponent
            Get
                Return FirstKid(Of DrawingComponent)()
            End Get
        End Property

        Public ReadOnly Property ScaleRatio As Object
            Get
                Return V("ScaleRatio")
            End Get
        End Property

        Public Function SetDisplayMode3(useParent As Object, mode As Object, facetedHlr As Object, edgesInShadedMode As Object) As Boolean
            SetV("GetUseParentDisplayMode", useParent) : SetV("GetDisplayMode2", mode) : SetV("GetFacettedHlrDisplay", facetedHlr) : SetV("GetDisplayEdgesInShadedMode", edgesInShadedMode)
            SldWorks.Log.Add("SetDisplayMode3 " & Name & " " & mode)
            Return True
        End Function

        Public Function SetDisplayTangentEdges2(mode As Object) As Boolean
            SetV("TangentEdges", mode)
            SldWorks.Log.Add("SetDisplayTangentEdges2 " & Name & " " & mode)
            Return True
        End Function

        Public ReadOnly Property [Type] As Integer
            Get
                Return V("Type")
            End Get
        End Property
    End Class

End Namespace
