Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' The add-in's sample PropertyManager page: one group with two text boxes and two buttons. Its
''' PMPageHandler shows or hides text1 when button 1 is pressed, and enables or disables text2 when
''' button 2 is pressed.
''' </summary>
Public Class UserPMPage

    Public PropMgrPage As PropertyManagerPage2
    Public text1 As PropertyManagerPageTextbox
    Public text2 As PropertyManagerPageTextbox
    Public ReadOnly buttonID1 As Integer = 3
    Public ReadOnly buttonID2 As Integer = 4

    Const group1ID As Integer = 0
    Const textID1 As Integer = 1
    Const textID2 As Integer = 2

    ''' <summary>Kept here so the page's events have their handler as long as the page lives.</summary>
    Dim handler As PMPageHandler
    Dim group1 As PropertyManagerPageGroup

    ''' <summary>
    ''' Builds the page in SolidWorks (not shown yet).
    ''' </summary>
    Public Sub Init(sw As SldWorks, addin As MD3DOutMAddIn)
        Dim errors As Integer
        Dim controlOptions As Integer = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled

        handler = New PMPageHandler()
        handler.Init(sw, addin, Me)
        PropMgrPage = sw.CreatePropertyManagerPage("Sample PMP", swPropertyManagerPageOptions_e.swPropertyManagerOptions_OkayButton Or swPropertyManagerPageOptions_e.swPropertyManagerOptions_CancelButton, handler, errors)

        group1 = PropMgrPage.AddGroupBox(group1ID, "Sample Group", swAddGroupBoxOptions_e.swGroupBoxOptions_Visible Or swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded)
        text1 = group1.AddControl2(textID1, swPropertyManagerPageControlType_e.swControlType_Textbox, "Text 1", swPropertyManagerPageControlLeftAlign_e.swControlAlign_Indent, controlOptions, "Button 1 shows or hides this box")
        text2 = group1.AddControl2(textID2, swPropertyManagerPageControlType_e.swControlType_Textbox, "Text 2", swPropertyManagerPageControlLeftAlign_e.swControlAlign_Indent, controlOptions, "Button 2 enables or disables this box")
        group1.AddControl2(buttonID1, swPropertyManagerPageControlType_e.swControlType_Button, "Button 1", swPropertyManagerPageControlLeftAlign_e.swControlAlign_Indent, controlOptions, "Shows or hides Text 1")
        group1.AddControl2(buttonID2, swPropertyManagerPageControlType_e.swControlType_Button, "Button 2", swPropertyManagerPageControlLeftAlign_e.swControlAlign_Indent, controlOptions, "Enables or disables Text 2")
    End Sub

    Public Sub Show()
        PropMgrPage.Show2(0)
    End Sub

End Class
