' Stands in for the drafting application (a separate host program that can't be had here), which the
' add-in reaches through COM as "MDrafWin.application" and calls late-bound. Every instance shares one
' running application's state (Shared fields), as the one running program would.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("MDrafWin.application")>
Public Class DraftApplication
    ''' <summary>The open documents, oldest first.</summary>
    Public Shared ReadOnly Documents As New List(Of DraftDocument)
    ''' <summary>The active document, or Nothing.</summary>
    Public Shared Property Active As DraftDocument
    ''' <summary>True while the application runs a command of its own; cmdEnable then answers False.</summary>
    Public Shared Property Busy As Boolean
    ''' <summary>The files that documents were saved to (SavePic), in order.</summary>
    Public Shared ReadOnly Saved As New List(Of String)
    Private Shared mVisible As Boolean
    Private Shared mEnable As Boolean = True
    Private Shared mLeft, mTop As Integer
    Private Shared mWidth As Integer = 1024, mHeight As Integer = 768

    ''' <summary>Back to a freshly started application: no documents, not busy, hidden, enabled.</summary>
    Public Shared Sub Reset()
        Documents.Clear()
        Active = Nothing
        Busy = False
        Saved.Clear()
        mVisible = False
        mEnable = True
        mLeft = 0 : mTop = 0 : mWidth = 1024 : mHeight = 768
    End Sub

    Public Property Visible As Boolean
        Get
            Return mVisible
        End Get
        Set(value As Boolean)
            mVisible = value
        End Set
    End Property

    Public Property Enable As Boolean
        Get
            Return mEnable
        End Get
        Set(value As Boolean)
            mEnable = value
        End Set
    End Property

    Public ReadOnly Property cmdEnable As Boolean
        Get
            Return Not Busy
        End Get
    End Property

    Public Property Left As Integer
        Get
            Return mLeft
        End Get
        Set(value As Integer)
            mLeft = value
        End Set
    End Property

    Public Property Top As Integer
        Get
            Return mTop
        End Get
        Set(value As Integer)
            mTop = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return mWidth
        End Get
        Set(value As Integer)
            mWidth = value
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return mHeight
        End Get
        Set(value As Integer)
            mHeight = value
        End Set
    End Property

    Public ReadOnly Property DocCount As Integer
        Get
            Return Documents.Count
        End Get
    End Property

    Public ReadOnly Property ActiveDocument As DraftDocument
        Get
            Return Active
        End Get
    End Property

    ''' <summary>Opens an empty document and makes it the active one.</summary>
    Public Function NewDocument() As DraftDocument
        Dim doc As New DraftDocument
        Documents.Add(doc)
        Active = doc
        Return doc
    End Function

    ''' <summary>Opens a file written by SavePic into a new, active document.</summary>
    Public Function OpenFile(path As String) As Boolean
        Dim doc = NewDocument()
        doc.Path = path
        doc.DB.Append(DraftDB.ReadEntities(File.ReadAllLines(path)), 0, 0)
        Return True
    End Function

    Public Function NewPropArray() As PropArray
        Return New PropArray
    End Function

    ''' <summary>Centre and radius of the circle through three points; 0 when they lie on one line.</summary>
    Public Function CalCirc3P(p1() As Double, p2() As Double, p3() As Double, cp() As Double, ByRef rad As Double) As Integer
        Dim x1 = p1(0), y1 = p1(1), x2 = p2(0), y2 = p2(1), x3 = p3(0), y3 = p3(1)
        Dim d = 2 * (x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2))
        If Math.Abs(d) < 0.000000000001 Then Return 0
        Dim s1 = x1 * x1 + y1 * y1, s2 = x2 * x2 + y2 * y2, s3 = x3 * x3 + y3 * y3
        cp(0) = (s1 * (y2 - y3) + s2 * (y3 - y1) + s3 * (y1 - y2)) / d
        cp(1) = (s1 * (x3 - x2) + s2 * (x1 - x3) + s3 * (x2 - x1)) / d
        rad = Math.Sqrt((x1 - cp(0)) ^ 2 + (y1 - cp(1)) ^ 2)
        Return 1
    End Function
End Class

''' <summary>An open document: its entity database, a work database for merging, and the view commands run on it.</summary>
Public Class DraftDocument
    Public ReadOnly Property DB As New DraftDB
    Public ReadOnly Property WorkDB As New DraftDB
    Public Property ActiveView As Integer = 1
    ''' <summary>The file it was opened from, or "".</summary>
    Public Path As String = ""
    ''' <summary>The view commands run on it, in order (viewZoomAll, OpToDefault, ReDrawAll).</summary>
    Public ReadOnly Commands As New List(Of String)

    ''' <summary>Moves the WorkDB's entities into the DB with the lower-left corner of their extent at x, y, and empties the WorkDB. Returns how many were moved.</summary>
    Public Function cmdAppendWorkDB(mode As Integer, x As Double, y As Double, name As String) As Integer
        Dim moved = WorkDB.Live()
        If moved.Count = 0 Then Return 0
        Dim corner = WorkDB.LowerLeft()
        DB.Append(moved, x - corner(0), y - corner(1))
        WorkDB.Entities.Clear()
        Return moved.Count
    End Function

    ''' <summary>Writes the entities to path as text, coordinates measured from pos (flag is not used); see DraftDB.WriteEntities.</summary>
    Public Function SavePic(path As String, pos() As Double, flag As Boolean) As Boolean
        File.WriteAllLines(path, DB.WriteEntities(pos(0), pos(1)))
        DraftApplication.Saved.Add(path)
        Return True
    End Function

    ''' <summary>Closes the document; the last other document becomes the active one.</summary>
    Public Function QuitDB(save As Boolean) As Boolean
        DraftApplication.Documents.Remove(Me)
        If DraftApplication.Active Is Me Then
            DraftApplication.Active = If(DraftApplication.Documents.Count = 0, Nothing, DraftApplication.Documents(DraftApplication.Documents.Count - 1))
        End If
        Return True
    End Function

    Public Sub viewZoomAll(mode As Integer, redraw As Boolean)
        Commands.Add("viewZoomAll")
    End Sub

    Public Sub OpToDefault()
        Commands.Add("OpToDefault")
    End Sub

    Public Sub ReDrawAll()
        Commands.Add("ReDrawAll")
    End Sub
End Class

''' <summary>Named property values to set on entities (SSetPropArray, SetPropArray).</summary>
Public Class PropArray
    Public ReadOnly Items As New Dictionary(Of String, String)

    Public Function AddItem(name As String, value As String) As Integer
        Items(name) = value
        Return 1
    End Function
End Class
