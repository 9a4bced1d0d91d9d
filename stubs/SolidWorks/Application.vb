' Stand-in for the SolidWorks API: the application object (SldWorks) with its open documents, events,
' messages, progress bar, popup menus and task pane, and the few objects it hands out. What the add-in
' does to SolidWorks is recorded in SldWorks.Log and kept queryable in the public lists.
Imports System.Collections.Generic
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    ' The application's events. SolidWorks' handlers return an Integer; Visual Basic events cannot, so
    ' these are Subs and an add-in's Function handlers attach through relaxed delegates.
    Public Delegate Sub DSldWorksEvents_ActiveDocChangeNotifyEventHandler()
    Public Delegate Sub DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler()
    Public Delegate Sub DSldWorksEvents_DocumentLoadNotify2EventHandler(docTitle As String, docPath As String)
    Public Delegate Sub DSldWorksEvents_FileNewNotify2EventHandler(newDoc As Object, docType As Integer, templateName As String)
    Public Delegate Sub DSldWorksEvents_FileOpenPostNotifyEventHandler(FileName As String)

    Partial Public Class SldWorks
        Inherits SwObject

        ''' <summary>What the add-in did to SolidWorks, one line per call, in order.</summary>
        Public Shared ReadOnly Log As New List(Of String)

        ''' <summary>The open documents, in the order they were opened or made.</summary>
        Public ReadOnly Documents As New List(Of ModelDoc2)
        ''' <summary>User preference strings (swUserPreferenceStringValue_e code to value) the host sets.</summary>
        Public ReadOnly UserPreferenceStrings As New Dictionary(Of Integer, String)
        ''' <summary>The items of the third-party popup menus: Name, and RegisterID, DocType, Callback, Enable, Hint, ToolTip, Bitmap, ItemType values.</summary>
        Public ReadOnly PopupMenuItems As New List(Of SwObject)
        Public ReadOnly TaskpaneViews As New List(Of TaskpaneView)
        Private ReadOnly mainFrame As New Frame()
        Public Property Environment As New Environment()
        Public Property ExecutablePath As String = AppDomain.CurrentDomain.BaseDirectory & "Kernel"
        Public Property Visible As Boolean
        Public Property ActiveDoc As ModelDoc2
        Public CommandManager As ICommandManager
        Public CallbackObject As Object
        Private popupMenuCount As Integer
        Private newDocuments As Integer

        Public Event ActiveDocChangeNotify As DSldWorksEvents_ActiveDocChangeNotifyEventHandler
        Public Event ActiveModelDocChangeNotify As DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler
        Public Event DocumentLoadNotify2 As DSldWorksEvents_DocumentLoadNotify2EventHandler
        Public Event FileNewNotify2 As DSldWorksEvents_FileNewNotify2EventHandler
        Public Event FileOpenPostNotify As DSldWorksEvents_FileOpenPostNotifyEventHandler

        ''' <summary>Runs the named method of the add-in's callback object, as SolidWorks does when a user clicks an item.</summary>
        Public Function RunCallback(name As String) As Object
            Log.Add("RunCallback " & name)
            Return CallByName(CallbackObject, name, CallType.Method)
        End Function

        ''' <summary>
        ''' The instance and cookie are ignored here: the callback object is only stored (a later
        ''' call replaces it), and the result is always True.
        ''' </summary>
        Public Function SetAddinCallbackInfo2(instance As Long, callbackObj As Object, cookie As Integer) As Boolean
            CallbackObject = callbackObj
            Return True
        End Function

        ''' <summary>
        ''' The cookie is ignored, so every caller gets the same command manager.
        ''' </summary>
        Public Function GetCommandManager(cookie As Integer) As ICommandManager
            If CommandManager Is Nothing Then CommandManager = New ICommandManager()
            Return CommandManager
        End Function

        Public Function GetOpenDocSpec(fileName As String) As DocumentSpecification
            Dim spec As New DocumentSpecification()
            spec.FileName = fileName
            Return spec
        End Function

        ''' <summary>Reads the drawing text file the specification names; Nothing when there is no such file.</summary>
        Public Function OpenDoc7(spec As DocumentSpecification) As ModelDoc2
            If Not System.IO.File.Exists(spec.FileName) Then Return Nothing
            Dim doc = TryCast(DrawingFile.Load(spec.FileName), ModelDoc2)
            If doc Is Nothing Then Return Nothing
            doc.PathName = spec.FileName
            Log.Add("OpenDoc7 " & spec.FileName)
            Open(doc)
            RaiseEvent FileOpenPostNotify(spec.FileName)
            RaiseEvent DocumentLoadNotify2(doc.GetTitle(), spec.FileName)
            Return doc
        End Function

        ''' <summary>Makes a new part, assembly or drawing from a template (by its extension).</summary>
        Public Function NewDocument(templateName As String, paperSize As Integer, width As Double, height As Double) As Object
            ' Only the template's extension is used here. No template file is read, and paperSize,
            ' width and height are ignored. An extension other than .asmdot or .drwdot gives a
            ' part.
            Dim doc As ModelDoc2
            newDocuments += 1
            Select Case LCase(System.IO.Path.GetExtension(templateName))
                Case ".asmdot" : doc = New AssemblyDoc With {.Name = "Assem" & newDocuments}
                Case ".drwdot" : doc = New DrawingDoc With {.Name = "Draw" & newDocuments}
                Case Else : doc = New PartDoc With {.Name = "Part" & newDocuments}
            End Select
            Log.Add("NewDocument " & templateName & " " & doc.GetTitle())
            Open(doc)
            RaiseEvent FileNewNotify2(doc, doc.GetType(), templateName)
            Return doc
        End Function

        ''' <summary>
        ''' Every opened or new document is appended and made active here. Opening a file that is
        ''' already open adds it again instead of returning the open one.
        ''' </summary>
        Private Sub Open(doc As ModelDoc2)
            doc.App = Me
            If doc.GetFirstModelView() Is Nothing Then doc.AddKid(New ModelView With {.TypeName = "ModelView"})
            Documents.Add(doc)
            ActiveDoc = doc
            RaiseEvent ActiveDocChangeNotify()
            RaiseEvent ActiveModelDocChangeNotify()
        End Sub

        Public Function GetFirstDocument() As ModelDoc2
            Return Documents.FirstOrDefault()
        End Function

        Public Sub QuitDoc(title As String)
            Log.Add("QuitDoc " & title)
            Close(title)
        End Sub

        Public Sub CloseDoc(title As String)
            Log.Add("CloseDoc " & title)
            Close(title)
        End Sub

        Private Sub Close(title As String)
            For Each doc In Documents.FindAll(Function(d) d.GetTitle() = title)
                Documents.Remove(doc)
                doc.NotifyClosed()
            Next
            If ActiveDoc IsNot Nothing AndAlso Not Documents.Contains(ActiveDoc) Then
                ActiveDoc = Documents.LastOrDefault()
                RaiseEvent ActiveDocChangeNotify()
                RaiseEvent ActiveModelDocChangeNotify()
            End If
        End Sub

        Public Function GetUserPreferenceStringValue(pref As Integer) As String
            Dim value As String = ""
            UserPreferenceStrings.TryGetValue(pref, value)
            Return value
        End Function

        Public Function Frame() As Frame
            Return mainFrame
        End Function

        Public Function GetExecutablePath() As String
            Return ExecutablePath
        End Function

        Public Function GetEnvironment() As Environment
            Return Environment
        End Function

        Public Function GetMathUtility() As MathUtility
            Return New MathUtility()
        End Function

        Public Function GetUserProgressBar(ByRef ProgressBar As UserProgressBar) As Boolean
            ProgressBar = New UserProgressBar()
            Return True
        End Function

        Public Sub SendMsgToUser(message As String)
            Log.Add("SendMsgToUser " & message)
        End Sub

        Public Function SendMsgToUser2(message As String, icon As Integer, buttons As Integer) As Integer
            Log.Add("SendMsgToUser2 " & message)
            Return 0 ' no box is shown, so no button is hit
        End Function

        Public Function RegisterThirdPartyPopupMenu() As Integer
            popupMenuCount += 1
            Log.Add("RegisterThirdPartyPopupMenu " & popupMenuCount)
            Return popupMenuCount
        End Function

        Public Function AddItemToThirdPartyPopupMenu2(registerId As Integer, docType As Integer, item As String, identifier As Integer, callbackFunction As String, enableFunction As String, hintString As String, toolTip As String, bitmapFileName As String, menuItemTypeOption As Integer) As Boolean
            Dim entry As New SwObject With {.TypeName = "PopupMenuItem", .Name = item}
            entry.SetV("RegisterID", registerId) : entry.SetV("DocType", docType) : entry.SetV("Callback", callbackFunction)
            entry.SetV("Enable", enableFunction) : entry.SetV("Hint", hintString) : entry.SetV("ToolTip", toolTip)
            entry.SetV("Bitmap", bitmapFileName) : entry.SetV("ItemType", menuItemTypeOption)
            PopupMenuItems.Add(entry)
            Log.Add("AddItemToThirdPartyPopupMenu2 " & registerId & " " & item & " " & callbackFunction)
            Return True
        End Function

        Public Function ShowThirdPartyPopupMenu(registerId As Integer, x As Integer, y As Integer) As Boolean
            Log.Add("ShowThirdPartyPopupMenu " & registerId & " at " & x & "," & y)
            ' No menu is shown here. The result only says whether any item has been added under
            ' that register ID.
            Return PopupMenuItems.Exists(Function(i) i.V("RegisterID") = registerId)
        End Function

        Public Function CreateTaskpaneView3(iconPaths As Object, toolTip As String) As TaskpaneView
            Dim view As New TaskpaneView With {.Name = toolTip, .App = Me}
            view.SetV("Icons", iconPaths)
            TaskpaneViews.Add(view)
            Log.Add("CreateTaskpaneView3 " & toolTip)
            Return view
        End Function
    End Class

    ''' <summary>The window SolidWorks has the task pane show (a control found by its handle).</summary>
    Partial Public Class TaskpaneView
        Inherits SwObject

        Public App As SldWorks
        Public Control As System.Windows.Forms.Control

        Public Function DisplayWindowFromHandlex64(handle As Long) As Boolean
            Control = System.Windows.Forms.Control.FromHandle(New IntPtr(handle))
            If Control Is Nothing Then Return False
            ' The window is not embedded in a task pane here. A form is shown as its own window,
            ' and any other control is only looked up.
            If TypeOf Control Is System.Windows.Forms.Form Then Control.Show()
            SldWorks.Log.Add("DisplayWindowFromHandlex64 " & Name & " " & Control.Name)
            Return True
        End Function

        Public Function DeleteView() As Boolean
            ' The view is only taken out of the list here. A form shown for it is closed, and any
            ' other control is left as it is.
            If TypeOf Control Is System.Windows.Forms.Form Then DirectCast(Control, System.Windows.Forms.Form).Close()
            App.TaskpaneViews.Remove(Me)
            SldWorks.Log.Add("DeleteView " & Name)
            Return True
        End Function
    End Class

    Partial Public Class UserProgressBar
        Inherits SwObject

        Public Function Start(lowerBound As Integer, upperBound As Integer, title As String) As Boolean
            SetV("Range", New Object() {lowerBound, upperBound}) : SetV("Title", title)
            SldWorks.Log.Add("ProgressBar.Start " & lowerBound & "-" & upperBound & " " & title)
            Return True
        End Function

        Public Function UpdateProgress(position As Integer) As Integer
            SetV("Position", position)
            SldWorks.Log.Add("ProgressBar.UpdateProgress " & position)
            Return 0
        End Function

        Public Function UpdateTitle(title As String) As Boolean
            SetV("Title", title)
            SldWorks.Log.Add("ProgressBar.UpdateTitle " & title)
            Return True
        End Function

        Public Sub [End]()
            SldWorks.Log.Add("ProgressBar.End")
        End Sub
    End Class

    Partial Public Class IFrame
        Inherits SwObject

        ''' <summary>The popup menu items added to the frame: Name (hint), and DocType, SelectType, Callback, Enable, Icons values.</summary>
        Public ReadOnly MenuPopupItems As New List(Of SwObject)

        Public Function AddMenuPopupIcon3(docType As Integer, selectType As Integer, hintString As String, identifier As Integer, callbackFunction As String, enableMethod As String, customNames As String, imageList As Object) As Boolean
            Dim entry As New SwObject With {.TypeName = "MenuPopupIcon", .Name = hintString}
            entry.SetV("DocType", docType) : entry.SetV("SelectType", selectType) : entry.SetV("Callback", callbackFunction)
            entry.SetV("Enable", enableMethod) : entry.SetV("Icons", imageList)
            MenuPopupItems.Add(entry)
            SldWorks.Log.Add("AddMenuPopupIcon3 " & hintString & " " & callbackFunction)
            Return True
        End Function
    End Class

    Partial Public Class Frame
        Inherits IFrame

        ''' <summary>The main window handle; there is no SolidWorks window here.</summary>
        Public Function GetHWnd() As Integer
            Return 0
        End Function
    End Class

    ''' <summary>A sketch segment's kind: its swSketchSegments_e code (by class), not .NET's type.</summary>
    Partial Public Class ISketchSegment
        Inherits SwObject

        Public Shadows Function [GetType]() As Integer
            If TypeOf Me Is SketchLine Then Return swSketchSegments_e.swSketchLINE
            If TypeOf Me Is SketchArc Then Return swSketchSegments_e.swSketchARC
            If TypeOf Me Is SketchEllipse Then Return swSketchSegments_e.swSketchELLIPSE
            If TypeOf Me Is SketchSpline Then Return swSketchSegments_e.swSketchSPLINE
            If TypeOf Me Is SketchText Then Return swSketchSegments_e.swSketchTEXT
            If TypeOf Me Is SketchParabola Then Return swSketchSegments_e.swSketchPARABOLA
            Return V("GetType")
        End Function
    End Class

    Partial Public Class AttributeDef
        Inherits SwObject
    End Class

    Partial Public Class GtolParameter
        Inherits SwObject
    End Class

End Namespace
