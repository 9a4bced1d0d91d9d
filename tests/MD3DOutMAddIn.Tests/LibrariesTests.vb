Imports System.IO
Imports MD3DOutMAddIn
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>Rules that the conversion jobs rest on (Libraries.vb, SubProcs.vb).</summary>
Public Class LibrariesTests
    <Fact>
    Public Sub Circle3P_FindsTheCircleThroughThreePointsAndRefusesCollinearOnes()
        Dim cp(2) As Double, rad As Double
        ' A return of 1 means a circle was found: the bisectors of (2, 1)-(4, 1) and (2, 1)-(2, 3)
        ' are x = 3 and y = 2, meeting at (3, 2), and each point lies sqrt(1² + 1²) = sqrt 2 from
        ' it.
        Assert.Equal(1, Libraries.Circle3P({2.0, 1.0, 0}, {4.0, 1.0, 0}, {2.0, 3.0, 0}, cp, rad))
        Assert.Equal(3.0, cp(0), 9)
        Assert.Equal(2.0, cp(1), 9)
        Assert.Equal(Math.Sqrt(2), rad, 9)

        ' Points (0, 0), (1, 1) and (2, 2) all lie on y = x, so no circle passes through them and
        ' the result is 0.
        Assert.Equal(0, Libraries.Circle3P({0.0, 0, 0}, {1.0, 1.0, 0}, {2.0, 2.0, 0}, cp, rad))
    End Sub

    <Fact>
    Public Sub GetMinMax3_SpansAVerticalOrHorizontalRunWhicheverWayItsFirstPointsGo()
        Dim sp As Point3, ep As Point3
        ' The nine values are three points with y = 0.04, 0 and 0.02; although the first point is
        ' the highest, sp gets the lowest y and ep the highest, scaled by 1000 (0.04 becomes 40).
        Libraries.getMinMax3({0, 0.04, 0, 0, 0, 0, 0, 0.02, 0}, 0, 3, sp, ep)
        Assert.Equal({0.0, 0, 0, 40}, {sp.x, sp.y, ep.x, ep.y})

        ' The same run laid along x gives sp and ep ordered by x.
        Libraries.getMinMax3({0.04, 0, 0, 0, 0, 0, 0.02, 0, 0}, 0, 3, sp, ep)
        Assert.Equal({0.0, 0, 40, 0}, {sp.x, sp.y, ep.x, ep.y})
    End Sub

    <Fact>
    Public Sub GetEnvFileName_TakesTheFirstFolderOfTheTemplateListThatHoldsTheStyleFile()
        Dim first = Path.Combine(Path.GetTempPath(), "templatesA")
        Dim second = Path.Combine(Path.GetTempPath(), "templatesB")
        Directory.CreateDirectory(first)
        Directory.CreateDirectory(second)
        File.WriteAllText(Path.Combine(second, "Mdraf3D.Enu"), "")
        Dim sw As New SldWorks()
        Utility.swAppObj = sw
        Dim envFile = "", dimFile = ""

        ' Preference 6 is a ';'-separated folder list; the first folder lacks Mdraf3D.Enu, so the
        ' search moves on to the second.
        sw.UserPreferenceStrings(6) = first & "\;" & second & "\"
        Assert.True(SubProcs.GetEnvFileName(envFile, dimFile))
        Assert.Equal(second & "\Mdraf3D.Enu", envFile)
        ' dimFile comes from the same folder with the .Deu name, even though no such file was
        ' created there.
        Assert.Equal(second & "\Mdraf3D.Deu", dimFile)

        ' When the only listed folder lacks the style file, the search fails.
        sw.UserPreferenceStrings(6) = first
        Assert.False(SubProcs.GetEnvFileName(envFile, dimFile))
    End Sub
End Class
