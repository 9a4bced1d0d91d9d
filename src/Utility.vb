' Holds the state and constants shared by a conversion that runs inside SolidWorks, plus one
' helper that shows a warning box through the SolidWorks application. Because every member sits in
' a Module, there is one copy per process, and any code in the project reads and writes it
' unqualified, so a value set by one step stays visible to the next until it is overwritten. The
' colour table rgbnum is built from the VB RGB function, which packs red + green*256 + blue*65536
' into one Integer; for example, RGB(255, 0, 0) is stored as 255 and RGB(0, 0, 255) as 16711680.
' In that table, index 0 is black, a few basic colours follow, and then come runs of ten entries
' that step each hue down from bright to dark and alternate full and pale tints. The table ends
' with grey steps. swAppObj has to be assigned before errMsgBox is called, because the helper
' calls through it with no check.
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' Module members are implicitly Shared, so callers elsewhere use them by bare name and cannot
''' create instances; the fields below live for the whole process, not for one conversion.
''' </summary>
Module Utility

#Region "Enumerations, Structures, etc..."

    '==========================================
    ' Enumerations, Structures, etc...
    '==========================================

    Public Structure Point3
        ''' <summary>
        ''' Point3 is a Structure, so assigning it or passing it ByVal copies all three coordinates,
        ''' and changing the copy leaves the source point as it was.
        ''' </summary>
        Public x As Double
        Public y As Double
        Public z As Double
    End Structure

    ''' <summary>
    ''' EntAttr is a value type whose six fields all start at zero in a fresh instance; VB.NET Long
    ''' is 64-bit, so each field holds a 64-bit value.
    ''' </summary>
    Public Structure EntAttr
        Public color As Long
        Public lineType As Long
        Public lineStyleIndex As Long
        Public lineWidth As Long
        Public layerID As Long
        Public layerOverride As Long
    End Structure

    ''' <summary>
    ''' PolyEntAttr has the same two layer fields as EntAttr, but its line settings are split into
    ''' colour, style and font, with the weight as a Double, so one of these cannot be assigned to
    ''' an EntAttr without copying field by field.
    ''' </summary>
    Public Structure PolyEntAttr
        Public lineColor As Long  'Line color
        Public lineStyle As Long  'Line style
        Public lineFont As Long   'Line Font
        Public lineWeight As Double  'line weight
        Public layerID As Long
        Public layerOverride As Long
    End Structure

    ''' <summary>
    ''' Dimension kinds, with the values of SolidWorks' swDimensionType_e (DisplayDimension.Type2).
    ''' </summary>
    Public Enum MD3DIMTYPE
        ''' <summary>
        ''' The numbering skips 7 to 9, so an integer in that range can still be converted with
        ''' CType to MD3DIMTYPE, but it will match no named member and fall through any Select Case
        ''' that lists only these names.
        ''' </summary>
        MD3_ORDERDIM = 1
        MD3_LINEARDIM = 2
        MD3_ANGLEDIM = 3
        MD3_ARCDIM = 4
        MD3_RADDIM = 5
        MD3_DIAMDIM = 6
        MD3_CMFDIM = 10
    End Enum

    ''' <summary>
    ''' Layer mode of a conversion (the vwFlag of progOut and drawOut): 0 converts all views, and only
    ''' then are assembly layers made.
    ''' </summary>
    Public Enum swViewLayerEnum
        ''' <summary>
        ''' This is the only named value, so any non-zero layer mode has no name here and must be
        ''' compared as a raw number.
        ''' </summary>
        swViewLayerAll = 0
    End Enum

#End Region

#Region "Public Variables & Objects"

    '==========================================
    'Public Variables & Objects
    '==========================================

    Public swAppObj As SldWorks
    ''' <summary>
    ''' Declared As Object, so member calls on it are bound at run time: a misspelled member or a
    ''' wrong argument count fails only when that line runs, not at compile time.
    ''' </summary>
    Public mdAppObj As Object    'mechanical 3D
    ''' <summary>
    ''' Also held As Object with late binding; until something assigns it, the field is Nothing, and
    ''' a call through it raises a NullReferenceException.
    ''' </summary>
    Public pDBObj As Object
    ''' <summary>
    ''' Holds a SolidWorks attribute definition object shared by every caller; it is Nothing until
    ''' assigned.
    ''' </summary>
    Public swAttDef As AttributeDef
    ''' <summary>
    ''' A Const is compiled into each place that uses it, so a change to this name takes effect only
    ''' after those callers are rebuilt.
    ''' </summary>
    Public Const attParamName As String = "ParamName"
    ''' <summary>
    ''' Typed Long, not Boolean, so a check against True compares numbers after conversion: True
    ''' converts to -1, and any non-zero value counts as True in a condition.
    ''' </summary>
    Public runMD As Long   '変換実行中 run = True
    ''' <summary>
    ''' This field and the next start as Nothing, not an empty string; string concatenation treats
    ''' Nothing as empty, but members such as Length called on it throw.
    ''' </summary>
    Public drawTitleName As String    '図面名（ファイルタイトル）
    Public mdgFileName As String    'mdrファイル名（フルパス）
    Public edgMode As Integer        'エッジ部品オプション
    ''' <summary>
    ''' A Boolean module field, so it is False until set, and the setting carries over from one
    ''' conversion to the next in the same process.
    ''' </summary>
    Public useMdlClr As Boolean   'TRUE:部品色を属性登録
    Public useFont As Long
    ''' <summary>
    ''' Holds a view count; as an Integer it starts at 0 until set.
    ''' </summary>
    Public viewNum As Integer     'ビュー数
    ''' <summary>
    ''' The pDim settings below are separate Integer fields, one per dimension kind, each 0 until
    ''' assigned; a new dimension kind needs its own field here.
    ''' </summary>
    Public pDimPrec As Integer   '寸法精度
    Public pDimLin As Integer    '寸法線形
    Public pDimAng As Integer    '寸法角度
    Public pDimArc As Integer    '寸法円弧
    Public pDimCmf As Integer    '寸法カマフ(面取り)
    Public pDimDia As Integer    '寸法径
    Public pDimHol As Integer    '寸法ホール
    Public pDimOrd As Integer    '寸法座標
    Public pDimRad As Integer    '寸法半径
    Public ldrTDir As Integer
    ''' <summary>
    ''' These three layer counters are Long and start at zero; nothing in this module resets them
    ''' between conversions.
    ''' </summary>
    Public startLayer As Long
    Public layerCount As Long
    Public layerCountShift As Long

    ''' <summary>
    ''' In VB the number in parentheses is the upper bound, so this array and the next each have
    ''' eight slots, indexed 0 to 7; index 8 raises IndexOutOfRangeException.
    ''' </summary>
    Public blkENumArry(7) As Long
    Public blkNameArry(7) As String

    ''' <summary>
    ''' Upper-case like the Const values below, but declared as a variable, so code may change it at
    ''' run time.
    ''' </summary>
    Public DIM_MODE As Long

    ''' <summary>
    ''' These attribute snapshots are value types held at module level: each starts with every field
    ''' zero, and assigning one copies its fields rather than sharing a reference.
    ''' </summary>
    Public defDimAttrOld As EntAttr
    Public antDbAttrOld As EntAttr
    ''' <summary>
    ''' A string field beside the attribute snapshots; it is Nothing until assigned.
    ''' </summary>
    Public antDbLayerOld As String
    Public polyDbAttrOld As PolyEntAttr
    Public pDbAttrOld As EntAttr

    '-------------------
    'Define Constants
    '-------------------
    Public Const CHF_OPTION As Short = 1
    Public Const PM_LEADERMODE As Long = 0
    Public Const ENT_DEBUG As Long = 0
    Public Const DIM_ALGN As Long = 1
    Public Const CHK_ENT_ATTR As Long = 0
    ''' <summary>
    ''' Per its comment, -1 marks an empty block number; since real entries are non-negative, a test
    ''' of &lt; 0 or = NULL_VAL finds an unused slot.
    ''' </summary>
    Public Const NULL_VAL As Long = -1      '空きブロック番号

    ''' <summary>
    ''' This set is numbered from 0 and does not line up with MD3DIMTYPE: for example, swDimLinear
    ''' is 0 while MD3_LINEARDIM is 2, so a value from one set must not be compared with, or stored
    ''' as, the other.
    ''' </summary>
    Public Const swDimLinear As Long = 0
    Public Const swDimAngular As Long = 1
    Public Const swDimRadial As Long = 2
    Public Const swDimOrdinate As Long = 3
    Public Const swDimChamfer As Long = 4
    ''' <summary>
    ''' Ordinate angular has a code in this set but no matching member in MD3DIMTYPE.
    ''' </summary>
    Public Const swDimOrdAngular As Long = 5

   
    ''' <summary>
    ''' The progress bar object starts as Nothing; the four Integer counters that follow start at 0
    ''' and are not cleared by anything in this module between runs.
    ''' </summary>
    Public swPbObj As UserProgressBar
    Public pbCount As Integer
    Public pbEntCount As Integer
    Public pbNumEnt As Integer
    ''' <summary>
    ''' As Integer, these counters overflow above 2,147,483,647 and raise an OverflowException under
    ''' default checking.
    ''' </summary>
    Public pbMaxEnt As Integer

    '------------------------------------
    'エラーメッセージ
    Public Const ERRMSG1 As String = "M-Draf Spiritが起動していません。"
    Public Const ERRMSG2 As String = "M-Draf Spiritｺﾏﾝﾄﾞ実行中です。"
    Public Const ERRMSG3 As String = "M-Draf 3Dが起動していません。"
    Public Const ERRMSG4 As String = "出力する図面がありません。"
    ''' <summary>
    ''' A writable message string shared across the project; it is Nothing until assigned, and
    ''' errMsgBox would append to it in place if it were passed by reference.
    ''' </summary>
    Public errMsgStr As String

#End Region

#Region "色コード"
    '256色RGB配列
    Public rgbnum() As Integer = {RGB(0, 0, 0), _
                                     RGB(255, 0, 0), _
                                     RGB(0, 255, 0), _
                                     RGB(255, 255, 0), _
                                     RGB(0, 0, 255), _
                                     RGB(255, 0, 255), _
                                     RGB(0, 255, 255), _
                                     RGB(128, 128, 128), _
                                     RGB(192, 192, 192), _
                                     RGB(255, 0, 0), _
                                     RGB(255, 127, 127), _
                                     RGB(165, 0, 0), _
                                     RGB(165, 82, 82), _
                                     RGB(127, 0, 0), _
                                     RGB(127, 63, 63), _
                                     RGB(76, 0, 0), _
                                     RGB(76, 38, 38), _
                                     RGB(38, 0, 0), _
                                     RGB(38, 19, 19), _
                                     RGB(255, 63, 0), _
                                     RGB(255, 159, 127), _
                                     RGB(165, 41, 0), _
                                     RGB(165, 103, 82), _
                                     RGB(127, 31, 0), _
                                     RGB(127, 79, 63), _
                                     RGB(76, 19, 0), _
                                     RGB(76, 47, 38), _
                                     RGB(38, 9, 0), _
                                     RGB(38, 23, 19), _
                                     RGB(255, 127, 0), _
                                     RGB(255, 191, 127), _
                                     RGB(165, 82, 0), _
                                     RGB(165, 124, 82), _
                                     RGB(127, 63, 0), _
                                     RGB(127, 95, 63), _
                                     RGB(76, 38, 0), _
                                     RGB(76, 57, 38), _
                                     RGB(38, 19, 0), _
                                     RGB(38, 28, 19), _
                                     RGB(255, 191, 0), _
                                     RGB(255, 223, 127), _
                                     RGB(165, 124, 0), _
                                     RGB(165, 145, 82), _
                                     RGB(127, 95, 0), _
                                     RGB(127, 111, 63), _
                                     RGB(76, 57, 0), _
                                     RGB(76, 66, 38), _
                                     RGB(38, 28, 0), _
                                     RGB(38, 33, 19), _
                                     RGB(255, 255, 0), _
                                     RGB(255, 255, 127), _
                                     RGB(165, 165, 0), _
                                     RGB(165, 165, 82), _
                                     RGB(127, 127, 0), _
                                     RGB(127, 127, 63), _
                                     RGB(76, 76, 0), _
                                     RGB(76, 76, 38), _
                                     RGB(38, 38, 0), _
                                     RGB(38, 38, 19), _
                                     RGB(191, 255, 0), _
                                     RGB(223, 255, 127), _
                                     RGB(124, 165, 0), _
                                     RGB(145, 165, 82), _
                                     RGB(95, 127, 0), _
                                     RGB(111, 127, 63), _
                                     RGB(57, 76, 0), _
                                     RGB(66, 76, 38), _
                                     RGB(28, 38, 0), _
                                     RGB(33, 38, 19), _
                                     RGB(127, 255, 0), _
                                     RGB(191, 255, 127), _
                                     RGB(82, 165, 0), _
                                     RGB(124, 165, 82), _
                                     RGB(63, 127, 0), _
                                     RGB(95, 127, 63), _
                                     RGB(38, 76, 0), _
                                     RGB(57, 76, 38), _
                                     RGB(19, 38, 0), _
                                     RGB(28, 38, 19), _
                                     RGB(63, 255, 0), _
                                     RGB(159, 255, 127), _
                                     RGB(41, 165, 0), _
                                     RGB(103, 165, 82), _
                                     RGB(31, 127, 0), _
                                     RGB(79, 127, 63), _
                                     RGB(19, 76, 0), _
                                     RGB(47, 76, 38), _
                                     RGB(9, 38, 0), _
                                     RGB(23, 38, 19), _
                                     RGB(0, 255, 0), _
                                     RGB(127, 255, 127), _
                                     RGB(0, 165, 0), _
                                     RGB(82, 165, 82), _
                                     RGB(0, 127, 0), _
                                     RGB(63, 127, 63), _
                                     RGB(0, 76, 0), _
                                     RGB(38, 76, 38), _
                                     RGB(0, 38, 0), _
                                     RGB(19, 38, 19), _
                                     RGB(0, 255, 63), _
                                     RGB(127, 255, 159), _
                                     RGB(0, 165, 41), _
                                     RGB(82, 165, 103), _
                                     RGB(0, 127, 31), _
                                     RGB(63, 127, 79), _
                                     RGB(0, 76, 19), _
                                     RGB(38, 76, 47), _
                                     RGB(0, 38, 9), _
                                     RGB(19, 38, 23), _
                                     RGB(0, 255, 127), _
                                     RGB(127, 255, 191), _
                                     RGB(0, 165, 82), _
                                     RGB(82, 165, 124), _
                                     RGB(0, 127, 63), _
                                     RGB(63, 127, 95), _
                                     RGB(0, 76, 38), _
                                     RGB(38, 76, 57), _
                                     RGB(0, 38, 19), _
                                     RGB(19, 38, 28), _
                                     RGB(0, 255, 191), _
                                     RGB(127, 255, 223), _
                                     RGB(0, 165, 124), _
                                     RGB(82, 165, 145), _
                                     RGB(0, 127, 95), _
                                     RGB(63, 127, 111), _
                                     RGB(0, 76, 57), _
                                     RGB(38, 76, 66), _
                                     RGB(0, 38, 28), _
                                     RGB(19, 38, 33), _
                                     RGB(0, 255, 255), _
                                     RGB(127, 255, 255), _
                                     RGB(0, 165, 165), _
                                     RGB(82, 165, 165), _
                                     RGB(0, 127, 127), _
                                     RGB(63, 127, 127), _
                                     RGB(0, 76, 76), _
                                     RGB(38, 76, 76), _
                                     RGB(0, 38, 38), _
                                     RGB(19, 38, 38), _
                                     RGB(0, 191, 255), _
                                     RGB(127, 223, 255), _
                                     RGB(0, 124, 165), _
                                     RGB(82, 145, 165), _
                                     RGB(0, 95, 127), _
                                     RGB(63, 111, 127), _
                                     RGB(0, 57, 76), _
                                     RGB(38, 66, 76), _
                                     RGB(0, 28, 38), _
                                     RGB(19, 33, 38), _
                                     RGB(0, 127, 255), _
                                     RGB(127, 191, 255), _
                                     RGB(0, 82, 165), _
                                     RGB(82, 124, 165), _
                                     RGB(0, 63, 127), _
                                     RGB(63, 95, 127), _
                                     RGB(0, 38, 76), _
                                     RGB(38, 57, 76), _
                                     RGB(0, 19, 38), _
                                     RGB(19, 28, 38), _
                                     RGB(0, 63, 255), _
                                     RGB(127, 159, 255), _
                                     RGB(0, 41, 165), _
                                     RGB(82, 103, 165), _
                                     RGB(0, 31, 127), _
                                     RGB(63, 79, 127), _
                                     RGB(0, 19, 76), _
                                     RGB(38, 47, 76), _
                                     RGB(0, 9, 38), _
                                     RGB(19, 23, 38), _
                                     RGB(0, 0, 255), _
                                     RGB(127, 127, 255), _
                                     RGB(0, 0, 165), _
                                     RGB(82, 82, 165), _
                                     RGB(0, 0, 127), _
                                     RGB(63, 63, 127), _
                                     RGB(0, 0, 76), _
                                     RGB(38, 38, 76), _
                                     RGB(0, 0, 38), _
                                     RGB(19, 19, 38), _
                                     RGB(63, 0, 255), _
                                     RGB(159, 127, 255), _
                                     RGB(41, 0, 165), _
                                     RGB(103, 82, 165), _
                                     RGB(31, 0, 127), _
                                     RGB(79, 63, 127), _
                                     RGB(19, 0, 76), _
                                     RGB(47, 38, 76), _
                                     RGB(9, 0, 38), _
                                     RGB(23, 19, 38), _
                                     RGB(127, 0, 255), _
                                     RGB(191, 127, 255), _
                                     RGB(82, 0, 165), _
                                     RGB(124, 82, 165), _
                                     RGB(63, 0, 127), _
                                     RGB(95, 63, 127), _
                                     RGB(38, 0, 76), _
                                     RGB(57, 38, 76), _
                                     RGB(19, 0, 38), _
                                     RGB(28, 19, 38), _
                                     RGB(191, 0, 255), _
                                     RGB(223, 127, 255), _
                                     RGB(124, 0, 165), _
                                     RGB(145, 82, 165), _
                                     RGB(95, 0, 127), _
                                     RGB(111, 63, 127), _
                                     RGB(57, 0, 76), _
                                     RGB(66, 38, 76), _
                                     RGB(28, 0, 38), _
                                     RGB(33, 19, 38), _
                                     RGB(255, 0, 255), _
                                     RGB(255, 127, 255), _
                                     RGB(165, 0, 165), _
                                     RGB(165, 82, 165), _
                                     RGB(127, 0, 127), _
                                     RGB(127, 63, 127), _
                                     RGB(76, 0, 76), _
                                     RGB(76, 38, 76), _
                                     RGB(38, 0, 38), _
                                     RGB(38, 19, 38), _
                                     RGB(255, 0, 191), _
                                     RGB(255, 127, 223), _
                                     RGB(165, 0, 124), _
                                     RGB(165, 82, 145), _
                                     RGB(127, 0, 95), _
                                     RGB(127, 63, 111), _
                                     RGB(76, 0, 57), _
                                     RGB(76, 38, 66), _
                                     RGB(38, 0, 28), _
                                     RGB(38, 19, 33), _
                                     RGB(255, 0, 127), _
                                     RGB(255, 127, 191), _
                                     RGB(165, 0, 82), _
                                     RGB(165, 82, 124), _
                                     RGB(127, 0, 63), _
                                     RGB(127, 63, 95), _
                                     RGB(76, 0, 38), _
                                     RGB(76, 38, 57), _
                                     RGB(38, 0, 19), _
                                     RGB(38, 19, 28), _
                                     RGB(255, 0, 63), _
                                     RGB(255, 127, 159), _
                                     RGB(165, 0, 41), _
                                     RGB(165, 82, 103), _
                                     RGB(127, 0, 31), _
                                     RGB(127, 63, 79), _
                                     RGB(76, 0, 19), _
                                     RGB(76, 38, 47), _
                                     RGB(38, 0, 9), _
                                     RGB(38, 19, 23), _
                                     RGB(0, 0, 0), _
                                     RGB(45, 45, 45), _
                                     RGB(91, 91, 91), _
                                     RGB(137, 137, 137), _
                                     RGB(183, 183, 183), _
                                     RGB(179, 179, 179)}
#End Region

#Region "Generic Module Functions"

    '--------------------------
    'エラーメッセージ表示
    '--------------------------
    Public Sub errMsgBox(ByRef msg As String, ByRef code As Short)
        ' msg is ByRef, so when code is non-zero the caller's own variable gets the suffix and
        ' keeps it after the call. For example, passing a variable holding "abc" with code 5
        ' leaves it as "abc Code=5", and calling again with the same variable adds a second
        ' suffix. A code of 0 leaves the text unchanged.
        If (code <> 0) Then
            ' The & operator turns the Short into its decimal text, so a negative code such as -3
            ' shows as " Code=-3".
            msg = msg & " Code=" & code
        End If

        ' This calls through swAppObj, so it throws if that field is still Nothing. The box always
        ' shows the warning icon with a single OK button, and the return value of SendMsgToUser2
        ' is discarded because only one button can be pressed.
        swAppObj.SendMsgToUser2(msg, swMessageBoxIcon_e.swMbWarning, swMessageBoxBtn_e.swMbOk)
    End Sub

#End Region

End Module
