' Each test loads the add-in with Host.Load, which returns the SldWorks it runs in and sets the
' addin variable. The tests then check what the add-in has added to that application: command
' groups, tabs, flyouts, popup items, the task pane and registry keys. They also run commands by
' callback name through RunCallback and read SldWorks.Log, whose last entry shows what a command
' did. Each test ends with DisconnectFromSW.
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>What the add-in offers SolidWorks once loaded: commands, their callbacks, the task pane and
''' its registration.</summary>
Public Class AddinTests

    <Fact>
    Public Sub LoadAddsCommandsFlyoutPopupAndTaskPane_UnloadRemovesThem()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Dim sw = Host.Load(addin)
        Dim cm = sw.CommandManager
        Dim group = Assert.Single(cm.CommandGroups)
        Assert.Equal("VB Addin", group.Name)
        Assert.Equal({"CreateCube", "ShowPMP"}, group.Items.Select(Function(i) CStr(i.V("Callback"))))
        ' The icon paths are kept before unloading, with empty slots dropped, so the same files
        ' can be checked as present now and gone after DisconnectFromSW.
        Dim icons = CType(group.MainIconList, String()).Where(Function(p) p IsNot Nothing).ToList()
        Assert.All(icons, Sub(p) Assert.True(File.Exists(p)))
        Assert.Equal(3, cm.CommandTabs.Count)
        Assert.Equal("FlyoutCommandItem1", Assert.Single(Assert.Single(cm.FlyoutGroups).Items).V("Callback"))
        Assert.Contains(sw.PopupMenuItems, Function(i) i.Name = "Test1" AndAlso i.V("Callback") = "TestCallback")
        Assert.True(Assert.Single(sw.TaskpaneViews).Control.Visible)

        addin.DisconnectFromSW()
        Assert.Empty(cm.CommandGroups)
        Assert.Empty(cm.FlyoutGroups)
        Assert.Empty(sw.TaskpaneViews)
        Assert.All(icons, Sub(p) Assert.False(File.Exists(p)))
    End Sub

    <Fact>
    Public Sub CommandsRunByTheirCallbackNames()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Dim sw = Host.Load(addin)
        sw.UserPreferenceStrings(8) = "part.prtdot"

        sw.RunCallback("CreateCube")
        Assert.IsType(Of PartDoc)(sw.ActiveDoc)
        ' The logged corners 0,0,0 and 0.1,0.1,0.1 and the extrusion depth of 0.1 give a cube 0.1
        ' on each side in the new active part.
        Assert.Contains(SldWorks.Log, Function(l) l.StartsWith("SketchRectangle " & sw.ActiveDoc.GetTitle() & " 0,0,0 0.1,0.1,0.1"))
        Assert.Contains("FeatureExtrusion depth 0.1", SldWorks.Log)

        sw.RunCallback("FlyoutCallback")
        ' After FlyoutCallback, group 91 must hold exactly one item, and its name must no longer
        ' be "FlyoutCommand 1".
        Dim item = Assert.Single(sw.CommandManager.GetFlyoutGroup(91).Items)
        Assert.NotEqual("FlyoutCommand 1", item.Name)
        sw.RunCallback("FlyoutCommandItem1")
        Assert.Equal("SendMsgToUser Flyout command 1", SldWorks.Log.Last())
        sw.RunCallback("PopupCallbackFunction")
        Assert.Equal("ShowThirdPartyPopupMenu 1 at 500,500", SldWorks.Log.Last())
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub EnableFunctionsAnswerWhetherADocumentIsActive()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Dim sw = Host.Load(addin)
        Dim names = {"PopupEnable", "EnableTest", "PMPEnable"}
        ' With no document open each enable callback returns 0; once a part exists each returns 1.
        Assert.All(names, Sub(n) Assert.Equal(0, sw.RunCallback(n)))
        sw.NewDocument("part.prtdot", 0, 0, 0)
        Assert.All(names, Sub(n) Assert.Equal(1, sw.RunCallback(n)))
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub TaskPaneLinksAreMarkedVisitedWhenClicked()
        Dim addin As MD3DOutMAddIn.MD3DOutMAddIn = Nothing
        Dim sw = Host.Load(addin)
        Dim form = sw.TaskpaneViews(0).Control
        Dim link = form.Controls.Find("LinkLabel1", True).OfType(Of LinkLabel)().Single()
        Assert.False(link.LinkVisited)
        Try
            ' OnLinkClicked is not public, so the click is raised through reflection; if opening
            ' the address fails, the assertion below still requires the link to be marked visited.
            GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Catch ex As Reflection.TargetInvocationException When TypeOf ex.InnerException Is System.ComponentModel.Win32Exception
            ' Mono 6.8 cannot hand a web address to the browser (README).
        End Try
        Assert.True(link.LinkVisited)
        addin.DisconnectFromSW()
    End Sub

    <Fact>
    Public Sub RegisterFunctionWritesTheAddinKeys_UnregisterFunctionRemovesThem()
        Dim t = GetType(MD3DOutMAddIn.MD3DOutMAddIn)
        ' Both key paths are built from progRegName and the class GUID in braces: the add-in key
        ' sits under LocalMachine and the startup key under CurrentUser.
        Dim addinKey = "SOFTWARE\" & MD3DOutMAddIn.MD3DOutMAddIn.progRegName & "\Addins\{" & t.GUID.ToString() & "}"
        Dim startupKey = "Software\" & MD3DOutMAddIn.MD3DOutMAddIn.progRegName & "\AddInsStartup\{" & t.GUID.ToString() & "}"
        MD3DOutMAddIn.MD3DOutMAddIn.RegisterFunction(t)
        Using k = Registry.LocalMachine.OpenSubKey(addinKey)
            Assert.Equal("MD3DOutMAddIn", k.GetValue("Title"))
            Assert.Equal("MD3DOutMAddIn description", k.GetValue("Description"))
        End Using
        Using k = Registry.CurrentUser.OpenSubKey(startupKey)
            ' The startup key's default value, read with a Nothing name, must be 2.
            Assert.Equal(2, k.GetValue(Nothing))
        End Using

        MD3DOutMAddIn.MD3DOutMAddIn.UnregisterFunction(t)
        ' UnregisterFunction must delete both keys, so opening either returns Nothing.
        Assert.Null(Registry.LocalMachine.OpenSubKey(addinKey))
        Assert.Null(Registry.CurrentUser.OpenSubKey(startupKey))
    End Sub
End Class
