' Shared helpers for a SolidWorks add-in that works with an external drafting application. Win32
' window lookup and that application's COM object let StartMD attach to it; setActiveMD and
' setActiveSW then switch focus between the two programs. GetDrawName builds fixed file paths in
' the user's temp folder, which ReadIniFile reads from. GetEnvFileName searches the SolidWorks
' template folders for the environment and dimension files. The progress routines share swPbObj
' and its counters, so startPB must run before updatePB, updateMsg or updateMsg2, and stopPB runs
' last.
Imports System.IO
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks         'ソリッドワークス(注２
Imports SolidWorks.Interop.swconst          'ソリッドワークス 定数(注３

Module SubProcs

#Region "API function"
    ''' <summary>
    ''' Window handles are held as 32-bit Integer here; callers treat a handle of 0 as no window.
    ''' </summary>
    Public Declare Function SetForegroundWindow Lib "user32.dll" _
        (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' Passing vbNullString as the window name matches a window of the given class whatever its
    ''' title.
    ''' </summary>
    Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindow" _
        (<MarshalAs(UnmanagedType.LPStr)> ByVal strClassName As String, _
         <MarshalAs(UnmanagedType.LPStr)> ByVal strWindowName As String) As Integer
#End Region

#Region "File & Directory Make"
    ''########################################################
    '    ファイル存在確認
    ''########################################################
    Function IsFile(ByVal fileName As String) As Boolean
        IsFile = System.IO.File.Exists(fileName)
    End Function

    ''########################################################
    ' 　 フォルダー作成（ディレクトリを作成する)
    ''########################################################
    Function MkFld(ByVal fldName As String) As Boolean
        ' Returns True only when it creates the folder; if the folder already exists the result
        ' stays at the default False.
        If Not System.IO.Directory.Exists(fldName) Then
            MkFld = System.IO.Directory.CreateDirectory(fldName).Exists()
        End If
    End Function
#End Region

#Region "Draw File Read/Write"
    ''' <summary>
    ''' The mode picks the file name: 1 tempdraw.slddrw, 2 tempsect.slddrw, 3 tempmdout.slddrw, 4
    ''' mdoutopt.ini, and any other value drawlist.ini.
    ''' </summary>
    Function GetDrawName(ByVal mode As Integer) As String
        Dim stmpPath As String 'temp path
        Dim sFullTempPath As String
        Dim sDrive As String
        Dim sTemp As String
        Dim sTemp1 As String

        sDrive = System.Environment.GetEnvironmentVariable("SYSTEMDRIVE")  'c:=systemdrive
        sTemp1 = swAppObj.GetExecutablePath     'c:\solidworks\
        stmpPath = System.IO.Path.GetTempPath()
        sTemp = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        ' GetTempPath is only used when the local application data folder comes back empty.
        If sTemp <> "" Then
            Dim sTemp2 As String
            sTemp2 = Microsoft.VisualBasic.Right(sTemp, 16)
            If sTemp2 = "Application Data" Then
                stmpPath = Microsoft.VisualBasic.Left(sTemp, (Microsoft.VisualBasic.Len(sTemp) - 16)) & "Temp\"
            Else
                stmpPath = sTemp & "\Temp\"
            End If
        End If
        If mode = 1 Then    'temp 図面 file
            sFullTempPath = stmpPath & "tempdraw.slddrw"
        ElseIf mode = 2 Then    ' 切り口参照図面
            sFullTempPath = stmpPath & "tempsect.slddrw"
        ElseIf mode = 3 Then    ' M-Draf出力面図面
            sFullTempPath = stmpPath & "tempmdout.slddrw"
        ElseIf mode = 4 Then    ' オプション設定
            sFullTempPath = stmpPath & "mdoutopt.ini"
        Else                    ' リストファイル
            sFullTempPath = stmpPath & "drawlist.ini"
        End If
        GetDrawName = sFullTempPath
    End Function

    Function ReadIniFile() As Integer
        Dim readFld As String
        Dim sr As StreamReader
        Dim sReadStr As String
        Dim iReadLastIndex As Integer

        readFld = GetDrawName(4)
        If System.IO.File.Exists(readFld) = False Then
            ReadIniFile = 0
            Exit Function
        End If
        sr = New StreamReader(readFld, System.Text.Encoding.GetEncoding("Shift_JIS"))
        drawTitleName = sr.ReadLine
        sReadStr = sr.ReadLine
        iReadLastIndex = Val(sReadStr)
        mdgFileName = sr.ReadLine
        sr.Close()
        ReadIniFile = iReadLastIndex
    End Function
#End Region

#Region "EnV/DimXpr File"
    ''' <summary>
    ''' The template setting may list several folders separated by semicolons; the first folder
    ''' holding Mdraf3D.Enu wins. The dimension file's existence is never checked, and on failure
    ''' envFile and dimFile keep the last paths tried.
    ''' </summary>
    Function GetEnvFileName(ByRef envFile As String, ByRef dimFile As String) As Boolean
        Dim fldWork As String
        Dim serchWork As String
        Dim fldWorkPos As Integer

        fldWork = swAppObj.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsDocumentTemplates)


        GetEnvFileName = False
        envFile = ""
        dimFile = ""

        If Len(fldWork) > 0 Then
            fldWorkPos = InStr(1, fldWork, ";", vbTextCompare)
            If fldWorkPos > 0 Then
                Do While fldWorkPos > 0
                    ' A trailing backslash is dropped so the joined path has exactly one
                    ' separator.
                    serchWork = Left(fldWork, fldWorkPos - 1)
                    If Right(serchWork, 1) = "\" Then
                        serchWork = Mid$(serchWork, 1, Len(serchWork) - 1)
                    End If
                    envFile = serchWork & "\Mdraf3D.Enu"
                    dimFile = serchWork & "\Mdraf3D.Deu"
                    GetEnvFileName = IsFile(envFile)
                    If GetEnvFileName = True Then
                        Exit Function
                    End If
                    ' Drop the entry just tested; for "C:\T1\;D:\T2" this leaves "D:\T2", which
                    ' the block below tests.
                    fldWork = Mid(fldWork, fldWorkPos + 1)
                    fldWorkPos = InStr(fldWork, ";")
                Loop
            End If
        End If

        ' Handles a single folder with no semicolon, or the last entry after the final semicolon;
        ' an empty remainder from a trailing semicolon is skipped.
        If Not GetEnvFileName And Len(fldWork) > 0 Then
            If Right(fldWork, 1) = "\" Then
                fldWork = Mid$(fldWork, 1, Len(fldWork) - 1)
            End If
            envFile = fldWork & "\Mdraf3D.Enu"
            dimFile = fldWork & "\Mdraf3D.Deu"
            GetEnvFileName = IsFile(envFile)
        End If
    End Function
