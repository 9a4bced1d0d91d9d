' The example host: does SolidWorks' part and no more. It creates the SolidWorks stand-in, loads the
' add-in (ConnectToSW), puts the input files where the real host writes them, calls the job named on
' the command line, prints what it produced, and unloads the add-in (DisconnectFromSW).
'
' Example [options] JOB [INPUT FILE ...]
'   JOB: progOut, mulProgOut, sectOut, drawOut, drawOutDxf, runMDraf (the add-in's jobs);
'        load (load and unload only); run NAME (a command, flyout or popup item by its callback name,
'        as a click in SolidWorks); pmp (ShowPMP, then both buttons of the page); taskpane [PNG] (saves
'        the screen where the pane is shown, then clicks the two links and the two pictures);
'        open FILE (open a drawing in SolidWorks, then close it); register (RegisterFunction, then
'        UnregisterFunction)
'   options: --active FILE   a drawing open and active in SolidWorks before the job
'            --doc FILE      a drafting document (saved by SavePic) open before the job
'            --pref N=TEXT   SolidWorks user preference string N (6 templates folder, 8 part template)
'            --busy          the drafting application runs a command of its own
Imports System.IO
Imports System.Windows.Forms
Imports DraftingApp
Imports SolidWorks.Interop.sldworks

Module Program

    Function Main(args() As String) As Integer
        Dim sw As New SldWorks()
        Dim i = 0
        Do While i < args.Length AndAlso args(i).StartsWith("--")
            Select Case args(i)
                Case "--active" : i += 1 : sw.OpenDoc7(sw.GetOpenDocSpec(Path.GetFullPath(args(i))))
                Case "--doc" : i += 1 : Call New DraftApplication().OpenFile(Path.GetFullPath(args(i)))
                Case "--pref"
                    i += 1
                    Dim kv = args(i).Split({"="c}, 2)
                    sw.UserPreferenceStrings(CInt(kv(0))) = kv(1)
                Case "--busy" : DraftApplication.Busy = True
            End Select
            i += 1
        Loop
        If i >= args.Length Then
            Console.WriteLine("usage: Example [--active FILE] [--doc FILE] [--pref N=TEXT] [--busy] JOB [INPUT FILE ...]")
            Return 2
        End If
        Dim job = args(i)
        Dim rest = args.Skip(i + 1).ToArray()

        Dim addin As New MD3DOutMAddIn.MD3DOutMAddIn()
        addin.ConnectToSW(sw, 1)
        If job = "load" Then
            Console.WriteLine("== loaded")
            PrintSolidWorks(sw)
        End If
        Dim logStart = SldWorks.Log.Count

        Select Case job
            Case "load"
            Case "run"
                AnswerMessageBoxes()
                Console.WriteLine("== " & rest(0) & " -> " & If(sw.RunCallback(rest(0)), "(done)").ToString())
            Case "pmp"
                sw.RunCallback("ShowPMP")
                Dim page = sw.ShownPropertyManagerPage
                Console.WriteLine("== page shown: " & page.Title)
                PrintPage(page)
                For Each id In {3, 4}
                    page.PressButton(id)
                    Console.WriteLine("== button " & id & " pressed")
                    PrintPage(page)
                Next
            Case "taskpane"
                Dim form = CType(sw.TaskpaneViews(0).Control, Form)
                Application.DoEvents()
                Console.WriteLine("== task pane on screen: " & form.Visible & ", " & form.Controls.Count & " controls")
                If rest.Length > 0 Then
                    ' A look at the screen where the pane is shown, saved as PNG.
                    Using shot As New Drawing.Bitmap(form.Width, form.Height)
                        Using g = Drawing.Graphics.FromImage(shot)
                            g.CopyFromScreen(form.Location, Drawing.Point.Empty, form.Size)
                        End Using
                        shot.Save(rest(0), Drawing.Imaging.ImageFormat.Png)
                    End Using
                    Console.WriteLine("screen saved to " & rest(0))
                End If
                For Each c In AllControls(form).OfType(Of LinkLabel)()
                    Click(c, GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic), New LinkLabelLinkClickedEventArgs(c.Links(0)))
                    Console.WriteLine(c.Name & " visited: " & c.LinkVisited)
                Next
                For Each c In AllControls(form).OfType(Of PictureBox)()
                    Click(c, GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic), EventArgs.Empty)
                Next
                Threading.Thread.Sleep(500)
            Case "open"
                Dim doc = sw.OpenDoc7(sw.GetOpenDocSpec(Path.GetFullPath(rest(0))))
                Console.WriteLine("== opened " & doc.GetTitle() & ": " & addin.OpenDocumentsTable.Count & " document(s) with a handler")
                sw.QuitDoc(doc.GetTitle())
                Console.WriteLine("== closed: " & addin.OpenDocumentsTable.Count & " document(s) with a handler")
            Case "register"
                MD3DOutMAddIn.MD3DOutMAddIn.RegisterFunction(GetType(MD3DOutMAddIn.MD3DOutMAddIn))
                Console.WriteLine("== registered")
                PrintKeys()
                MD3DOutMAddIn.MD3DOutMAddIn.UnregisterFunction(GetType(MD3DOutMAddIn.MD3DOutMAddIn))
                Console.WriteLine("== unregistered")
                PrintKeys()
            Case Else
                ' The real host saves its temp files in the user's temp folder (GetDrawName).
                Dim temp = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "Temp")
                Directory.CreateDirectory(temp)
                For Each name In {"tempdraw.slddrw", "tempsect.slddrw", "tempmdout.slddrw", "mdoutopt.ini", "drawlist.ini"}
                    File.Delete(Path.Combine(temp, name))
                Next
                For Each f In rest
                    File.Copy(f, Path.Combine(temp, Path.GetFileName(f)), True)
                Next
                CallByName(addin, job, CallType.Method)
                Console.WriteLine("== " & job & " done")
                PrintDrafting()
        End Select

        Console.WriteLine("== SolidWorks was asked during the job")
        For Each line In SldWorks.Log.Skip(logStart)
            Console.WriteLine("  " & line)
        Next
        addin.DisconnectFromSW()
        If job = "load" Then
            Console.WriteLine("== unloaded")
            PrintSolidWorks(sw)
        End If
        Return 0
    End Function

    Sub PrintSolidWorks(sw As SldWorks)
        Dim cm = sw.CommandManager
        If cm IsNot Nothing Then
            For Each g In cm.CommandGroups
                Console.WriteLine("command group """ & g.Name & """: " & String.Join(", ", g.Items.Select(Function(it) it.Name & " -> " & it.V("Callback") & "/" & it.V("Enable"))) &
                                  "; icons " & String.Join(" ", CType(g.MainIconList, String()).Where(Function(p) p IsNot Nothing).Select(Function(p) Path.GetFileName(p) & If(File.Exists(p), "", "(gone)"))))
            Next
            For Each t In cm.CommandTabs
                Console.WriteLine("tab """ & t.Name & """ for document type " & t.DocType & ": " & t.Boxes.Count & " boxes")
            Next
            For Each f In cm.FlyoutGroups
                Console.WriteLine("flyout " & f.UserID & " """ & f.Name & """: " & String.Join(", ", f.Items.Select(Function(it) it.Name & " -> " & it.V("Callback"))))
            Next
        End If
        For Each p In sw.Frame().MenuPopupItems.Concat(sw.PopupMenuItems)
            Console.WriteLine("popup item """ & p.Name & """ -> " & p.V("Callback"))
        Next
        For Each t In sw.TaskpaneViews
            Console.WriteLine("task pane """ & t.Name & """ showing " & If(t.Control Is Nothing, "nothing", t.Control.GetType().Name))
        Next
    End Sub

    ''' <summary>Clicks a control as a user would; a failure of its handler is printed.</summary>
    Sub Click(c As Control, handler As Reflection.MethodInfo, e As EventArgs)
        Console.WriteLine("click " & c.Name)
        Try
            handler.Invoke(c, {e})
        Catch ex As Reflection.TargetInvocationException
            Console.WriteLine("  " & ex.InnerException.GetType().Name & ": " & ex.InnerException.Message)
        End Try
    End Sub

    ''' <summary>A user who answers each message box: prints its text and presses its button.</summary>
    Sub AnswerMessageBoxes()
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       ' Mono's message box draws its text itself and keeps it in this field.
                                       Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                       Console.WriteLine("message box: " & If(text Is Nothing, f.Text, text.GetValue(f)))
                                       f.Close()
                                   Next
                               End Sub
        timer.Start()
    End Sub

    Sub PrintPage(page As PropertyManagerPage2)
        For Each c In page.Controls
            Console.WriteLine("  " & c.Caption & ": visible " & c.Visible & ", enabled " & c.Enabled)
        Next
    End Sub

    Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) {k}.Concat(AllControls(k)))
    End Function

    Sub PrintKeys()
        Dim guid = "{" & GetType(MD3DOutMAddIn.MD3DOutMAddIn).GUID.ToString() & "}"
        For Each k In {Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & MD3DOutMAddIn.MD3DOutMAddIn.progRegName & "\Addins\" & guid),
                       Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & MD3DOutMAddIn.MD3DOutMAddIn.progRegName & "\AddInsStartup\" & guid)}
            If k Is Nothing Then Continue For
            Console.WriteLine("  " & k.Name & ": " & String.Join(", ", k.GetValueNames().Select(Function(n) If(n = "", "(default)", n) & "=" & k.GetValue(n).ToString())))
        Next
    End Sub

    Sub PrintDrafting()
        Dim app As New DraftApplication()
        Console.WriteLine("drafting application: visible " & app.Visible & ", " & app.DocCount & " document(s)")
        For Each doc In DraftApplication.Documents
            Console.WriteLine("document " & (DraftApplication.Documents.IndexOf(doc) + 1) & If(doc Is DraftApplication.Active, " (active)", "") & ": " & doc.DB.EntCount & " entities")
            For Each line In doc.DB.WriteEntities(0, 0)
                Console.WriteLine("  " & line)
            Next
        Next
        For Each f In DraftApplication.Saved
            Console.WriteLine("saved " & f & ": " & File.ReadAllLines(f).Length & " entities")
        Next
    End Sub
End Module
