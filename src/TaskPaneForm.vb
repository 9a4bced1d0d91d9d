''' <summary>
''' Windows Forms pane whose two link labels and two picture boxes each open a web page in the
''' default browser through Process.Start. LinkLabel1 and PictureBox1 open one address, LinkLabel2
''' and PictureBox2 another.
''' </summary>
Public Class TaskPaneForm : Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Marking the link visited makes it redraw in the visited color before the browser opens.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' リンクがクリックされた時の処理
        LinkLabel1.LinkVisited = True

        ' デフォルトブラウザを起動して、指定のページにアクセス
        System.Diagnostics.Process.Start("https://www.hokuto-seiki.example/")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' リンクがクリックされた時の処理
        LinkLabel2.LinkVisited = True

        ' デフォルトブラウザを起動して、指定のページにアクセス
        System.Diagnostics.Process.Start("https://www.hokuto-seiki.example/it/products/3d/mds/download.html")
    End Sub

    ''' <summary>
    ''' Picture boxes have no visited state, so only the page is opened.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        ' デフォルトブラウザを起動して、指定のページにアクセス
        System.Diagnostics.Process.Start("https://www.hokuto-seiki.example/")
    End Sub

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        ' デフォルトブラウザを起動して、指定のページにアクセス
        System.Diagnostics.Process.Start("https://www.hokuto-seiki.example/it/products/3d/mds/download.html")
    End Sub

End Class