#End Region

#Region "M-Draf Spirit"
    '########################################################
    ' 実行中のＭ‐Ｄｒａｆのウィンドウを最前面に表示する
    '########################################################
    Function StartMD() As Boolean
        Dim lngHwnd As Integer
        Dim sh As Object    'add new vers.2023.4

        ' Two window class names are tried in turn.
        lngHwnd = FindWindow("MDSpt04MainClass", vbNullString)
        If lngHwnd = 0 Then
            lngHwnd = FindWindow("MDSpt04MainClassOLE", vbNullString)
        End If

        'If M-Draf3D is not active, then performing activation.
        If lngHwnd = 0 Then
            runMD = 0
        Else
            runMD = 1

        End If
        'add new vers.2021.4
        On Error Resume Next
        runMD = 1
        If runMD = 0 Then
            ' Launches the installed executable and waits until it accepts input before asking COM
            ' for its application object.
            sh = System.Diagnostics.Process.Start("C:\Program Files (x86)\HokutoSeiki\M-Draf Spirit 2015\Program\MDrafSpr.exe")

            ' 入力待ち状態になるまで待機する
            sh.WaitForInputIdle()                           'add new vers2023.4
            mdAppObj = GetObject(, "MDrafWin.application")  'add new vers.2023.4

            sh.Dispose()                                    ' add new vers.2023.4
        Else
            mdAppObj = GetObject(, "MDrafWin.application")
        End If

        ' Any error since On Error Resume Next, such as no registered running instance for
        ' GetObject, ends here with a message and False.
        If Err.Number <> 0 Then
            Dim msg As String
            Dim style As Short

            msg = "M-Draf Spiritが起動していません。"
            style = 0
            Call errMsgBox(msg, style)
            mdAppObj = Nothing
            Err.Clear()
            Return (False)
        End If
        ' cmdEnable False means the application is busy with a command, so the attachment is
        ' refused and mdAppObj cleared.
        If mdAppObj.cmdEnable = False Then
            Dim msg As String
            Dim style As Short

            msg = "M-Draf Spiritｺﾏﾝﾄﾞ実行中です。"
            style = 0
            Call errMsgBox(msg, style)
            mdAppObj = Nothing
            Err.Clear()
            Return (False)
        End If
        On Error GoTo 0
        StartMD = True
    End Function

    '########################################################
    ' 実行中のＭ‐Ｄｒａｆのウィンドウを最前面に表示し座標を移動する
    '########################################################
    Sub setActiveMD()
        ' Reads mdAppObj, so StartMD must have succeeded first.
        Dim lngHwnd As Integer
        Dim xpos As Long
        Dim ypos As Long

        lngHwnd = FindWindow("MDSpt04MainClass", vbNullString)
        If lngHwnd = 0 Then
            lngHwnd = FindWindow("MDSpt04MainClassOLE", vbNullString)
        End If
        If lngHwnd <> 0 Then
            SetForegroundWindow(lngHwnd)
            ' Windowの中央
            xpos = mdAppObj.Left + mdAppObj.Width / 2
            ypos = mdAppObj.Top + mdAppObj.Height / 2
            ' Windowの初期ポインタ移動
            Cursor.Position = New Point(CInt(xpos), CInt(ypos))
        End If
    End Sub

    '########################################################
    ' 実行中のＳＷのウィンドウを最前面に表示する
    '########################################################
    Sub setActiveSW()
        Dim lngHwnd As Integer
        Dim appWin As Frame = swAppObj.Frame

        lngHwnd = appWin.GetHWnd
        If lngHwnd <> 0 Then
            SetForegroundWindow(lngHwnd)
        End If
    End Sub
