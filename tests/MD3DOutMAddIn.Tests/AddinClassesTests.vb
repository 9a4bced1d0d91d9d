' Each test builds a new SldWorks, connects a new add-in with ConnectToSW, and drives it the way
' SolidWorks would: opening, creating and closing documents, or pressing buttons on its
' PropertyManager page. It then checks the add-in's OpenDocumentsTable, the handlers it holds, or
' the page's controls.
Imports System.IO
Imports MD3DOutMAddIn
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>The add-in's document event handlers and its PropertyManager page, as SolidWorks drives them.</summary>
Public Class AddinClassesTests

    ''' <summary>
    ''' Writes a one-line drawing file named after the title into the temp folder and opens it with
    ''' OpenDoc7, so calling it twice with the same title overwrites the first file.
    ''' </summary>
    Private Shared Function OpenDrawing(sw As SldWorks, title As String) As ModelDoc2
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), title & ".txt")
        File.WriteAllText(path, "DrawingDoc " & title & vbLf)
        Return sw.OpenDoc7(sw.GetOpenDocSpec(path))
    End Function

    <Fact>
    Public Sub OpenedAndNewDocumentsGetHandlersUntilTheyClose()
        Dim sw As New SldWorks()
        Dim addin As New MD3DOutMAddIn.MD3DOutMAddIn()
        addin.ConnectToSW(sw, 1)

        Dim drawing = OpenDrawing(sw, "handled")
        Dim part = sw.NewDocument("part.prtdot", 0, 0, 0)
        ' The table maps each document to a handler chosen by its kind: the drawing gets a
        ' DrawingEventHandler and the part a PartEventHandler.
        Assert.IsType(Of DrawingEventHandler)(addin.OpenDocumentsTable(drawing))
        Assert.IsType(Of PartEventHandler)(addin.OpenDocumentsTable(part))

        sw.QuitDoc(drawing.GetTitle())
        ' Closing the drawing removes only its entry; the part's handler stays in the table.
        Assert.False(addin.OpenDocumentsTable.Contains(drawing))
        Assert.True(addin.OpenDocumentsTable.Contains(part))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub RescanConnectsTheViewsOfADocumentAlreadyHandled()
        Dim sw As New SldWorks()
        Dim addin As New MD3DOutMAddIn.MD3DOutMAddIn()
        addin.ConnectToSW(sw, 1)
        Dim part As ModelDoc2 = sw.NewDocument("part.prtdot", 0, 0, 0)
        Dim handler As DocumentEventHandler = addin.OpenDocumentsTable(part)
        ' The handler starts with no model views; creating another document makes the add-in fill
        ' them in, and the part's first view must then be the single entry, compared by identity.
        Assert.Empty(handler.ModelViews)

        sw.NewDocument("other.prtdot", 0, 0, 0)
        Assert.Same(part.GetFirstModelView(), Assert.Single(handler.ModelViews))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub DisconnectFromSWLeavesDocumentsOpenedAfterwardsUnhandled()
        Dim sw As New SldWorks()
        Dim addin As New MD3DOutMAddIn.MD3DOutMAddIn()
        addin.ConnectToSW(sw, 1)
        OpenDrawing(sw, "before")

        addin.DisconnectFromSW()
        ' Disconnecting empties the table, and the later OpenDrawing must not add an entry.
        Assert.Equal(0, addin.OpenDocumentsTable.Count)
        OpenDrawing(sw, "after")
        Assert.Equal(0, addin.OpenDocumentsTable.Count)
    End Sub

    <Fact>
    Public Sub PageButtonsToggleTheTextBoxes()
        Dim sw As New SldWorks()
        Dim addin As New MD3DOutMAddIn.MD3DOutMAddIn()
        addin.ConnectToSW(sw, 1)
        sw.RunCallback("ShowPMP")

        ' The page is the one Show2 made current; PressButton throws unless this page is the shown
        ' one.
        Dim page = sw.ShownPropertyManagerPage
        ' Both lists keep the order in which the controls were added to the page.
        Dim texts = page.Controls.OfType(Of PropertyManagerPageTextbox)().ToList()
        Dim buttons = page.Controls.OfType(Of PropertyManagerPageButton)().ToList()
        ' The first button hides the first text box and leaves the second enabled; the second
        ' button disables the second box; pressing the first button again shows the first box
        ' again, so each button toggles its box.
        page.PressButton(buttons(0).ID)
        Assert.False(texts(0).Visible)
        Assert.True(texts(1).Enabled)
        page.PressButton(buttons(1).ID)
        Assert.False(texts(1).Enabled)
        page.PressButton(buttons(0).ID)
        Assert.True(texts(0).Visible)
        addin.DisconnectFromSW()
    End Sub

End Class
