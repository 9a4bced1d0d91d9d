Imports MD3DOutMAddIn
Imports Xunit

''' <summary>The geometry rules that the conversion jobs rest on (Libraries.vb).</summary>
Public Class LibrariesTests
    <Fact>
    Public Sub Circle3P_FindsTheCircleThroughThreePointsAndRefusesCollinearOnes()
        Dim cp(2) As Double, rad As Double
        Assert.Equal(1, Libraries.Circle3P({2.0, 1.0, 0}, {4.0, 1.0, 0}, {2.0, 3.0, 0}, cp, rad))
        Assert.Equal(3.0, cp(0), 9)
        Assert.Equal(2.0, cp(1), 9)
        Assert.Equal(Math.Sqrt(2), rad, 9)

        Assert.Equal(0, Libraries.Circle3P({0.0, 0, 0}, {1.0, 1.0, 0}, {2.0, 2.0, 0}, cp, rad))
    End Sub
End Class
