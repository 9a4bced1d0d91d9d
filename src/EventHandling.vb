Imports SolidWorks.Interop.sldworks

Partial Public Class MD3DOutMAddIn

    ' The SolidWorks event handlers as delegates, each made once, so that RemoveHandler removes the
    ' very delegate AddHandler added.
    Private activeDocChangeNotify As DSldWorksEvents_ActiveDocChangeNotifyEventHandler = AddressOf SldWorks_ActiveDocChangeNotify
    Private documentLoadNotify2 As DSldWorksEvents_DocumentLoadNotify2EventHandler = AddressOf SldWorks_DocumentLoadNotify2
    Private fileNewNotify2 As DSldWorksEvents_FileNewNotify2EventHandler = AddressOf SldWorks_FileNewNotify2
    Private activeModelDocChangeNotify As DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler = AddressOf SldWorks_ActiveModelDocChangeNotify
    Private fileOpenPostNotify As DSldWorksEvents_FileOpenPostNotifyEventHandler = AddressOf SldWorks_FileOpenPostNotify

    Private Sub AttachSWEvents()
        AddHandler iSwApp.ActiveDocChangeNotify, activeDocChangeNotify
        AddHandler iSwApp.DocumentLoadNotify2, documentLoadNotify2
        AddHandler iSwApp.FileNewNotify2, fileNewNotify2
        AddHandler iSwApp.ActiveModelDocChangeNotify, activeModelDocChangeNotify
        AddHandler iSwApp.FileOpenPostNotify, fileOpenPostNotify
    End Sub

    Private Sub DetachSWEvents()
        RemoveHandler iSwApp.ActiveDocChangeNotify, activeDocChangeNotify
        RemoveHandler iSwApp.DocumentLoadNotify2, documentLoadNotify2
        RemoveHandler iSwApp.FileNewNotify2, fileNewNotify2
        RemoveHandler iSwApp.ActiveModelDocChangeNotify, activeModelDocChangeNotify
        RemoveHandler iSwApp.FileOpenPostNotify, fileOpenPostNotify
    End Sub

End Class

''' <summary>
''' Listens to one open document for the add-in. When SolidWorks destroys the document, the handler
''' unhooks itself and the add-in takes the document out of its open documents table.
''' </summary>
Public MustInherit Class DocumentEventHandler

    Protected iSwApp As SldWorks
    Protected userAddin As MD3DOutMAddIn
    Protected document As ModelDoc2

    Public Sub Init(sw As SldWorks, addin As MD3DOutMAddIn, doc As ModelDoc2)
        iSwApp = sw
        userAddin = addin
        document = doc
    End Sub

    Public MustOverride Sub AttachEventHandlers()

    ''' <summary>Each kind unhooks its document's events, then calls this to leave the add-in's table.</summary>
    Public Overridable Sub DetachEventHandlers()
        userAddin.DetachModelEventHandler(document)
    End Sub

    ''' <summary>The document's model views (windows) that this handler is connected to.</summary>
    Public ReadOnly ModelViews As New List(Of ModelView)

    Public Sub ConnectModelViews()
        Dim view As ModelView = document.GetFirstModelView()
        Do While view IsNot Nothing
            If Not ModelViews.Contains(view) Then ModelViews.Add(view)
            view = view.GetNext()
        Loop
    End Sub

    ''' <summary>DestroyNotify2 of any kind of document: the document is closing.</summary>
    Protected Function DocumentDestroyNotify2(ByVal destroyType As Integer) As Integer
        DetachEventHandlers()
        Return 0
    End Function

End Class

Public Class PartEventHandler
    Inherits DocumentEventHandler

    Private destroyNotify2 As DPartDocEvents_DestroyNotify2EventHandler = AddressOf DocumentDestroyNotify2

    Public Overrides Sub AttachEventHandlers()
        AddHandler CType(document, PartDoc).DestroyNotify2, destroyNotify2
    End Sub

    Public Overrides Sub DetachEventHandlers()
        RemoveHandler CType(document, PartDoc).DestroyNotify2, destroyNotify2
        MyBase.DetachEventHandlers()
    End Sub

End Class

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler

    Private destroyNotify2 As DAssemblyDocEvents_DestroyNotify2EventHandler = AddressOf DocumentDestroyNotify2

    Public Overrides Sub AttachEventHandlers()
        AddHandler CType(document, AssemblyDoc).DestroyNotify2, destroyNotify2
    End Sub

    Public Overrides Sub DetachEventHandlers()
        RemoveHandler CType(document, AssemblyDoc).DestroyNotify2, destroyNotify2
        MyBase.DetachEventHandlers()
    End Sub

End Class

Public Class DrawingEventHandler
    Inherits DocumentEventHandler

    Private destroyNotify2 As DDrawingDocEvents_DestroyNotify2EventHandler = AddressOf DocumentDestroyNotify2

    Public Overrides Sub AttachEventHandlers()
        AddHandler CType(document, DrawingDoc).DestroyNotify2, destroyNotify2
    End Sub

    Public Overrides Sub DetachEventHandlers()
        RemoveHandler CType(document, DrawingDoc).DestroyNotify2, destroyNotify2
        MyBase.DetachEventHandlers()
    End Sub

End Class
