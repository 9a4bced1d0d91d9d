' Hosts a SolidWorks add-in that converts the active 3D model, a list of models, or a 2D drawing
' into line and dimension data in a separate drawing application, reached through the shared
' mdAppObj and pDBObj objects. It also registers the add-in, its commands, context menus and task
' pane. Each conversion entry point runs in the same order: read the settings bitmask, get the
' SolidWorks document, start the drawing application, pick or create its target document, load
' style files, save the document defaults, convert, then restore those defaults and release COM
' references. State shared outside these methods, such as edgMode, useFont, useMdlClr, DIM_MODE
' and layerCountShift, is set before GetViewEntities runs. ConnectToSW builds commands, event
' hooks, the property page and the task pane in that order, and DisconnectFromSW tears them down
' and forces garbage collection.
Option Strict Off
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools
Imports SolidWorksTools.File

<Guid("8ef3db13-f43f-452f-bc06-7aad5e2cda45")> _
<ComVisible(True)> _
<SwAddin(Description:="MD3DOutMAddIn description", Title:="MD3DOutMAddIn", LoadAtStartup:=True)> _
Partial Public Class MD3DOutMAddIn
    Implements SolidWorks.Interop.swpublished.SwAddin

    Public Const progRegName As String = "M-Draf3DPremium"

    Public Sub runMDraf()
        ' Starts the drawing application hidden and points pDBObj at the database of a fresh
        ' document; when StartMD reports failure nothing else is touched and pDBObj keeps its
        ' previous value.
        If StartMD() Then
            mdAppObj.Visible = False
            pDBObj = mdAppObj.NewDocument.DB
        End If
    End Sub
    '
    ' 3Dモデルを図面に変換する
    '
    Public Sub progOut()
        Dim iSdoc As ModelDoc2 = Nothing
        Dim sTitle As String
        Dim c As Long
        Dim dbObj As Object
        Dim envFile As String
        Dim dimFile As String
        Dim result As Boolean
        Dim pos(2) As Double
        Dim dftLayer As Long
        Dim dftColor As Long
        Dim dftLnStyle As Long
        Dim dftPen As Long
        Dim dftConst As Long
        Dim dftTFont As String
        Dim dftDFont As String
        Dim dftPFont As String
        Dim iniFlag As Integer
        Dim aFlag As Integer
        Dim pFlag As Integer
        Dim vwFlag As Integer
        Dim fontFlag As Integer
        Dim addFlag As Integer
        Dim envFlag As Integer
        ' The nine values filled by GetDefDspec are kept here so the ninth can be swapped for
        ' pDimPrec during conversion and all nine put back afterwards.
        Dim B0 As Double
        Dim B1 As Double
        Dim B2 As Double
        Dim B3 As Double
        Dim B4 As Double
        Dim B5 As Short
        Dim B6 As Short
        Dim B7 As Short
        Dim B8 As Short

        ' Every run starts from SwApp and resets the shared flags to off, so options from a
        ' previous command do not carry into this one.
        swAppObj = SwApp
        swAppObj.Visible = True
        ' ReadIniFile returns a bitmask tested bit by bit below: 1 sets vwFlag, 2 aFlag, 4 pFlag,
        ' 8 fontFlag, 16 addFlag and 32 envFlag. For example a mask of 18 (16+2) gives aFlag=1 and
        ' addFlag=1 with the rest 0. drawOut reads the same mask with its own bit assignments, so
        ' a change here does not carry over.
        iniFlag = ReadIniFile()

        aFlag = 0                       ' 図面自動保存
        pFlag = 0                       ' 図面自動印刷
        vwFlag = 0                      ' 基準ビューのみ
        envFlag = 0                     ' H22.09.14 周回ビュー
        fontFlag = 0
        addFlag = 0

        edgMode = 0

        useFont = 0
        If (iniFlag And 1) = 1 Then
            vwFlag = 1                  ' 基準ビューのみ
        End If

        If (iniFlag And 2) = 2 Then
            aFlag = 1
        End If
        If (iniFlag And 4) = 4 Then
            pFlag = 1
        End If
        If (iniFlag And 8) = 8 Then
            fontFlag = 1
        End If
        If (iniFlag And 16) = 16 Then
            addFlag = 1
        End If
        If (iniFlag And 32) = 32 Then
            envFlag = 1
        End If

        ' With auto-save on, the model comes from SetModelObj instead of GetDocObj(1); either may
        ' return Nothing, which ends the command before the drawing application is started.
        If aFlag = 1 Then               ' SWにライブラリを設定
            iSdoc = SetModelObj()
        Else
            iSdoc = GetDocObj(1)        ' 3Dモデル取得
        End If

        If IsNothing(iSdoc) Then Exit Sub

        sTitle = iSdoc.GetTitle()
        ' layerCountShift is reset to 1 on every run, and setAsmLayer receives vwFlag, before the
        ' drawing application is started.
        layerCountShift = 1
        setAsmLayer(vwFlag)

        ' If the drawing application cannot be started, the SolidWorks references are dropped and
        ' the method returns without touching any drawing document.
        If Not StartMD() Then
            iSdoc = Nothing
            swAppObj = Nothing
            Exit Sub
        End If
        If aFlag = 1 Then
            mdAppObj.Visible = False
        Else
            mdAppObj.Visible = True
        End If

        mdAppObj.Visible = False
        startPB()
        ' c holds the number of documents already open in the drawing application. Append mode is
        ' honoured only when c > 0; otherwise addFlag is forced to 0 so GetViewEntities treats the
        ' run as a new drawing. c is also passed on to SetLayerAttr.
        c = mdAppObj.DocCount
        If (addFlag = 1 And c > 0) Then
            dbObj = mdAppObj.ActiveDocument
            pDBObj = dbObj.DB
        Else
            addFlag = 0
            dbObj = mdAppObj.NewDocument
            pDBObj = dbObj.DB
        End If
        envFile = ""
        dimFile = ""
        ' Style files are loaded only when GetEnvFileName returns True; the names come back
        ' through its two ByRef string arguments, which start empty.
        result = GetEnvFileName(envFile, dimFile)
        If result Then
            pDBObj.ReadEnvStyleFile(envFile)
            pDBObj.ReadDefStyleFile(dimFile)
        End If

        If aFlag = 0 Then
            setActiveMD()
        End If
        ' The document defaults are captured after the style files are read, so the values
        ' restored at the end are the styled ones, not whatever the conversion leaves behind.
        dftLayer = pDBObj.DefLayer()
        dftColor = pDBObj.DefColor
        dftPen = pDBObj.DefPen
        dftLnStyle = pDBObj.DefLineStyle
        dftConst = pDBObj.DefConst

        dftTFont = pDBObj.GetDefTFont()
        dftDFont = pDBObj.GetDefDFont()
        dftPFont = pDBObj.GetDefPFont()

        ' From here on any failing statement is skipped rather than raised, so the restore and
        ' release steps below still run; the Err.Number check after the conversion is the only
        ' place a failure is noticed.
        On Error Resume Next

        If aFlag = 0 Then
            ' Input to the drawing application is disabled during conversion only when not
            ' auto-saving; it is re-enabled both in the error branch and unconditionally
            ' afterwards.
            mdAppObj.Enable = False
        End If

        SetLayerAttr(c, Nothing)        '124-233-3 2012/06/08

        If aFlag = 1 Then
            MkFld(drawTitleName)
        End If

        ' The model's user preference toggle read here is stored in useMdlClr, which the
        ' conversion code shares.
        useMdlClr = iSdoc.GetUserPreferenceToggle(444)

        pos(0) = 0#                     ' インデックス開始位置(X)
        pos(1) = 0#                     ' インデックス開始位置(Y)

        DIM_MODE = 0
        GetDocumentDimPrec(iSdoc)
        ' The ninth default value is replaced by pDimPrec, which GetDocumentDimPrec has just
        ' derived from the model, for the duration of GetViewEntities.
        pDBObj.GetDefDspec(B0, B1, B2, B3, B4, B5, B6, B7, B8)
        pDBObj.SetDefDspec(B0, B1, B2, B3, B4, B5, B6, B7, pDimPrec)
        swAttDef = Nothing
        '
        ' ラインデータに変換
        '
        GetViewEntities(0, fontFlag, addFlag, envFlag, pos, dbObj)

        ' GetViewEntities received addMode 0, the font, append and envFlag options from the ini
        ' mask, pos as the start position and the target document. Writing the saved value back
        ' here keeps pDimPrec from becoming the document's lasting default.
        pDBObj.SetDefDspec(B0, B1, B2, B3, B4, B5, B6, B7, B8)
        DIM_MODE = 0                    ' 寸法モード(0=寸法ﾓｰﾄﾞ,1=線要素後)

        ' A non-zero Err.Number means some step since Resume Next was switched on failed; the
        ' application is re-enabled and the error cleared so the restore steps start clean.
        If Not Err.Number = 0 Then
            mdAppObj.Enable = True
            Err.Clear()
        End If

        ' Auto-save writes the drawing to mdgFileName with origin (0,0) before the defaults are
        ' restored.
        If aFlag = 1 Then
            pos(0) = 0#
            pos(1) = 0#
            dbObj.SavePic(mdgFileName, pos, False)
        End If
        ' Putting back the captured defaults leaves the drawing document's settings as they were
        ' right after the style files were read.
        pDBObj.DefLayer = dftLayer
        pDBObj.DefColor = dftColor
        pDBObj.DefPen = dftPen
        pDBObj.DefLineStyle = dftLnStyle
        pDBObj.DefConst = dftConst
        pDBObj.SetDefTFont(dftTFont)
        pDBObj.SetDefDFont(dftDFont)
        pDBObj.SetDefPFont(dftPFont)

        mdAppObj.Enable = True
        ' Zoom to fit and the return to the default operation happen before the application is
        ' made visible, so the user first sees the whole result.
        dbObj.viewZoomAll(-1, True)
        dbObj.OpToDefault()
        mdAppObj.Visible = True
        stopPB()

        ' In auto-save mode the drawing document is closed after saving; the drawing application
        ' is brought forward again only when auto-print is also on.
        If aFlag = 1 Then               ' 2013.3.20 22.01.27
            dbObj.QuitDB(False)
            If pFlag = 1 Then
                mdAppObj.Visible = True
                setActiveMD()
            End If
        End If

        ' 2013.2.20 22.01.28 Add ↑
        On Error GoTo 0

        ' pDBObj and dbObj are released only in auto-save mode, where their document has just been
        ' closed; otherwise the document stays open for the user. mdAppObj is released on every
        ' path that reaches this point.
        If aFlag = 1 Then
            Marshal.ReleaseComObject(pDBObj)
            Marshal.ReleaseComObject(dbObj)
        End If
        Marshal.ReleaseComObject(mdAppObj)

        ' The SolidWorks model is closed by its title, and FreeModelObj runs after setActiveSW has
        ' switched focus back.
        swAppObj.QuitDoc(sTitle)
        If Not IsNothing(iSdoc) Then
            iSdoc = Nothing             '2011.09.25
        End If
        setActiveSW()
        FreeModelObj()
        swAppObj = Nothing
        '
        'ガーベジコレクション
        '
        GC.Collect()                                               ' 2011 1 12
        ' Collect, wait for finalizers, then collect again: COM wrappers freed by finalizers are
        ' only reclaimed by the second pass.
        GC.WaitForPendingFinalizers()                               ' 2011 1 12
        GC.Collect()                                               ' 2011 1 12
    End Sub
    '
    ' 複数3Dモデルを図面に変換する
    '
    Public Sub mulProgOut()
        Dim iniFlag As Integer
        Dim aFlag As Integer
        Dim pFlag As Integer
        Dim modlName As String
        Dim envFile As String
        Dim dimFile As String
        Dim isModel As ModelDoc2 = Nothing
        Dim c As Long
        Dim drwPath As String
        Dim envFlag As Boolean
        Dim drwSavePath As String
        Dim sTitle As String
        Dim pos(2) As Double
        Dim dftLayer As Long
        Dim dftColor As Long
        Dim dftLnStyle As Long
        Dim dftPen As Long
        Dim dftConst As Long
        Dim dftTFont As String
        Dim dftDFont As String
        Dim dftPFont As String
        Dim dbObj As Object
        Dim entCount As Long

        ' Converts each model named in a list file into its own drawing document, one at a time.
        ' Only bits 2 (auto-save) and 4 (auto-print) of the ini mask are used, because
        ' GetViewEntities is always called here with zero options.
        swAppObj = SwApp
        swAppObj.Visible = True

        iniFlag = ReadIniFile()

        aFlag = 0                       ' 図面自動保存
        pFlag = 0                       ' 図面自動印刷

        edgMode = 0

        useFont = 0
        If (iniFlag And 2) = 2 Then
            aFlag = 1
        End If
        If (iniFlag And 4) = 4 Then
            pFlag = 1
        End If
        layerCountShift = 1

        If Not StartMD() Then
            isModel = Nothing
            swAppObj = Nothing
            Exit Sub
        End If
        If aFlag = 1 Then
            mdAppObj.Visible = False
        Else
            mdAppObj.Visible = True
        End If
        mdAppObj.Visible = False
        startPB()
        c = mdAppObj.DocCount

        envFile = ""
        dimFile = ""
        ' envFlag here is the Boolean from GetEnvFileName, unlike the bitmask-derived envFlag in
        ' progOut; it decides whether each new document loads the style files.
        envFlag = GetEnvFileName(envFile, dimFile)

        ' Resume Next is switched on before the list loop, so one failing model has its failing
        ' statements skipped and the loop carries on to the next pair of lines.
        On Error Resume Next

        If aFlag = 1 Then
            MkFld(drawTitleName)
        End If

        ' GetDrawName(5) supplies the path of the list file read below.
        drwPath = GetDrawName(5)
        ' The list file is read as Shift_JIS, two lines per model: the model to open, then the
        ' path its drawing is saved to. If the last line has no partner, drwSavePath is Nothing.
        ' A list that cannot be opened leaves the reader unset, and the loop is skipped.
        Dim reader As System.IO.StreamReader = New System.IO.StreamReader(drwPath, System.Text.Encoding.GetEncoding("Shift_JIS"))
        ' Peek returns -1 at the end of the stream, which ends the loop; each pass consumes two
        ' lines.
        Do While Not IsNothing(reader) AndAlso reader.Peek() > -1
            modlName = reader.ReadLine
            drwSavePath = reader.ReadLine
            isModel = GetDrawObj(modlName)
            ' When GetDrawObj returns Nothing for a name, the pair is skipped and no drawing
            ' document is created for it.
            If Not IsNothing(isModel) Then
                '****************************
                sTitle = isModel.GetTitle()
                ' Every model gets a fresh drawing document, discarded again at the end of this
                ' block, so outputs never share a database. c was read once before the loop and is
                ' passed unchanged to SetLayerAttr for each model.
                dbObj = mdAppObj.NewDocument
                pDBObj = dbObj.DB

                If envFlag Then
                    pDBObj.ReadEnvStyleFile(envFile)
                    pDBObj.ReadDefStyleFile(dimFile)
                End If

                SetLayerAttr(c, Nothing)

                ' Defaults are captured here after SetLayerAttr, whereas progOut captures them
                ' before it.
                dftLayer = pDBObj.DefLayer()
                dftColor = pDBObj.DefColor
                dftPen = pDBObj.DefPen
                dftLnStyle = pDBObj.DefLineStyle
                dftConst = pDBObj.DefConst

                dftTFont = pDBObj.GetDefTFont()
                dftDFont = pDBObj.GetDefDFont()
                dftPFont = pDBObj.GetDefPFont()

                useMdlClr = isModel.GetUserPreferenceToggle(444)

                pos(0) = 0#             ' インデックス開始位置(X)
                pos(1) = 0#             ' インデックス開始位置(Y)
                DIM_MODE = 0

                ' The FeatureManager pane is hidden while entities are read and shown again
                ' afterwards, once per model.
                Dim swExt As ModelDocExtension = isModel.Extension
                GetDocumentDimPrec(isModel)
                swExt.HideFeatureManager(True)
                GetViewEntities(0, 0, 0, 0, pos, dbObj)
                swExt.HideFeatureManager(False)

                DIM_MODE = 0

                If Not Err.Number = 0 Then
                    mdAppObj.Enable = True
                    Err.Clear()
                End If
                ' With auto-save, the drawing is written to the path from the list only when at
                ' least one entity was created; an EntCount of 0 leaves no file for that model.
                If aFlag = 1 Then
                    entCount = pDBObj.EntCount
                    '
                    ' 要素が作成されているかチェックを行う
                    '
                    If entCount > 0 Then
                        pos(0) = 0#
                        pos(1) = 0#
                        dbObj.SavePic(drwSavePath, pos, False)
                    End If
                End If
                pDBObj.DefLayer = dftLayer
                pDBObj.DefColor = dftColor
                pDBObj.DefPen = dftPen
                pDBObj.DefLineStyle = dftLnStyle
                pDBObj.DefConst = dftConst
                pDBObj.SetDefTFont(dftTFont)
                pDBObj.SetDefDFont(dftDFont)
                pDBObj.SetDefPFont(dftPFont)

                mdAppObj.Enable = True
                dbObj.viewZoomAll(-1, True)
                dbObj.OpToDefault()
                ' The drawing document is discarded without saving and the SolidWorks model
                ' closed, so nothing stays open between models; clearing isModel leaves nothing
                ' for the check after the loop.
                dbObj.QuitDB(False)
                swAppObj.QuitDoc(sTitle)

                isModel = Nothing
                FreeModelObj()
                '****************************
            End If
            drwSavePath = ""
            modlName = ""
        Loop
        reader.Close()

        stopPB()

        ' The drawing application becomes visible again only when both auto-save and auto-print
        ' are on; in every other case it stays hidden as set before the loop.
        If aFlag = 1 Then               ' 2013.3.20 22.01.27
            If pFlag = 1 Then
                mdAppObj.Visible = True
                setActiveMD()
            End If
        End If

        On Error GoTo 0

        ' Only mdAppObj is released here, since each per-model document was already closed inside
        ' the loop. A single GC.Collect follows, not the three-step sequence in progOut.
        Marshal.ReleaseComObject(mdAppObj)
        If Not IsNothing(isModel) Then
            isModel = Nothing
        End If
        setActiveSW()
        FreeModelObj()
        swAppObj = Nothing

        GC.Collect()
    End Sub
    '
    ' 断面形状を切り取る（試作）
    '
    Public Sub sectOut()
        Dim iSdoc As ModelDoc2 = Nothing
        Dim sTitle As String
        Dim c As Long
        Dim mdlObj As Object
        Dim envFile As String
        Dim dimFile As String
        Dim result As Boolean
        Dim pos(2) As Double
        Dim dftLayer As Long
        Dim dftColor As Long
        Dim dftLnStyle As Long
        Dim dftPen As Long
        Dim dftConst As Long
        Dim dftTFont As String
        Dim dftDFont As String
        Dim dftPFont As String

        swAppObj = SwApp
        swAppObj.Visible = True
        edgMode = 0
        useFont = 0

        ' Fetches the model with GetDocObj(2) and converts it with every option at 0; no ini mask
        ' is read, so auto-save, append and font options never apply here.
        iSdoc = GetDocObj(2)            ' 3Dモデル取得
        If IsNothing(iSdoc) Then Exit Sub

        sTitle = iSdoc.GetTitle()
        If Not StartMD() Then
            iSdoc = Nothing
            swAppObj = Nothing
            Exit Sub
        End If
        ' The drawing application is shown, then hidden while the progress display runs, and made
        ' visible only when conversion and restore are done.
        mdAppObj.Visible = True
        mdAppObj.Visible = False
        startPB()
        c = mdAppObj.DocCount
        ' A new drawing document is always created; the existing document count c only feeds
        ' SetLayerAttr.
        mdlObj = mdAppObj.NewDocument
        pDBObj = mdlObj.DB
        envFile = ""
        dimFile = ""
        result = GetEnvFileName(envFile, dimFile)
        If result Then
            pDBObj.ReadEnvStyleFile(envFile)
            pDBObj.ReadDefStyleFile(dimFile)
        End If
        setActiveMD()
        dftLayer = pDBObj.DefLayer()
        dftColor = pDBObj.DefColor
        dftPen = pDBObj.DefPen
        dftLnStyle = pDBObj.DefLineStyle
        dftConst = pDBObj.DefConst

        dftTFont = pDBObj.GetDefTFont()
        dftDFont = pDBObj.GetDefDFont()
        dftPFont = pDBObj.GetDefPFont()

        On Error Resume Next

        mdAppObj.Enable = False

        SetLayerAttr(c, Nothing)

        useMdlClr = iSdoc.GetUserPreferenceToggle(444)

        pos(0) = 0#                     ' インデックス開始位置(X)
        pos(1) = 0#                     ' インデックス開始位置(Y)

        DIM_MODE = 0                    ' 寸法モード(0=寸法ﾓｰﾄﾞ,1=線要素後)
        GetDocumentDimPrec(iSdoc)

        ' ラインデータに変換
        GetViewEntities(0, 0, 0, 0, pos, mdlObj)
        DIM_MODE = 0

        If Not Err.Number = 0 Then
            mdAppObj.Enable = True
            Err.Clear()
        End If

        pDBObj.DefLayer = dftLayer
        pDBObj.DefColor = dftColor
        pDBObj.DefPen = dftPen
        pDBObj.DefLineStyle = dftLnStyle
        pDBObj.DefConst = dftConst
        pDBObj.SetDefTFont(dftTFont)
        pDBObj.SetDefDFont(dftDFont)
        pDBObj.SetDefPFont(dftPFont)

        mdAppObj.Enable = True
        mdlObj.viewZoomAll(-1, True)
        mdlObj.OpToDefault()

        mdAppObj.Visible = True
        stopPB()
        ' 2013.2.20 22.01.28 Add ↑
        On Error GoTo 0

        ' The model is closed with CloseDoc, where the other entry points use QuitDoc. The drawing
        ' document stays open for the user, and only mdAppObj is released.
        swAppObj.CloseDoc(sTitle)
        Marshal.ReleaseComObject(mdAppObj)
        If Not IsNothing(iSdoc) Then
            iSdoc = Nothing
        End If
        setActiveSW()
        FreeModelObj()
        swAppObj = Nothing
        '
        'ガーベジコレクション
        '
        GC.Collect()
    End Sub
    '
    ' 図面を取り込む
    '
    Public Sub drawOut()
        Dim iDdoc As ModelDoc2 = Nothing
        Dim sTitle As String
        Dim c As Long
        Dim addMode As Long
        Dim pFlag As Integer
        Dim aFlag As Integer
        Dim vwFlag As Integer
        Dim selFlag As Integer
        Dim workFlag As Integer
        Dim dbObj As Object
        Dim vwDoc As Object
        Dim envFile As String
        Dim dimFile As String
        Dim result As Boolean
        Dim pos(2) As Double
        Dim dftLayer As Long
        Dim dftColor As Long
        Dim dftLnStyle As Long
        Dim dftPen As Long
        Dim dftConst As Long
        Dim dftTFont As String
        Dim dftDFont As String
        Dim dftPFont As String
        Dim iniFlag As Integer
        Dim viewID As Long

        swAppObj = SwApp
        swAppObj.Visible = True
        iniFlag = ReadIniFile()

        ' Here aFlag starts at 1 and bit 2 clears it. The bits are: 2 clears aFlag, 4 sets pFlag,
        ' 8 useFont, 16 selFlag, 32 vwFlag, 64 edgMode, and 128 sets workFlag to 2. For example a
        ' mask of 20 (16+4) keeps aFlag=1 and sets pFlag=1 and selFlag=1.
        aFlag = 1                       ' 図面自動保存
        pFlag = 0                       ' 図面自動印刷
        useFont = 0
        selFlag = 0
        vwFlag = 0                      ' 基準ビューのみ
        workFlag = 0
        edgMode = 0

        If (iniFlag And 2) = 2 Then
            aFlag = 0
        End If
        If (iniFlag And 4) = 4 Then
            pFlag = 1
        End If
        If (iniFlag And 8) = 8 Then
            useFont = 1
        End If
        If (iniFlag And 16) = 16 Then
            selFlag = 1
        End If
        If (iniFlag And 32) = 32 Then
            vwFlag = 1                  ' 基準ビューのみ
        End If
        If (iniFlag And 64) = 64 Then
            edgMode = 1
        End If
        If (iniFlag And 128) = 128 Then
            workFlag = 2
        End If

        ' The 2D drawing is fetched with GetDocObj(3); when it is Nothing, no drawing application
        ' is started.
        iDdoc = GetDocObj(3)            ' 2次元図面取得
        If IsNothing(iDdoc) Then Exit Sub

        sTitle = iDdoc.GetTitle()
        layerCountShift = 1
        setAsmLayer(vwFlag)
        If Not StartMD() Then           '06,27,2012
            iDdoc = Nothing
            swAppObj = Nothing
            Exit Sub
        End If
        ' aFlag decides whether the drawing application is shown at this point, but it is hidden
        ' right after in either case while the progress display runs.
        If aFlag = 1 Then
            mdAppObj.Visible = True
        Else
            mdAppObj.Visible = False
        End If

        mdAppObj.Visible = False
        startPB()
        c = mdAppObj.DocCount
        ' pFlag with at least one open document switches to append mode. Entities then go into the
        ' active document's WorkDB through pDBObj while dbObj keeps its main DB, and addMode=1 is
        ' passed to GetViewEntities. Otherwise a new document is made, dbObj stays Nothing and
        ' addMode is 0.
        If (pFlag = 1 And c > 0) Then
            vwDoc = mdAppObj.ActiveDocument
            dbObj = vwDoc.DB
            pDBObj = vwDoc.WorkDB
            addMode = 1
        Else
            vwDoc = mdAppObj.NewDocument
            pDBObj = vwDoc.DB
            dbObj = Nothing
            addMode = 0
        End If

        envFile = ""
        dimFile = ""
        result = GetEnvFileName(envFile, dimFile)
        If result Then
            ' Style files are read into pDBObj, which in append mode is the work database, not the
            ' main one.
            pDBObj.ReadEnvStyleFile(envFile)
            pDBObj.ReadDefStyleFile(dimFile)
        End If

        If aFlag = 1 Then
            setActiveMD()
        End If

        dftLayer = pDBObj.DefLayer()
        dftColor = pDBObj.DefColor
        dftPen = pDBObj.DefPen
        dftLnStyle = pDBObj.DefLineStyle
        dftConst = pDBObj.DefConst

        dftTFont = pDBObj.GetDefTFont()
        dftDFont = pDBObj.GetDefDFont()
        dftPFont = pDBObj.GetDefPFont()

        On Error Resume Next

        mdAppObj.Enable = False

        ' SetLayerAttr gets the main database in append mode and Nothing otherwise; the other
        ' entry points always pass Nothing.
        SetLayerAttr(c, dbObj)

        useMdlClr = iDdoc.GetUserPreferenceToggle(444)

        ' DIM_MODE is 1 only during this import and goes back to 0 right after the entities are
        ' read.
        DIM_MODE = 1                    ' 寸法モード(0=寸法ﾓｰﾄﾞ,1=線要素後)

        pos(0) = 0#                     ' インデックス開始位置(X)
        pos(1) = 0#                     ' インデックス開始位置(Y)

        GetDocumentDimPrec(iDdoc)       '2014.8.19 bug 37

        ' With selFlag only the selected entities are taken, and none of the append or view
        ' arguments are passed; otherwise all views are read, with workFlag in the fourth argument
        ' slot.
        If selFlag = 1 Then             '2011.09.25 ビュー選択削除による仮処置 2011.10.05
            GetSelectEntities()
        Else
            GetViewEntities(addMode, 0, 0, workFlag, pos, vwDoc)
        End If

        DIM_MODE = 0                    ' 寸法モード(0=寸法ﾓｰﾄﾞ,1=線要素後)

        If Not Err.Number = 0 Then
            mdAppObj.Enable = True
            Err.Clear()
        End If
        pDBObj.DefLayer = dftLayer
        pDBObj.DefColor = dftColor
        pDBObj.DefPen = dftPen
        pDBObj.DefLineStyle = dftLnStyle
        pDBObj.DefConst = dftConst
        pDBObj.SetDefTFont(dftTFont)
        pDBObj.SetDefDFont(dftDFont)
        pDBObj.SetDefPFont(dftPFont)

        mdAppObj.Enable = True
        ' In append mode the work database is merged into the active view at pos by
        ' cmdAppendWorkDB and the whole document redrawn; a new document is zoomed to fit instead.
        If (pFlag = 1 And c > 0) Then
            If aFlag = 0 Then
                mdAppObj.Visible = True
                setActiveMD()
            End If
            viewID = vwDoc.ActiveView
            viewID = vwDoc.cmdAppendWorkDB(0, pos(0), pos(1), "")      ' 複数用紙順に合成
            vwDoc.ReDrawAll()
            vwDoc.OpToDefault()
        Else
            vwDoc.viewZoomAll(-1, True)
            vwDoc.OpToDefault()
        End If

        If aFlag = 0 Then
            mdAppObj.Visible = True
            setActiveMD()
        End If
        mdAppObj.Visible = True
        stopPB()

        ' After an append, a select filter picks the entities whose M-Draf3DAp property is "2";
        ' they are redrawn, and then that property item is deleted from dbObj.
        If (pFlag = 1 And c > 0) Then
            dbObj.SetSFilterProp("M-Draf3DAp", "2")
            dbObj.SelectAll(0)
            vwDoc.ReDrawAll()
            dbObj.SDelPropItem("M-Draf3DAp")
        End If


        ' 2013.2.20 22.01.28 Add ↑
        On Error GoTo 0

        ' Only mdAppObj is released, so the target drawing stays open; the SolidWorks drawing is
        ' then closed by title.
        Marshal.ReleaseComObject(mdAppObj)
        If Not IsNothing(dbObj) Then
            dbObj = Nothing                 ' 2013.2.20 22.01.28 Add
        End If
        If workFlag = 2 Then
            swAppObj.QuitDoc(sTitle)
        Else
            swAppObj.QuitDoc(sTitle)
        End If
        If Not IsNothing(iDdoc) Then
            iDdoc = Nothing             '2011.09.25
        End If
        setActiveSW()
        FreeModelObj()
        '
        'ガーベジコレクション
        '
        GC.Collect()                                               ' 2011 1 12
    End Sub
    '
    ' DXf変換
    '
    Public Sub drawOutDxf()
        ' Starts the drawing application and opens the file named by mdgFileName in it; no
        ' SolidWorks document is read, and the bitmask returned by ReadIniFile is discarded.
        swAppObj = SwApp
        swAppObj.Visible = True
        ReadIniFile()

        If StartMD() = False Then
            swAppObj = Nothing
            Exit Sub
        End If
        mdAppObj.Visible = True
        mdAppObj.OpenFile(mdgFileName)
    End Sub

    Public Sub setTaskPane()

        pTaskPanView = Nothing

        ' The image folder is derived from the SolidWorks executable path: the last six
        ' characters, the length of "Kernel", are cut off and the images subfolder appended. For
        ' "D:\App\Kernel" that gives "D:\App\Application\Suite\images\".
        Dim s As String = SwApp.GetExecutablePath

        Dim l As String = Left(s, Len(s) - Len("Kernel"))

        l = l & "Application\Suite\images\"

        ' szPNGPath(5) declares six slots, one per icon size from 20 to 128 pixels, in the order
        ' CreateTaskpaneView3 receives them.
        Dim szPNGPath(5) As String

        szPNGPath(0) = l & "UTaskPane_20.png"
        szPNGPath(1) = l & "UTaskPane_32.png"
        szPNGPath(2) = l & "UTaskPane_40.png"
        szPNGPath(3) = l & "UTaskPane_64.png"
        szPNGPath(4) = l & "UTaskPane_96.png"
        szPNGPath(5) = l & "UTaskPane_128.png"

        Dim taskpaneTitle As String = "M-Draf3D ﾀｽｸﾊﾟﾈﾙ"

        pTaskPanView = SwApp.CreateTaskpaneView3(szPNGPath,
                          taskpaneTitle)

        ' The form is created after the view so its window handle can be handed over as a 64-bit
        ' value. pTaskPanView was cleared first, so a failed creation leaves Nothing for
        ' delTaskPane instead of a stale view.
        TaskPaneFormCtrl = New TaskPaneForm()
        pTaskPanView.DisplayWindowFromHandlex64(TaskPaneFormCtrl.Handle.ToInt64)
    End Sub

    Public Sub delTaskPane()
        ' Deletes the view only if setTaskPane created one; the field itself is not cleared.
        If Not IsNothing(pTaskPanView) Then
            pTaskPanView.DeleteView()
        End If
    End Sub

    ''' <summary>
    ''' iSwApp is set in ConnectToSW and released in DisconnectFromSW; the conversion entry points
    ''' read it through SwApp, so they only work while the add-in is connected.
    ''' </summary>
    Private WithEvents iSwApp As SolidWorks.Interop.sldworks.SldWorks
    Private iCmdMgr As SolidWorks.Interop.sldworks.ICommandManager
    Private addinID As Integer
    ''' <summary>
    ''' openDocs maps each open ModelDoc2, keyed by the document object itself, to its
    ''' DocumentEventHandler. It is created in ConnectToSW before any handler is attached.
    ''' </summary>
    Private openDocs As Hashtable

    Private SwEventPtr As SolidWorks.Interop.sldworks.SldWorks

    Private ppage As UserPMPage
    Private iBmp As BitmapHandler
    Private frame As SolidWorks.Interop.sldworks.IFrame
    Private bRet As Boolean
    ''' <summary>
    ''' registerID comes from RegisterThirdPartyPopupMenu in AddCommandMgr and is reused by
    ''' PopupCallbackFunction to show the same menu.
    ''' </summary>
    Private registerID As Integer
    Private pTaskPanView As SolidWorks.Interop.sldworks.TaskpaneView
    Private TaskPaneFormCtrl As TaskPaneForm

    Public Const mainCmdGroupID As Integer = 0
    ''' <summary>
    ''' mainItemID1 and mainItemID2 are the user IDs of the two command items; AddCommandMgr
    ''' compares them with the IDs stored in the registry for group mainCmdGroupID.
    ''' </summary>
    Public Const mainItemID1 As Integer = 0
    Public Const mainItemID2 As Integer = 1
    Public Const flyoutGroupID As Integer = 91

    Public ReadOnly Property SwApp() As SolidWorks.Interop.sldworks.SldWorks
        Get
            Return iSwApp
        End Get
    End Property

    Public ReadOnly Property CmdMgr() As SolidWorks.Interop.sldworks.ICommandManager
        Get
            Return iCmdMgr
        End Get
    End Property

    Public ReadOnly Property OpenDocumentsTable() As Hashtable
        Get
            Return openDocs
        End Get
    End Property

    '<summary>COMレジストリへの登録</summary>
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)

        ' Reads this class's SwAddin attribute for the Description and Title values. If the
        ' attribute is absent, SWattr stays Nothing and the first use of it raises the
        ' NullReferenceException handled below.
        Dim SWattrArr() As Object
        Dim SWattr As SwAddinAttribute = Nothing

        SWattrArr = System.Attribute.GetCustomAttributes(GetType(MD3DOutMAddIn), GetType(SwAddinAttribute))
        If SWattrArr.Length > 0 Then
            SWattr = CType(SWattrArr(0), SwAddinAttribute)
        End If

        Try
            Dim hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
            Dim hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

            ' The machine-wide key is named after the class GUID in braces and gets default value
            ' 0 plus Description and Title; the per-user startup key gets default value 2.
            ' CreateSubKey opens an existing key, so registering twice only overwrites the values.
            Dim keyname = "SOFTWARE\M-Draf3DPremium\Addins\{" & t.GUID.ToString & "}"
            Dim addinkey As Microsoft.Win32.RegistryKey = hklm.CreateSubKey(keyname)
            addinkey.SetValue(Nothing, 0)

            addinkey.SetValue("Description", SWattr.Description)
            addinkey.SetValue("Title", SWattr.Title)

            keyname = "Software\M-Draf3DPremium\AddInsStartup\{" & t.GUID.ToString & "}"
            addinkey = hkcu.CreateSubKey(keyname)
            addinkey.SetValue(Nothing, 2)

        Catch nle As NullReferenceException
            Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & nle.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & nle.Message)
        Catch e As Exception
            Console.WriteLine("There was a problem registering this dll: " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " & e.Message)
        End Try
    End Sub
    '<summary>COMレジストリからの削除</summary>
    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Try
            Dim hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
            Dim hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

            Dim keyname = "SOFTWARE\M-Draf3DPremium\Addins\{" & t.GUID.ToString & "}"
            ' DeleteSubKey throws when the key is missing, so a missing machine key ends in the
            ' general handler's message box and the per-user key is then not deleted.
            hklm.DeleteSubKey(keyname)
            keyname = "Software\M-Draf3DPremium\AddInsStartup\{" & t.GUID.ToString & "}"
            hkcu.DeleteSubKey(keyname)

        Catch nle As NullReferenceException
            Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & nle.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & nle.Message)
        Catch e As Exception
            Console.WriteLine("There was a problem unregistering this dll: " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " & e.Message)
        End Try
    End Sub

    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW

        ' Order matters: the command manager must be fetched before AddCommandMgr uses it, and
        ' openDocs must exist before AttachEventHandlers looks documents up in it. The Cookie is
        ' kept as addinID for the popup menu calls.
        iSwApp = ThisSW
        addinID = Cookie
        iSwApp.SetAddinCallbackInfo2(0, Me, addinID)
        iCmdMgr = iSwApp.GetCommandManager(Cookie)
        AddCommandMgr()
        SwEventPtr = iSwApp
        openDocs = New Hashtable()
        AttachEventHandlers()
        AddPMP()
        setTaskPane()
        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW

        ' Teardown runs roughly in reverse: the task pane, commands, property page and event hooks
        ' go first, while iCmdMgr and iSwApp are still valid, and only then are those two COM
        ' references released.
        delTaskPane()
        RemoveCommandMgr()
        RemovePMP()
        DetachEventHandlers()
        Marshal.ReleaseComObject(iCmdMgr)
        iCmdMgr = Nothing
        Marshal.ReleaseComObject(iSwApp)
        iSwApp = Nothing
        'The addin _must_ call GC.Collect() here in order to retrieve all managed code pointers
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()

        Return True
    End Function

    Public Sub AddCommandMgr()
        ' The bitmap helper is created once per connection and disposed in RemoveCommandMgr; it
        ' returns a file path for each embedded PNG resource, and those paths fill the icon lists.
        If iBmp Is Nothing Then
            iBmp = New BitmapHandler()
        End If
        Dim cmdGroup As SolidWorks.Interop.sldworks.ICommandGroup
        Dim thisAssembly As System.Reflection.Assembly
        Dim Title As String = "VB Addin"
        Dim ToolTip As String = "VB Addin"

        Dim docTypes As Integer() = New Integer() {CInt(swDocumentTypes_e.swDocASSEMBLY), _
                                               CInt(swDocumentTypes_e.swDocDRAWING), _
                                               CInt(swDocumentTypes_e.swDocPART)}

        thisAssembly = System.Reflection.Assembly.GetAssembly(Me.GetType())

        Dim cmdGroupErr As Integer = 0
        Dim ignorePrevious As Boolean = False

        Dim registryIDs As Object = Nothing
        ' GetGroupDataFromRegistry returns False when nothing is stored for the group. Only when
        ' data exists are the stored IDs compared, and a mismatch sets ignorePrevious so
        ' CreateCommandGroup2 discards the saved layout.
        Dim getDataResult As Boolean = iCmdMgr.GetGroupDataFromRegistry(mainCmdGroupID, registryIDs)

        Dim knownIDs(1) As Integer
        knownIDs(0) = mainItemID1
        knownIDs(1) = mainItemID2

        If getDataResult Then
            If Not CompareIDs(registryIDs, knownIDs) Then 'if the IDs don't match, reset the commandGroup
                ignorePrevious = True
            End If
        End If
        cmdGroup = iCmdMgr.CreateCommandGroup2(mainCmdGroupID, _
                                   Title, ToolTip, "", -1, ignorePrevious, cmdGroupErr)

        ' Without a command group or an assembly nothing can be built, so the method stops by
        ' throwing.
        If cmdGroup Is Nothing Or thisAssembly Is Nothing Then
            Throw New NullReferenceException()
        End If

        Const NUMICONS As Integer = 7
        Dim icons(NUMICONS - 1) As String
        Dim iconsPM(NUMICONS - 1) As String
        iconsPM(0) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.toolbar20x.png", thisAssembly)
        iconsPM(1) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.toolbar32x.png", thisAssembly)
        iconsPM(2) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.toolbar40x.png", thisAssembly)
        iconsPM(3) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.toolbar64x.png", thisAssembly)
        iconsPM(4) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.toolbar96x.png", thisAssembly)
        iconsPM(5) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.toolbar128x.png", thisAssembly)

        icons(0) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.mainicon_20.png", thisAssembly)
        icons(1) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.mainicon_32.png", thisAssembly)
        icons(2) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.mainicon_40.png", thisAssembly)
        icons(3) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.mainicon_64.png", thisAssembly)
        icons(4) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.mainicon_96.png", thisAssembly)
        icons(5) = iBmp.CreateFileFromResourceBitmap("MD3DOutMAddIn.mainicon_128.png", thisAssembly)

        cmdGroup.IconList = iconsPM
        cmdGroup.MainIconList = icons

        ' Both items go on the menu and the toolbar. Their callback and enable names are resolved
        ' by name against methods of this class, so CreateCube, ShowPMP and PMPEnable must keep
        ' those names.
        Dim menuToolbarOption As Integer = (CInt(swCommandItemType_e.swMenuItem) Or CInt(swCommandItemType_e.swToolbarItem))
        Dim cmd1 As Integer = cmdGroup.AddCommandItem2("CreateCube", -1, "Create a cube", "Create cube", 0, "CreateCube", "", mainItemID1, menuToolbarOption)
        Dim cmd2 As Integer = cmdGroup.AddCommandItem2("Show PMP", -1, "Display sample property manager", "Show PMP", 2, "ShowPMP", "PMPEnable", mainItemID2, menuToolbarOption)

        cmdGroup.HasToolbar = True
        cmdGroup.HasMenu = True
        cmdGroup.Activate()

        ' The flyout reuses the group's icon lists, and FlyoutCallback rebuilds its items.
        Dim flyoutGroup As SolidWorks.Interop.sldworks.FlyoutGroup = iCmdMgr.CreateFlyoutGroup2(flyoutGroupID, _
                        "Dynamic Flyout", "Flyout Tooltip", "Flyout Hint", cmdGroup.MainIconList, cmdGroup.IconList, "FlyoutCallback", "FlyoutEnable")

        flyoutGroup.AddCommandItem("FlyoutCommand 1", "test", 0, "FlyoutCommandItem1", "FlyoutEnableCommandItem1")

        flyoutGroup.FlyoutType = 0

        ' One tab per document type. Because And binds tighter than Or, an existing tab is removed
        ' when no group data was stored, and the removal is always attempted when ignorePrevious
        ' is set. A tab is then built only if none remains, so an existing tab that needs no reset
        ' is kept.
        For Each docType As Integer In docTypes
            Dim cmdTab As SolidWorks.Interop.sldworks.ICommandTab
            cmdTab = iCmdMgr.GetCommandTab(docType, Title)

            'If cmdTab IsNot Nothing then either the CommandTab exists but no the CommandGroup,
            ' Or the commandGroup is being recreated.  Either way, remove the commandTab.
            If cmdTab IsNot Nothing And Not getDataResult Or ignorePrevious Then
                iCmdMgr.RemoveCommandTab(cmdTab)
                cmdTab = Nothing
            End If

            'Create the command tab
            If cmdTab Is Nothing Then
                cmdTab = iCmdMgr.AddCommandTab(docType, Title)
                Dim cmdBox As SolidWorks.Interop.sldworks.CommandTabBox = cmdTab.AddCommandTabBox()

                ' The first box holds the two commands and the toolbar, each with text type 4; the
                ' second holds the flyout with text type 2 and is followed by a separator.
                Dim cmdIDs(3) As Integer
                Dim textType(3) As Integer

                cmdIDs(0) = cmdGroup.CommandID(cmd1)
                textType(0) = 4
                cmdIDs(1) = cmdGroup.CommandID(cmd2)
                textType(1) = 4
                cmdIDs(2) = cmdGroup.ToolbarId
                textType(2) = 4

                cmdBox.AddCommands(cmdIDs, textType)


                Dim cmdBox2 As SolidWorks.Interop.sldworks.CommandTabBox = cmdTab.AddCommandTabBox()
                Dim cmdIDs2(1) As Integer
                Dim textType2(1) As Integer

                cmdIDs2(0) = flyoutGroup.CmdID
                textType2(0) = 2

                cmdBox2.AddCommands(cmdIDs2, textType2)

                cmdTab.AddSeparator(cmdBox2, cmdIDs2(0))
            End If
        Next

        'Add sub-menu to part popup menu
        frame = iSwApp.Frame()
        ' Adds the popup icon to the context menu for faces in part documents; its callback and
        ' enable methods are also named methods of this class.
        bRet = frame.AddMenuPopupIcon3(swDocumentTypes_e.swDocPART, swSelectType_e.swSelFACES, "third-party context-sensitive", addinID, "PopupCallbackFunction", "PopupEnable", "", cmdGroup.MainIconList)

        'First call RegisterThirdPartyPopupMenu and then use returned value "registerID" in AddItemToThirdPartyPopupMenu2
        registerID = iSwApp.RegisterThirdPartyPopupMenu()

        'Add sub-menu items
        bRet = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Menu Break", addinID, "", "", "", "", "", 1)

        ' Test1, Test4, Test5 and the unnamed item all share TestCallback and EnableTest; the
        ' "Menu Break" and "separator" entries, with last arguments 1 and 2, carry no callbacks.
        bRet = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Test1", addinID, "TestCallback", "EnableTest", "", "Test1", icons(0), 0)

        bRet = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Test4", addinID, "TestCallback", "EnableTest", "", "Test4", icons(0), 0)
        bRet = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "separator", addinID, "", "", "", "", "", 2)
        bRet = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Test5", addinID, "TestCallback", "EnableTest", "", "Test5", icons(0), 0)
        bRet = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "", addinID, "TestCallback", "EnableTest", "", "NoOp", icons(0), 0)

        thisAssembly = Nothing
    End Sub

    Public Sub RemoveCommandMgr()
        Try
            ' Any failure here is swallowed so DisconnectFromSW still goes on to detach events; if
            ' iBmp.Dispose throws, the two groups are not removed.
            iBmp.Dispose()

            iCmdMgr.RemoveCommandGroup(mainCmdGroupID)
            iCmdMgr.RemoveFlyoutGroup(flyoutGroupID)

        Catch e As Exception
            'Eat any errors here to make sure we unhook events 
        End Try

    End Sub

    Public Function AddPMP() As Boolean
        ' The page is built once per connection from the application and this add-in; RemovePMP
        ' only drops the reference.
        ppage = New UserPMPage()
        ppage.Init(iSwApp, Me)

    End Function

    Public Function RemovePMP() As Boolean
        ppage = Nothing
    End Function

    '<summary>Compare users IDs stored in the registry to the IDs you expect.   Since a user can modify the registry
    'it is necessary to confirm that the IDs are valid.</summary>
    '<param name="storedIDs">Integer array of IDs read from the registry</param>
    '<param name="addinIDs">Integer array of IDs that the AddIn expects to be stored in the registry</param>
    Public Function CompareIDs(ByVal storedIDs As Integer(), ByVal addinIDs As Integer()) As Boolean
        ' Works on sorted copies, so the callers' arrays keep their order. For example, stored {1,
        ' 0} against expected {0, 1} sorts to {0, 1} on both sides and returns True; {0, 1, 5}
        ' fails the count check; {0, 2} fails at index 1. Duplicates count, so {0, 0} does not
        ' match {0, 1}.
        Dim listStoredIDs As New List(Of Integer)(storedIDs)
        Dim listAddinIDs As New List(Of Integer)(addinIDs)

        'Sort both arrays because order does not matter
        listAddinIDs.Sort()
        listStoredIDs.Sort()

        'If the lists are different lengths then they cannot contain the same values
        If listAddinIDs.Count <> listStoredIDs.Count Then
            Return False
        End If

        'Compare each member of the list
        For i As Integer = 0 To listAddinIDs.Count - 1
            If listAddinIDs(i) <> listStoredIDs(i) Then
                Return False
            End If
        Next i
        Return True
    End Function

#Region "Event Methods"

    Public Sub AttachEventHandlers()
        AttachSWEvents()
        'Listen for events on all currently open docs
        AttachEventsToAllDocuments()
    End Sub

    Public Sub DetachEventHandlers()
        DetachSWEvents()

        'Close events on all currently open docs
        Dim doc As ModelDoc2
        ' The keys are copied to an array first, so openDocs could change during detaching without
        ' breaking the loop; an empty table skips the loop.
        Dim numKeys As Integer = openDocs.Count
        If numKeys > 0 Then
            Dim keys(numKeys - 1)
            'Remove all document event handlers
            openDocs.Keys.CopyTo(keys, 0)
            For Each key In keys
                doc = key
                Dim docHandler As DocumentEventHandler = openDocs(doc)
                docHandler.DetachEventHandlers()
                doc = Nothing
            Next key
        End If
    End Sub

    Public Sub AttachEventsToAllDocuments()
        ' Walks the open documents through GetFirstDocument and GetNext. Untracked documents get a
        ' handler, and tracked ones have their views reconnected.
        Dim modDoc As ModelDoc2 = iSwApp.GetFirstDocument()
        Dim docHandler As DocumentEventHandler
        Do While Not modDoc Is Nothing
            If Not openDocs.Contains(modDoc) Then
                AttachModelDocEventHandler(modDoc)
            Else 'When a template is invoked in a new document we need to refresh all views
                docHandler = openDocs(modDoc)
                If docHandler IsNot Nothing Then
                    docHandler.ConnectModelViews() 'connect all views in this document
                End If
            End If
            modDoc = modDoc.GetNext()
        Loop
    End Sub

    Public Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean
        If modDoc Is Nothing Then Return False
        Dim docHandler As DocumentEventHandler = Nothing
        ' A document already in openDocs is left as it is, so calling this twice for one document
        ' attaches only one handler. The handler class follows the document type returned by the
        ' SolidWorks GetType method, not the .NET type.
        If Not openDocs.Contains(modDoc) Then

            Select Case modDoc.GetType
                Case swDocumentTypes_e.swDocPART
                    docHandler = New PartEventHandler()
                Case swDocumentTypes_e.swDocASSEMBLY
                    docHandler = New AssemblyEventHandler()
                Case swDocumentTypes_e.swDocDRAWING
                    docHandler = New DrawingEventHandler()
            End Select

            docHandler.Init(iSwApp, Me, modDoc)
            docHandler.AttachEventHandlers()

            openDocs.Add(modDoc, docHandler)
        End If
    End Function

    Public Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)
        ' Only the table entry is removed; clearing the ByVal parameter does not affect the
        ' caller's reference.
        openDocs.Remove(modDoc)
        modDoc = Nothing
    End Sub

