' Stand-in for the SolidWorks API's PropertyManager page and document events (SolidWorks is a CAD system
' and is not rebuilt here). An add-in builds its page with SldWorks.CreatePropertyManagerPage, its group
' boxes and controls; Show2 puts the page in the application's PropertyManager (ShownPropertyManagerPage),
' and PressButton presses one of its buttons, which SolidWorks reports to the page's handler through
' OnButtonPress. The document kinds raise DestroyNotify2 when SolidWorks closes them (NotifyClosed); a document is shown in ModelViews.
' The event delegates carry the names of the SolidWorks interop's, as Subs (a Visual Basic event cannot
' return a value).
Imports System.Collections.Generic
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

Namespace SolidWorks.Interop.swpublished

    ''' <summary>The events SolidWorks sends to the handler of a PropertyManager page.</summary>
    Public Interface PropertyManagerPage2Handler9
        Sub AfterClose()
        Sub OnCheckboxCheck(id As Integer, status As Boolean)
        Sub OnClose(reason As Integer)
        Sub OnComboboxEditChanged(id As Integer, text As String)
        Function OnActiveXControlCreated(id As Integer, status As Boolean) As Integer
        Sub OnButtonPress(id As Integer)
        Sub OnComboboxSelectionChanged(id As Integer, item As Integer)
        Sub OnGroupCheck(id As Integer, status As Boolean)
        Sub OnGroupExpand(id As Integer, status As Boolean)
        Function OnHelp() As Boolean
        Sub OnListboxSelectionChanged(id As Integer, item As Integer)
        Function OnNextPage() As Boolean
        Sub OnNumberboxChanged(id As Integer, val As Double)
        Sub OnOptionCheck(id As Integer)
        Function OnPreviousPage() As Boolean
        Sub OnSelectionboxCalloutCreated(id As Integer)
        Sub OnSelectionboxCalloutDestroyed(id As Integer)
        Sub OnSelectionboxFocusChanged(Id As Integer)
        Sub OnSelectionboxListChanged(id As Integer, item As Integer)
        Sub OnTextboxChanged(id As Integer, text As String)
        Sub AfterActivation()
        Function OnKeystroke(Wparam As Integer, Message As Integer, Lparam As Integer, Id As Integer) As Boolean
        Sub OnPopupMenuItem(Id As Integer)
        Sub OnPopupMenuItemUpdate(Id As Integer, ByRef retval As Integer)
        Function OnPreview() As Boolean
        Sub OnSliderPositionChanged(Id As Integer, Value As Double)
        Sub OnSliderTrackingCompleted(Id As Integer, Value As Double)
        Function OnSubmitSelection(Id As Integer, Selection As Object, SelType As Integer, ByRef ItemText As String) As Boolean
        Function OnTabClicked(Id As Integer) As Boolean
        Sub OnUndo()
        Sub OnWhatsNew()
        Function OnWindowFromHandleControlCreated(Id As Integer, Status As Boolean) As Integer
        Sub OnGainedFocus(Id As Integer)
        Sub OnListboxRMBUp(Id As Integer, PosX As Integer, PosY As Integer)
        Sub OnLostFocus(Id As Integer)
        Sub OnRedo()
        Sub OnNumberBoxTrackingCompleted(id As Integer, val As Double)
    End Interface

End Namespace

Namespace SolidWorks.Interop.sldworks

    Partial Public Class SldWorks
        ''' <summary>The page last shown with Show2, as the PropertyManager shows it; Nothing before.</summary>
        Public ShownPropertyManagerPage As PropertyManagerPage2

        ''' <summary>A new, not yet shown page whose events go to Handler. Errors is swPropertyManagerPageStatus_Success (0).</summary>
        Public Function CreatePropertyManagerPage(Title As String, Options As Integer, Handler As Object, ByRef Errors As Integer) As Object
            Errors = 0
            Return New PropertyManagerPage2(Me, Title, Options, Handler)
        End Function
    End Class

    Public Class PropertyManagerPage2
        Public ReadOnly App As SldWorks
        Public ReadOnly Title As String
        Public ReadOnly Options As Integer
        Public ReadOnly Handler As PropertyManagerPage2Handler9
        ''' <summary>The page's group boxes and, in the order added, their controls.</summary>
        Public ReadOnly Groups As New List(Of PropertyManagerPageGroup)
        Public ReadOnly Controls As New List(Of PropertyManagerPageControl)
        ''' <summary>The swPropertyManagerPageCursors_e mode last given to SetCursor.</summary>
        Public Cursor As Integer

        Public Sub New(app As SldWorks, title As String, options As Integer, handler As Object)
            Me.App = app
            Me.Title = title
            Me.Options = options
            Me.Handler = handler
        End Sub

        Public Function AddGroupBox(ID As Integer, Caption As String, Options As Integer) As Object
            Dim group As New PropertyManagerPageGroup(Me, ID, Caption, Options)
            Groups.Add(group)
            Return group
        End Function

        Public Sub Show2(Options As Integer)
            App.ShownPropertyManagerPage = Me
        End Sub

        Public Sub SetCursor(Mode As Integer)
            Cursor = Mode
        End Sub

        ''' <summary>The user presses the button with this id on the shown page.</summary>
        Public Sub PressButton(id As Integer)
            If App.ShownPropertyManagerPage IsNot Me Then Throw New InvalidOperationException("the page is not shown")
            Handler.OnButtonPress(id)
        End Sub
    End Class

    Public Class PropertyManagerPageGroup
        Public ReadOnly Page As PropertyManagerPage2
        Public ReadOnly ID As Integer
        Public ReadOnly Caption As String
        Public Visible As Boolean
        Public Expanded As Boolean

        Public Sub New(page As PropertyManagerPage2, id As Integer, caption As String, options As Integer)
            Me.Page = page
            Me.ID = id
            Me.Caption = caption
            Visible = (options And swAddGroupBoxOptions_e.swGroupBoxOptions_Visible) <> 0
            Expanded = (options And swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded) <> 0
        End Sub

        ''' <summary>A text box or button of the group, visible and enabled as Options (swAddControlOptions_e) say.</summary>
        Public Function AddControl2(ID As Integer, ControlType As Short, Caption As String, LeftAlign As Short, Options As Integer, Tip As String) As Object
            Dim control As PropertyManagerPageControl
            Select Case ControlType
                Case swPropertyManagerPageControlType_e.swControlType_Textbox
                    control = New PropertyManagerPageTextbox()
                Case swPropertyManagerPageControlType_e.swControlType_Button
                    control = New PropertyManagerPageButton()
                Case Else
                    Throw New NotSupportedException("control type " & ControlType)
            End Select
            control.ID = ID
            control.Caption = Caption
            control.Tip = Tip
            control.Visible = (Options And swAddControlOptions_e.swControlOptions_Visible) <> 0
            control.Enabled = (Options And swAddControlOptions_e.swControlOptions_Enabled) <> 0
            Page.Controls.Add(control)
            Return control
        End Function
    End Class

    Public Class PropertyManagerPageControl
        Public ID As Integer
        Public Caption As String
        Public Tip As String
        Public Visible As Boolean
        Public Enabled As Boolean
    End Class

    Public Class PropertyManagerPageTextbox
        Inherits PropertyManagerPageControl
    End Class

    Public Class PropertyManagerPageButton
        Inherits PropertyManagerPageControl
    End Class

    Public Delegate Sub DPartDocEvents_DestroyNotify2EventHandler(DestroyType As Integer)
    Public Delegate Sub DAssemblyDocEvents_DestroyNotify2EventHandler(DestroyType As Integer)
    Public Delegate Sub DDrawingDocEvents_DestroyNotify2EventHandler(DestroyType As Integer)

    Partial Public Class ModelDoc2
        ''' <summary>
        ''' Called when SolidWorks closes this document: its kind (part, assembly, drawing) raises
        ''' DestroyNotify2 with swDestroyNotifyDestroy. A document of no kind has no such event.
        ''' </summary>
        Public Overridable Sub NotifyClosed()
        End Sub

        Public Function GetFirstModelView() As ModelView
            Return FirstKid(Of ModelView)()
        End Function
    End Class

    ''' <summary>A window showing a document; SolidWorks opens every document in one.</summary>
    Partial Public Class ModelView
        Inherits SwObject

        Public Function GetNext() As ModelView
            Return NextSibling()
        End Function
    End Class

    Partial Public Class PartDoc
        Public Event DestroyNotify2 As DPartDocEvents_DestroyNotify2EventHandler
        Public Overrides Sub NotifyClosed()
            RaiseEvent DestroyNotify2(swDestroyNotifyType_e.swDestroyNotifyDestroy)
        End Sub
    End Class

    Partial Public Class AssemblyDoc
        Public Event DestroyNotify2 As DAssemblyDocEvents_DestroyNotify2EventHandler
        Public Overrides Sub NotifyClosed()
            RaiseEvent DestroyNotify2(swDestroyNotifyType_e.swDestroyNotifyDestroy)
        End Sub
    End Class

    Partial Public Class DrawingDoc
        Public Event DestroyNotify2 As DDrawingDocEvents_DestroyNotify2EventHandler
        Public Overrides Sub NotifyClosed()
            RaiseEvent DestroyNotify2(swDestroyNotifyType_e.swDestroyNotifyDestroy)
        End Sub
    End Class

End Namespace

Namespace SolidWorks.Interop.swconst

    Public Enum swPropertyManagerPageOptions_e
        swPropertyManagerOptions_OkayButton = 1
        swPropertyManagerOptions_CancelButton = 2
    End Enum

    Public Enum swAddGroupBoxOptions_e
        swGroupBoxOptions_Visible = 4
        swGroupBoxOptions_Expanded = 8
    End Enum

    Public Enum swPropertyManagerPageControlType_e
        swControlType_Button = 3
        swControlType_Textbox = 5
    End Enum

    Public Enum swPropertyManagerPageControlLeftAlign_e
        swControlAlign_Indent = 2
    End Enum

    Public Enum swAddControlOptions_e
        swControlOptions_Visible = 1
        swControlOptions_Enabled = 2
    End Enum

    Public Enum swDestroyNotifyType_e
        swDestroyNotifyDestroy = 0
    End Enum

End Namespace
