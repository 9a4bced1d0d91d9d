' Stand-in for the SolidWorks API: the command manager an add-in fills with its command group, command
' tabs and flyout. What the add-in adds is kept in the public lists (so a host can show it and run the
' items' callbacks through SldWorks.RunCallback) and recorded in SldWorks.Log.
Imports System.Collections.Generic

Namespace SolidWorks.Interop.sldworks

    Partial Public Class ICommandManager
        Inherits SwObject

        Public ReadOnly CommandGroups As New List(Of ICommandGroup)
        Public ReadOnly CommandTabs As New List(Of ICommandTab)
        Public ReadOnly FlyoutGroups As New List(Of FlyoutGroup)
        Private Shared lastCommandID As Integer = 1000

        ''' <summary>A command ID not handed out before in the session.</summary>
        Friend Shared Function NextCommandID() As Integer
            lastCommandID += 1
            Return lastCommandID
        End Function

        ''' <summary>No command IDs are stored in a registry here.</summary>
        Public Function GetGroupDataFromRegistry(userID As Integer, ByRef IDs As Object) As Boolean
            IDs = Nothing
            Return False
        End Function

        Public Function CreateCommandGroup2(userID As Integer, title As String, toolTip As String, hint As String, position As Integer, ignorePreviousVersion As Boolean, ByRef errors As Integer) As ICommandGroup
            ' Here an earlier group with the same user ID is silently replaced, and errors is
            ' always 0, so no failure is ever reported through it.
            CommandGroups.RemoveAll(Function(g) g.UserID = userID)
            Dim group As New ICommandGroup With {.Name = title, .UserID = userID}
            group.SetV("ToolTip", toolTip) : group.SetV("Hint", hint)
            CommandGroups.Add(group)
            errors = 0
            SldWorks.Log.Add("CreateCommandGroup2 " & userID & " " & title)
            Return group
        End Function

        Public Function RemoveCommandGroup(userID As Integer) As Boolean
            SldWorks.Log.Add("RemoveCommandGroup " & userID)
            Return CommandGroups.RemoveAll(Function(g) g.UserID = userID) > 0
        End Function

        Public Function GetCommandTab(docType As Integer, title As String) As ICommandTab
            Return CommandTabs.FirstOrDefault(Function(t) t.DocType = docType AndAlso t.Name = title)
        End Function

        Public Function AddCommandTab(docType As Integer, title As String) As ICommandTab
            Dim tab As New ICommandTab With {.Name = title, .DocType = docType}
            CommandTabs.Add(tab)
            SldWorks.Log.Add("AddCommandTab " & docType & " " & title)
            Return tab
        End Function

        Public Function RemoveCommandTab(tab As ICommandTab) As Boolean
            SldWorks.Log.Add("RemoveCommandTab " & tab.DocType & " " & tab.Name)
            Return CommandTabs.Remove(tab)
        End Function

        Public Function CreateFlyoutGroup2(userID As Integer, title As String, toolTip As String, hint As String, smallIconList As Object, largeIconList As Object, callbackFunction As String, updateCallbackFunction As String) As FlyoutGroup
            Dim flyout As New FlyoutGroup With {.Name = title, .UserID = userID}
            flyout.CmdID = NextCommandID()
            flyout.SetV("ToolTip", toolTip) : flyout.SetV("Hint", hint) : flyout.SetV("Icons", smallIconList)
            flyout.SetV("MainIcons", largeIconList) : flyout.SetV("Callback", callbackFunction) : flyout.SetV("Enable", updateCallbackFunction)
            FlyoutGroups.Add(flyout)
            SldWorks.Log.Add("CreateFlyoutGroup2 " & userID & " " & title)
            Return flyout
        End Function

        Public Function GetFlyoutGroup(userID As Integer) As FlyoutGroup
            Return FlyoutGroups.FirstOrDefault(Function(f) f.UserID = userID)
        End Function

        Public Function RemoveFlyoutGroup(userID As Integer) As Boolean
            SldWorks.Log.Add("RemoveFlyoutGroup " & userID)
            Return FlyoutGroups.RemoveAll(Function(f) f.UserID = userID) > 0
        End Function
    End Class

    Partial Public Class ICommandGroup
        Inherits SwObject

        Public UserID As Integer
        ''' <summary>The command items: Name, and Position, Hint, ToolTip, ImageIndex, Callback, Enable, UserID, Options, CommandID values.</summary>
        Public ReadOnly Items As New List(Of SwObject)
        Public Property IconList As Object
        Public Property MainIconList As Object
        Public Property HasToolbar As Boolean
        Public Property HasMenu As Boolean
        Public ReadOnly Property ToolbarId As Integer = ICommandManager.NextCommandID()
        Public Property Activated As Boolean

        ''' <summary>Adds an item and returns its index in the group.</summary>
        Public Function AddCommandItem2(name As String, position As Integer, hintString As String, toolTip As String, imageListIndex As Integer, callbackFunction As String, enableMethod As String, userID As Integer, menuTBOption As Integer) As Integer
            Dim item As New SwObject With {.TypeName = "CommandItem", .Name = name}
            Dim id = ICommandManager.NextCommandID()
            item.SetV("Position", position) : item.SetV("Hint", hintString) : item.SetV("ToolTip", toolTip)
            item.SetV("ImageIndex", imageListIndex) : item.SetV("Callback", callbackFunction) : item.SetV("Enable", enableMethod)
            item.SetV("UserID", userID) : item.SetV("Options", menuTBOption) : item.SetV("CommandID", id)
            Items.Add(item)
            SldWorks.Log.Add("AddCommandItem2 " & Me.Name & " " & name & " " & callbackFunction)
            Return Items.Count - 1
        End Function

        ''' <summary>
        ''' IDs are handed out as items are added, so they are readable here before Activate.
        ''' SolidWorks only assigns them when the group is activated.
        ''' </summary>
        Public ReadOnly Property CommandID(index As Integer) As Integer
            Get
                Return Items(index).V("CommandID")
            End Get
        End Property

        ''' <summary>
        ''' Activating only sets the flag and logs the call; no menu or toolbar is built.
        ''' </summary>
        Public Function Activate() As Boolean
            Activated = True
            SldWorks.Log.Add("Activate " & Name)
            Return True
        End Function
    End Class

    Partial Public Class ICommandTab
        Inherits SwObject

        Public DocType As Integer
        Public ReadOnly Boxes As New List(Of CommandTabBox)
        ''' <summary>The separators, as the command ID each one comes before.</summary>
        Public ReadOnly Separators As New List(Of Integer)

        Public Function AddCommandTabBox() As CommandTabBox
            Dim box As New CommandTabBox()
            Boxes.Add(box)
            Return box
        End Function

        ''' <summary>
        ''' The box argument is ignored here. The separator is kept only by command ID, for the
        ''' whole tab.
        ''' </summary>
        Public Function AddSeparator(box As CommandTabBox, commandID As Integer) As Boolean
            Separators.Add(commandID)
            SldWorks.Log.Add("AddSeparator " & Name & " " & commandID)
            Return True
        End Function
    End Class

    Partial Public Class CommandTabBox
        Inherits SwObject

        Public ReadOnly CommandIDs As New List(Of Integer)
        Public ReadOnly TextTypes As New List(Of Integer)

        Public Function AddCommands(commandIDs As Object, textTypes As Object) As Boolean
            For i = 0 To UBound(commandIDs)
                Me.CommandIDs.Add(commandIDs(i))
                Me.TextTypes.Add(textTypes(i))
            Next
            SldWorks.Log.Add("AddCommands " & String.Join(",", Me.CommandIDs))
            Return True
        End Function
    End Class

    Partial Public Class FlyoutGroup
        Inherits SwObject

        Public UserID As Integer
        Public Property CmdID As Integer
        Public Property FlyoutType As Integer
        ''' <summary>The flyout's items: Name, and Hint, ImageIndex, Callback, Enable values.</summary>
        Public ReadOnly Items As New List(Of SwObject)

        Public Function AddCommandItem(name As String, hint As String, imageIndex As Integer, callbackFunction As String, updateCallbackFunction As String) As Integer
            Dim item As New SwObject With {.TypeName = "FlyoutItem", .Name = name}
            item.SetV("Hint", hint) : item.SetV("ImageIndex", imageIndex) : item.SetV("Callback", callbackFunction) : item.SetV("Enable", updateCallbackFunction)
            Items.Add(item)
            SldWorks.Log.Add("FlyoutGroup.AddCommandItem " & name & " " & callbackFunction)
            Return Items.Count - 1
        End Function

        Public Function RemoveAllCommandItems() As Boolean
            Items.Clear()
            SldWorks.Log.Add("FlyoutGroup.RemoveAllCommandItems " & Name)
            Return True
        End Function
    End Class

End Namespace