#Region "SldWorks Event Handlers"

    ''' <summary>
    ''' These notifications return 0; only file creation and file opening do any work.
    ''' </summary>
    Public Function SldWorks_ActiveDocChangeNotify() As Integer
        Return 0
    End Function

    Public Function SldWorks_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer
        Return 0
    End Function

    Public Function SldWorks_FileNewNotify2(ByVal newDoc As Object, ByVal doctype As Integer, ByVal templateName As String) As Integer
        ' New and opened files trigger a full rescan instead of attaching only one document, so
        ' the rescan also reconnects the views of documents already tracked.
        AttachEventsToAllDocuments()
        Return 0
    End Function

    Public Function SldWorks_ActiveModelDocChangeNotify() As Integer
        Return 0
    End Function

    Public Function SldWorks_FileOpenPostNotify(ByVal FileName As String) As Integer
        AttachEventsToAllDocuments()
    End Function

#End Region

#End Region

#Region "CommandManager Callback Functions"

    Public Sub CreateCube()

        ' API lengths are in metres, so the rectangle spanning 0.1 on each axis and the 0.1
        ' extrusion depth give a 100 mm cube; an empty template preference ends with a message
        ' instead.
        Dim defaultTemplate As String = iSwApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
        'If the user has not yet set up their default part template the return will be an empty string
        If Not defaultTemplate = "" Then
            Dim swModel As ModelDoc2

            swModel = CType(iSwApp.NewDocument(defaultTemplate, 9, 0, 0), ModelDoc2)
            'Create the cube sketch with one corner at the origin
            swModel.InsertSketch2(True)
            swModel.SketchRectangle(0, 0, 0, 0.1, 0.1, 0.1, False)
            swModel.FeatureManager.FeatureExtrusion(True, _
            False, False, 0, 0, 0.1, 0, False, False, False, _
            False, 0, 0, False, False, False, False, True, False, False)
        Else

            System.Windows.Forms.MessageBox.Show("There is no part template available. Please check your options and make sure there is a part template selected, or select a new part template.")
            Exit Sub
        End If
    End Sub

    'we must provide a callback function for the sub-menu item. 
    Public Sub PopupCallbackFunction()
        ' Shows the menu registered under registerID at screen position 500, 500.
        bRet = iSwApp.ShowThirdPartyPopupMenu(registerID, 500, 500)
    End Sub

    Public Function PopupEnable() As Integer
        'Test if part is opened
        If iSwApp.ActiveDoc Is Nothing Then
            Return 0
        Else
            Return 1
        End If
    End Function

    Public Sub TestCallback()

    End Sub

    Public Function EnableTest() As Integer
        'Test if part is opened
        If iSwApp.ActiveDoc Is Nothing Then
            ' Returns 1, enabling the item, whenever any document is active, whatever its type.
            Return 0
        Else
            Return 1
        End If
    End Function

    Public Sub ShowPMP()
        If ppage IsNot Nothing Then
            ppage.Show()
        End If
    End Sub

    Public Function PMPEnable() As Integer
        ' The property page command is enabled whenever any document is active.
        If iSwApp.ActiveDoc Is Nothing Then
            PMPEnable = 0
        Else
            PMPEnable = 1
        End If
    End Function

    Public Sub FlyoutCallback()

        ' Each call clears the flyout and adds one item labelled with the current time, so the
        ' list never grows.
        Dim flyGrp As SolidWorks.Interop.sldworks.FlyoutGroup = iCmdMgr.GetFlyoutGroup(flyoutGroupID)
        flyGrp.RemoveAllCommandItems()
        flyGrp.AddCommandItem(DateTime.Now.ToLongTimeString(), "test", 0, "FlyoutCommandItem1", "FlyoutEnableCommandItem1")

    End Sub

    Public Function FlyoutEnable() As Integer
        Return 1
    End Function

    Public Sub FlyoutCommandItem1()
        iSwApp.SendMsgToUser("Flyout command 1")
    End Sub

    Public Function FlyoutEnableCommandItem1() As Integer
        Return 1
    End Function

#End Region

End Class