#End Region

#Region "ProgressBar"
    Sub updateMsg(ByVal vName As String)
        Dim msgName As String
        ' メッセージバーに表示する
        msgName = vName & " の図面データを変換中..."
        swPbObj.UpdateTitle(msgName)
    End Sub
    Sub updateMsg2(ByVal vName As String)
        Dim msgName As String
        Dim msgName1 As String
        ' メッセージバーに表示する
        msgName1 = "(" & pbNumEnt.ToString & "/" & pbMaxEnt.ToString & ")"
        msgName = vName & " の図面データを変換中" & msgName1 & "..."
        swPbObj.UpdateTitle(msgName)
    End Sub
    Sub startPB()
        pbCount = 0
        pbEntCount = 0
        pbNumEnt = 0
        swAppObj.GetUserProgressBar(swPbObj)
        ' The bar runs from 0 to 1000, which updatePB steps through.
        swPbObj.Start(0, 1000, "図面データ変換")
        swPbObj.UpdateProgress(pbCount)
    End Sub
    ''' <summary>
    ''' Called once per entity. It redraws only on every 51st call (81st when pbMaxEnt exceeds 5000)
    ''' or once pbNumEnt reaches pbMaxEnt, so the bar cycles as an activity indicator rather than a
    ''' true fraction.
    ''' </summary>
    Sub updatePB(ByVal vName As String)
        Dim pbEntMax As Long
        pbEntMax = 50
        If pbMaxEnt > 5000 Then
            pbEntMax = 80
        End If
        pbNumEnt = pbNumEnt + 1
        If pbEntCount < pbEntMax Then
            pbEntCount = pbEntCount + 1
            If pbNumEnt < pbMaxEnt Then
                Exit Sub
            End If
        Else
            pbEntCount = 0
        End If
        pbCount = pbCount + 20
        ' 980 steps to 1000 and is kept, and the next step to 1020 wraps to 0.
        If pbCount > 1000 Then
            pbCount = 0
        End If
        updateMsg2(vName)
        swPbObj.UpdateProgress(pbCount)
    End Sub

    Sub stopPB()
        swPbObj.End()
        ' Any progress call after this needs startPB again.
        swPbObj = Nothing
    End Sub
#End Region

#Region "ConstructionGeometryUpclient"
    ''' <summary>
    ''' Explicit layout overlays two Integers on the eight bytes of one Double, so Unpack splits its
    ''' bits and Pack rebuilds them. On little-endian hardware 1.0 unpacks to 0 and 1072693248, the
    ''' high word.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> Public Class DoubleIntConv
        <FieldOffset(0)> Private m_Int1 As Integer = 0  'add new vers.2021.4
        <FieldOffset(4)> Private m_Int2 As Integer = 0  'add new vers.2021.4

        <FieldOffset(0)> Private m_Double As Double = 0

        ''' <summary>
        ''' The constructors are private, so the conversion is reached only through Unpack and Pack.
        ''' </summary>
        Private Sub New(ByVal dValue As Double)
            m_Double = dValue
        End Sub
        Private Sub New(ByVal iValue1 As Integer, ByVal iValue2 As Integer)
            m_Int1 = iValue1
            m_Int2 = iValue2
        End Sub

        Public Shared Sub Unpack(ByVal dIn As Double, ByRef iOut1 As Integer, ByRef iOut2 As Integer)
            Dim xConverter As New DoubleIntConv(dIn)
            iOut1 = xConverter.m_Int1
            iOut2 = xConverter.m_Int2
        End Sub
        Public Shared Sub Pack(ByVal iIn1 As Integer, ByVal iIn2 As Integer, ByRef dOut As Double)  'add new vers.2021.4
            Dim xConverter As New DoubleIntConv(iIn1, iIn2)
            dOut = xConverter.m_Double
        End Sub

    End Class
#End Region

End Module
