Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst

''' <summary>
''' Receives the events of the add-in's PropertyManager page. Most handlers do nothing, and those
''' returning a Boolean mostly return True, so every page change, tab switch, preview and selection
''' is accepted.
''' </summary>
Public Class PMPageHandler
    Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9

    'メンバー変数
    Dim iSwApp As SldWorks
    ''' <summary>
    ''' Set only by Init. OnButtonPress and OnSelectionboxListChanged dereference ppage, so Init
    ''' must run before the page raises those events.
    ''' </summary>
    Dim userAddin As MD3DOutMAddIn
    Dim ppage As UserPMPage

    ''' <summary>
    ''' プロパティマネージャーのイベント（Init）
    ''' </summary>
    ''' <param name="sw">SolidWorksアプリケーション</param>
    ''' <param name="addin">アドインアプリケーション</param>
    ''' <param name="page">プロパティマネージャのインスタンス</param>
    ''' <returns>TBD.</returns>
    ''' <remarks></remarks>
    Public Function Init(sw As SldWorks, addin As MD3DOutMAddIn, page As UserPMPage) As Integer
        'メンバー変数初期化
        iSwApp = sw
        ' Init is not part of the handler interface. It returns 0, the Integer default, because no
        ' value is assigned.
        userAddin = addin
        ppage = page
    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（閉じた後）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AfterClose() Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.AfterClose

        ' Debug.Print writes only in debug builds. In a release build this handler has no effect.
        Debug.Print("page closed")


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（チェックボックスチェック）
    ''' </summary>
    ''' <param name="id">コントロールID</param>
    ''' <param name="status">[IN]チェックボックスのステータス（ true=オン、false=オフ）</param>
    ''' <remarks></remarks>
    Public Sub OnCheckboxCheck(id As Integer, status As Boolean) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnCheckboxCheck

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（閉じた時）
    ''' </summary>
    ''' <param name="reason">順番は、swPropMgrPageCloseReasons_e（理由）列挙型メンバーを定義します。</param>
    ''' <remarks></remarks>
    Public Sub OnClose(reason As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnClose

        ' reason is printed as its numeric swPropMgrPageCloseReasons_e value, not its name.
        Debug.Print("page is closing " + CStr(reason))

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（コンボボックス変更時）
    ''' </summary>
    ''' <param name="id">コントロールID</param>
    ''' <param name="text">[IN]コンボボックスの編集ボックスに存在するテキスト。</param>
    ''' <remarks></remarks>
    Public Sub OnComboboxEditChanged(id As Integer, text As String) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnComboboxEditChanged

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（ActiveX作成時）
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="status"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OnActiveXControlCreated(id As Integer, status As Boolean) As Integer Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnActiveXControlCreated
        ' Returns -1 for every control id and status.
        Return -1
    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（ボタン押下時）
    ''' </summary>
    ''' <param name="id">[IN]クリックされたボタンのコントロールID</param>
    ''' <remarks></remarks>
    Public Sub OnButtonPress(id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnButtonPress

        ' buttonID1 toggles whether text1 is shown, and buttonID2 toggles whether text2 can be
        ' edited. Any other id is ignored.
        If id = ppage.buttonID1 Then

            ' Each press flips the current state, so two presses return the control to where it
            ' was.
            If ppage.text1.Visible = True Then

                ppage.text1.Visible = False

            Else

                ppage.text1.Visible = True

            End If

        ElseIf id = ppage.buttonID2 Then

            If ppage.text2.Enabled = True Then

                ppage.text2.Enabled = False

            Else

                ppage.text2.Enabled = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（コンボボックスの選択変更時）
    ''' </summary>
    ''' <param name="id">コントロールID</param>
    ''' <param name="item">[IN]選択する項目のインデックス</param>
    ''' <remarks></remarks>
    Public Sub OnComboboxSelectionChanged(id As Integer, item As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnComboboxSelectionChanged

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（グループボックスのチェック状態変更時）
    ''' </summary>
    ''' <param name="id">グループボックスのコントロールID</param>
    ''' <param name="status">[IN]チェックボックスのステータス（ true=オン、false=オフ）</param>
    ''' <remarks></remarks>
    Public Sub OnGroupCheck(id As Integer, status As Boolean) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnGroupCheck

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（グループボックスの展開）
    ''' </summary>
    ''' <param name="id">[IN]展開をクリックしたグループボックスのコントロールID</param>
    ''' <param name="status">[IN]グループの状態（ true=展開 false=折り畳み）</param>
    ''' <remarks></remarks>
    Public Sub OnGroupExpand(id As Integer, status As Boolean) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnGroupExpand

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（ヘルプ押下時）
    ''' </summary>
    ''' <returns>false:デフォルトのSOLIDWORKSヘルプ（Contents）を表示します。</returns>
    ''' <remarks></remarks>
    Public Function OnHelp() As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnHelp

        ' Opens the API help in the Windows help viewer, with a newly created Form as its parent,
        ' disposed of once the help is shown.
        Dim URL As String
        URL = "http://help.solidworks.com/2016/English/api/sldworksapiprogguide/Welcome.htm"
        Using helpParent As New System.Windows.Forms.Form()
            System.Windows.Forms.Help.ShowHelp(helpParent, URL)
        End Using
        ' Returning True tells SOLIDWORKS the help was handled, so its default help is not shown
        ' as well.
        Return True

    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（リストボックスの選択変更時）
    ''' </summary>
    ''' <param name="id">リストボックスのコントロールID</param>
    ''' <param name="item">[IN]リストボックスの選択された項目のインデックス</param>
    ''' <remarks></remarks>
    Public Sub OnListboxSelectionChanged(id As Integer, item As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnListboxSelectionChanged

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（[次へ]ボタンクリック時）
    ''' </summary>
    ''' <returns>true:次のページへ進みます。 false：ページを変更しません。</returns>
    ''' <remarks></remarks>
    Public Function OnNextPage() As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnNextPage

        ' Moving to the next page is always allowed.
        Return True

    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（数値ボックスの値変更時）
    ''' </summary>
    ''' <param name="id">数値ボックスのコントロールID</param>
    ''' <param name="val">[IN]数値ボックスの現在の値（単位なし）</param>
    ''' <remarks></remarks>
    Public Sub OnNumberboxChanged(id As Integer, val As Double) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnNumberboxChanged

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（オプションボタンのチェック）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnOptionCheck(id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnOptionCheck

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（[前へ]ボタンクリック時）
    ''' </summary>
    ''' <returns>true:前のページへ進みます。 false:ページを変更しません。</returns>
    ''' <remarks></remarks>
    Public Function OnPreviousPage() As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnPreviousPage

        ' Moving to the previous page is always allowed.
        Return True
    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（選択ボックスコールアウト作成時）
    ''' </summary>
    ''' <param name="id">[IN]作成された選択ボックスエントリーのコントロールID</param>
    ''' <remarks></remarks>
    Public Sub OnSelectionboxCalloutCreated(id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSelectionboxCalloutCreated

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（選択ボックスコールアウト削除時）
    ''' </summary>
    ''' <param name="id">削除されている選択ボックスエントリーのコントロールID</param>
    ''' <remarks></remarks>
    Public Sub OnSelectionboxCalloutDestroyed(id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSelectionboxCalloutDestroyed

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（選択ボックスの選択アイテム）
    ''' </summary>
    ''' <param name="Id">[IN]選択ボックスのコントロールID</param>
    ''' <remarks></remarks>
    Public Sub OnSelectionboxFocusChanged(Id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSelectionboxFocusChanged

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（選択ボックスのリストに登録時）
    ''' </summary>
    ''' <param name="id">選択ボックスリストのコントロールID</param>
    ''' <param name="item">[IN]追加または削除されたリストのアイテムインデックス</param>
    ''' <remarks></remarks>
    Public Sub OnSelectionboxListChanged(id As Integer, item As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSelectionboxListChanged

        ' Runs for every selection box and every item, whatever id and item are.
        ppage.PropMgrPage.SetCursor(2)

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（テキストボックス値の変更時）
    ''' </summary>
    ''' <param name="id">[IN]値を変更したテキストボックスのコントロールID</param>
    ''' <param name="Text">[IN]テキストボックスの現在の値</param>
    ''' <remarks></remarks>
    Public Sub OnTextboxChanged(id As Integer, text As String) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnTextboxChanged

    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（アクティベート時）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AfterActivation() Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.AfterActivation


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（キーストローク押下）
    ''' </summary>
    ''' <remarks></remarks>
    Public Function OnKeystroke(Wparam As Integer, Message As Integer, Lparam As Integer, Id As Integer) As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnKeystroke


    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（ポップアップメニュー選択時）
    ''' </summary>
    ''' <param name="Id">ポップアップメニュー項目IDを返す。</param>
    ''' <remarks></remarks>
    Public Sub OnPopupMenuItem(Id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnPopupMenuItem


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（ポップアップメニュー項目表示直前）
    ''' </summary>
    ''' <param name="Id">ポップアップメニュー項目に対するIDを返す。</param>
    ''' <param name="retval">[IN]メニュー項目の現在の状態 
    ''' Returns TRUE - メニュー項目を表示します。 FALSE - メニュー項目を表示しません。 
    ''' [OUT]返却値</param>
    ''' <remarks></remarks>
    Public Sub OnPopupMenuItemUpdate(Id As Integer, ByRef retval As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnPopupMenuItemUpdate


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（プレビューボタン押下時）
    ''' </summary>
    ''' <returns>true:プレビューが有効になる。 false:プレビューが無効になる。 </returns>
    ''' <remarks></remarks>
    Public Function OnPreview() As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnPreview


        ' Preview is always reported as enabled.
        Return True
    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（スライダーの位置が変更されたとき）
    ''' </summary>
    ''' <param name="Id">スライダーのコントロールID</param>
    ''' <param name="Value">[IN]スライダーの位置</param>
    ''' <remarks></remarks>
    Public Sub OnSliderPositionChanged(Id As Integer, Value As Double) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSliderPositionChanged


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（スライダーのトラッキングが終了したとき）
    ''' </summary>
    ''' <param name="Id">スライダーのコントロールID</param>
    ''' <param name="Value">[IN]スライダーの位置</param>
    ''' <remarks></remarks>
    Public Sub OnSliderTrackingCompleted(Id As Integer, Value As Double) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSliderTrackingCompleted


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（選択アイテムの送信時）
    ''' </summary>
    ''' <param name="Id">フォーカスのあるコントロールID</param>
    ''' <param name="Selection">選択された項目へのディスパッチポインタを返却</param>
    ''' <param name="SelType">swSelectType_e 列挙型から選択された項目に対する選択タイプを返却。</param>
    ''' <param name="ItemText">[IN] 選択された項目を記述するテキスト
    ''' [OUT] リストボックスに表示するテキスト</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OnSubmitSelection(Id As Integer, Selection As Object, SelType As Integer, ByRef ItemText As String) As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnSubmitSelection


        ' Every submitted selection is accepted, and ItemText is left as SOLIDWORKS passed it.
        Return True
    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（プロパティマネージャーページがタブをクリックした時）
    ''' </summary>
    ''' <param name="Id">タブがクリックされる前にフォーカスがあったコントロールID</param>
    ''' <returns>true：PMPがクリックされたタブに遷移します false：遷移を許可しません</returns>
    ''' <remarks></remarks>
    Public Function OnTabClicked(Id As Integer) As Boolean Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnTabClicked


        ' Switching tabs is always allowed, whichever control had focus.
        Return True
    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（元に戻す時）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnUndo() Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnUndo


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（What is New ツールバーコマンド押下時）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnWhatsNew() Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnWhatsNew


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（コントロール生成時）
    ''' </summary>
    ''' <param name="Id">生成するコントロールID</param>
    ''' <param name="Status">指定しないと作成されるwindowプログラム用に、指定する必要があります。</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OnWindowFromHandleControlCreated(Id As Integer, Status As Boolean) As Integer Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnWindowFromHandleControlCreated


    End Function

    ''' <summary>
    ''' プロパティマネージャーのイベント（コントロールフォーカス取得時）
    ''' </summary>
    ''' <param name="Id">フォーカスしたコントロールID</param>
    ''' <remarks></remarks>
    Public Sub OnGainedFocus(Id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnGainedFocus


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（ローカルメニュー押下時）
    ''' </summary>
    ''' <param name="Id">ローカルメニューがあるコントロールID</param>
    ''' <param name="PosX">カーソルのX位置（ポイント単位）</param>
    ''' <param name="PosY">カーソルのY位置（ポイント単位）</param>
    ''' <remarks></remarks>
    Public Sub OnListboxRMBUp(Id As Integer, PosX As Integer, PosY As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnListboxRMBUp


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（コントロールフォーカス喪失時）
    ''' </summary>
    ''' <param name="Id">フォーカスを失ったコントロールID</param>
    ''' <remarks></remarks>
    Public Sub OnLostFocus(Id As Integer) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnLostFocus


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（やり直し時）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnRedo() Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnRedo


    End Sub

    ''' <summary>
    ''' プロパティマネージャーのイベント（数値が惜しみなく調整されたときに発生する追加の番号ボックスコールバック）
    ''' </summary>
    ''' <param name="id">[IN]数値ボックスのコントロールID</param>
    ''' <param name="val">[IN]数値右の現在の値（単位なし）であり</param>
    ''' <remarks></remarks>
    Public Sub OnNumberBoxTrackingCompleted(id As Integer, val As Double) Implements SolidWorks.Interop.swpublished.PropertyManagerPage2Handler9.OnNumberBoxTrackingCompleted


    End Sub

End Class
