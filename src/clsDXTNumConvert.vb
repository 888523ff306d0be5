' Converts map sheet numbers between a hyphen-separated old form such as "J-50-30-B" and a compact
' new form such as "J50E005012", in both directions. The new form is one letter and two digits for
' the first two old segments, then an optional level letter A to G followed by two three-digit
' grid indexes. GetNewDXTNumber reads the old segments and leaves the grid arithmetic to private
' Convert helpers, which build on one another: the finer levels all start from the 12x12 result
' and double or subdivide it. GetOldMapNumber reverses the mapping, calling itself on a coarser
' new number to rebuild the leading old segments for levels E, F and G.
Option Explicit On 

Public Class clsDXTNumConvert
    ' 名称：
    'GetNewDXTNumber
    ' 描述：
    '根据旧的图幅号得到新的图幅号；
    '第2-3位：5万甲、乙、丙、丁分别转为A、B、C、D；
    '第4位及以后: 具体的第几幅图：按旧的行列号的法则，乘2，再减1，得到实际行列号
    Public Function GetNewDXTNumber(ByVal pOldNumber As String) As String
        ' Any runtime error jumps to L10, which clears the result, so a malformed number comes
        ' back as an empty string rather than an exception.
        On Error GoTo L10

        Dim InfoSeg As Object                   '图号分段
        Dim bSegNum As Integer                      '图号分段的上界
        Dim bStrTmp As String                       '字符串临时变量
        Dim MapNum As String
        GetNewDXTNumber = ""

        ' An empty input, or one with no hyphen such as "J", returns "" right away.
        If pOldNumber = "" Then Exit Function
        If InStr(1, pOldNumber, "-") < 1 Then Exit Function

        ' Split keeps empty pieces, so a trailing hyphen as in "J-50-" gives three segments with
        ' an empty last one; bSegNum is the highest index, one less than the segment count.
        InfoSeg = Split(pOldNumber, "-", -1, CompareMethod.Text)
        bSegNum = UBound(InfoSeg)

        '****************************************************************************************************************
        '第一段：字母或数字，统一转换为1个英文字母
        '****************************************************************************************************************
        bStrTmp = UCase(Trim(CStr(InfoSeg(0))))
        ' The first segment is trimmed and upper-cased, and either a letter A–V or its position
        ' 1–22 gives the same letter; only 1–9 also accept a leading zero, so "07" gives "G" while
        ' "007" reaches Case Else and fails.
        Select Case bStrTmp
            Case "A", "1", "01"
                GetNewDXTNumber = "A"
            Case "B", "2", "02"
                GetNewDXTNumber = "B"
            Case "C", "3", "03"
                GetNewDXTNumber = "C"
            Case "D", "4", "04"
                GetNewDXTNumber = "D"
            Case "E", "5", "05"
                GetNewDXTNumber = "E"
            Case "F", "6", "06"
                GetNewDXTNumber = "F"
            Case "G", "7", "07"
                GetNewDXTNumber = "G"
            Case "H", "8", "08"
                GetNewDXTNumber = "H"
            Case "I", "9", "09"
                GetNewDXTNumber = "I"
            Case "J", "10"
                GetNewDXTNumber = "J"
            Case "K", "11"
                GetNewDXTNumber = "K"
            Case "L", "12"
                GetNewDXTNumber = "L"
            Case "M", "13"
                GetNewDXTNumber = "M"
            Case "N", "14"
                GetNewDXTNumber = "N"
            Case "O", "15"
                GetNewDXTNumber = "O"
            Case "P", "16"
                GetNewDXTNumber = "P"
            Case "Q", "17"
                GetNewDXTNumber = "Q"
            Case "R", "18"
                GetNewDXTNumber = "R"
            Case "S", "19"
                GetNewDXTNumber = "S"
            Case "T", "20"
                GetNewDXTNumber = "T"
            Case "U", "21"
                GetNewDXTNumber = "U"
            Case "V", "22"
                GetNewDXTNumber = "V"
            Case Else
                GoTo L10
        End Select

        ' Val reads only leading digits, so "50" and "50x" both give 50, while "x" gives 0 and
        ' fails the 1–60 check below.
        InfoSeg(1) = Val(Trim(CStr(InfoSeg(1))))
        If InfoSeg(1) < 1 Or InfoSeg(1) > 60 Then
            GoTo L10
        Else
            ' InfoSeg(1) now holds the numeric value and is appended as two digits: "5" is
            ' appended as "05".
            GetNewDXTNumber = GetNewDXTNumber + Format(CInt(InfoSeg(1)), "00")
        End If

        ' The segment count picks the level: two segments stop here, three append B, C or D, four
        ' append E or G, five append F, and more than five fail.
        Select Case bSegNum
            '****************************************************************************************************************
            '图号只有两段，即只有25万图号，则只返回25万图号
            '****************************************************************************************************************
            Case 1
                Exit Function
                '*****************************************************************************************************************************
                '第三段
                '(1)甲、乙、丙、丁（或A、B、C、D）直接转换
                '(2)有中括号或数字，按行列号转换
            Case 2
                InfoSeg(2) = Trim(CStr(InfoSeg(2)))
                ' An empty third segment appends level A with no grid digits, so "J-50-" becomes
                ' "J50A" while "J-50" stays "J50"; GetOldMapNumber reads both back as "10-50".
                If InfoSeg(2) = "" Then
                    GetNewDXTNumber = GetNewDXTNumber + "A"
                    Exit Function
                Else
                    ' Quarter letters or 甲乙丙丁 go straight to level B with fixed positions in a 2x2
                    ' grid; for example "J-50-乙" gives "J50B001002".
                    Select Case UCase(InfoSeg(2))
                        Case "A", "甲"
                            '因为1:2000图号改变了,汉堡归分改过来的,已转换成1:2000图号,再分时就出问题了,现在用此条件解决这块问题
                            GetNewDXTNumber = GetNewDXTNumber + "B001001"
                            Exit Function
                        Case "B", "乙"
                            GetNewDXTNumber = GetNewDXTNumber + "B001002"
                            Exit Function
                        Case "C", "丙"
                            GetNewDXTNumber = GetNewDXTNumber + "B002001"
                            Exit Function
                        Case "D", "丁"
                            GetNewDXTNumber = GetNewDXTNumber + "B002002"
                            Exit Function
                    End Select
                    ' A bracketed number such as "[7]" is a position 1–16 in a 4x4 grid; Mid
                    ' strips the brackets before Convert25W, so "J-50-[7]" gives "J50C002003".
                    If Left(CStr(InfoSeg(2)), 1) = "[" And Right(CStr(InfoSeg(2)), 1) = "]" Then
                        '有中括号定位一幅1万图
                        MapNum = Me.Convert25W(Mid(CStr(InfoSeg(2)), 2, Len(InfoSeg(2)) - 2))
                        If MapNum = "" Then GoTo L10
                        GetNewDXTNumber = GetNewDXTNumber + "C" + MapNum
                        Exit Function
                    Else
                        '零散图标
                        MapNum = Me.Convert10W(CStr(InfoSeg(2)))
                        ' Any other third segment is taken as a position 1–144 in a 12x12 grid, so
                        ' "J-50-30" gives "J50D003006"; out-of-range or non-numeric text leaves
                        ' MapNum empty and fails the whole conversion.
                        If MapNum = "" Then GoTo L10
                        GetNewDXTNumber = GetNewDXTNumber + "D" + MapNum
                        Exit Function
                    End If
                End If
                '第四段：甲、乙、丙、丁为5万图，括号为1万图
            Case 3
                InfoSeg(3) = Trim(CStr(InfoSeg(3)))
                ' An empty fourth segment returns level A at once, without checking the third
                ' segment at all.
                If InfoSeg(3) = "" Then
                    GetNewDXTNumber = GetNewDXTNumber + "A"
                    Exit Function
                Else
                    Select Case UCase(InfoSeg(3))
                        ' A quarter letter in the fourth segment picks one of four level-E sheets
                        ' inside the sheet named by the third segment, so "J-50-30-B" gives
                        ' "J50E005012".
                        Case "A", "B", "C", "D", "甲", "乙", "丙", "丁"
                            MapNum = Me.Convert5W(CStr(InfoSeg(2)), CStr(InfoSeg(3)))
                            If MapNum = "" Then GoTo L10
                            GetNewDXTNumber = GetNewDXTNumber + "E" + MapNum
                            Exit Function
                    End Select
                    ' A parenthesised position 1–64 addresses an 8x8 grid inside the third-segment
                    ' sheet, so "J-50-30-(10)" gives "J50G018042"; any other fourth segment fails.
                    If Left(CStr(InfoSeg(3)), 1) = "(" And Right(CStr(InfoSeg(3)), 1) = ")" Then
                        '括号定位1:1万图
                        MapNum = Me.Convert1W(CStr(InfoSeg(2)), Mid(CStr(InfoSeg(3)), 2, Len(InfoSeg(3)) - 2))
                        If MapNum = "" Then GoTo L10
                        GetNewDXTNumber = GetNewDXTNumber + "G" + MapNum
                        Exit Function
                    End If
                    GoTo L10
                End If
                '第五段
            Case 4

                InfoSeg(4) = Trim(CStr(InfoSeg(4)))
                ' As with the shorter forms, an empty fifth segment falls back to level A.
                If InfoSeg(4) = "" Then
                    GetNewDXTNumber = GetNewDXTNumber + "A"
                    Exit Function
                End If
                ' All three trailing segments go to Convert25K, which resolves each level in turn,
                ' so "J-50-30-B-2" gives "J50F009024".
                MapNum = Me.Convert25K(CStr(InfoSeg(2)), CStr(InfoSeg(3)), CStr(InfoSeg(4)))
                If MapNum = "" Then GoTo L10
                GetNewDXTNumber = GetNewDXTNumber + "F" + MapNum
                Exit Function
            Case Else
                '其他的情况
                GoTo L10
        End Select

        Exit Function
L10:
        GetNewDXTNumber = ""
    End Function
    ' 名称：
    'Convert25W
    ' 描述：
    '将旧的25万图号转换为新的
    ' 参数：
    'pNum--25万图号数字部分
    '返回值：
    '新分幅号，如果转换失败则返回空字符串
    Private Function Convert25W(ByVal pNum As String) As String

        Dim lNum As Long
        Dim lCol As Integer                     '列号及分母
        Dim lRow As Integer                     '行号及分子
        Dim lSCol As Integer                    '输入的"小行号"
        Dim lSRow As Integer                    '输入的"小列号"
        Convert25W = ""

        If Trim(pNum) = "" Then Exit Function
        ' Val and CLng turn non-numeric text into 0, which the range check then rejects.
        lNum = CLng(Val(pNum))

        lCol = 4
        lRow = 4
        '判断一下
        If lNum < 1 Or lNum > lCol * lRow Then Exit Function

        ' Positions run row by row through the 4x4 grid: the row is the position divided by 4
        ' rounded up and the column is the remainder, a remainder of 0 meaning the last column; 7
        ' gives row 2, column 3 ("002003") and 8 gives row 2, column 4 ("002004").
        lSRow = CInt(Fix(lNum / lRow))
        lSCol = CInt(lNum Mod lRow)
        If lSCol > 0 Then
            lSRow = lSRow + 1
        Else
            lSCol = lRow
        End If

        '拼接为新图号
        Convert25W = FormateDXTNumber(lSRow, lSCol)
    End Function
    ' 名称：
    'Convert10W
    ' 描述：
    '将旧的10万图号转换为新的
    ' 参数：
    'pNum--10万图号数字部分
    '返回值：
    '新分幅号，如果转换失败则返回空字符串
    Private Function Convert10W(ByVal pNum As String) As String

        Dim lNum As Long
        Dim lCol As Integer                     '列号及分母，在该函数代表10万图的行列数
        Dim lRow As Integer                     '行号及分子，在该函数代表10万图的行列数
        Dim lSCol As Integer                    '输入的"小行号"
        Dim lSRow As Integer                    '输入的"小列号"

        Convert10W = ""

        If Trim(pNum) = "" Then Exit Function

        lNum = CLng(Val(pNum))
        '图幅的总列数、行数
        lCol = 12
        lRow = 12
        '判断一下
        If lNum < 1 Or lNum > lCol * lRow Then Exit Function

        ' The same row-by-row decoding on 12 columns: 30 gives Fix(30/12)=2 and 30 Mod 12=6, so
        ' row 3, column 6 ("003006"); 24 leaves remainder 0, so row 2, column 12 ("002012").
        lSRow = CInt(Fix(lNum / lRow))
        lSCol = CInt(lNum Mod lRow)
        '计算真正的行列数，小行号比行数小
        If lSCol > 0 Then
            lSRow = lSRow + 1
        Else
            lSCol = lRow
        End If

        '拼接为新图号
        Convert10W = FormateDXTNumber(lSRow, lSCol)

    End Function
    ' 名称：
    'Convert5W
    ' 描述：
    '将旧的5万图号转换为新的
    ' 参数：
    'pInfo10W--10万图号
    'pPos5W--5万图位置
    '返回值：
    '新分幅号，如果转换失败则返回空字符串
    Private Function Convert5W(ByVal pInfo10W As String, ByVal pPos5W As String) As String
        Convert5W = ""
        '判断一下
        If Trim(pInfo10W) = "" Then Exit Function
        If Trim(pPos5W) = "" Then Exit Function

        Dim lRow As Integer
        Dim lCol As Integer
        Dim s10W As String
        Dim sPos As String

        s10W = Convert10W(pInfo10W)
        If s10W = "" Then Exit Function
        ' lCol takes the first three digits, the index Convert10W wrote first, and lRow the last
        ' three; the length check guards that split, and indexes from a 12x12 grid always format
        ' to six characters.
        If Len(s10W) <> 6 Then Exit Function

        lCol = CInt(Val(Left(s10W, 3)))
        lRow = CInt(Val(Right(s10W, 3)))
        sPos = UCase(pPos5W)

        ' Each 12x12 sheet splits into 2x2 level-E sheets, so both indexes double: A keeps both
        ' odd (2a-1, 2b-1), B is odd then even, C even then odd, D both even; "003006" with B
        ' gives 5 and 12, "005012".
        If sPos = "A" Or sPos = "甲" Then       '1
            lCol = lCol * 2 - 1
            lRow = lRow * 2 - 1
        ElseIf sPos = "B" Or sPos = "乙" Then   '2
            lCol = lCol * 2 - 1
            lRow = lRow * 2
        ElseIf sPos = "C" Or sPos = "丙" Then   '3
            lCol = lCol * 2
            lRow = lRow * 2 - 1
        ElseIf sPos = "D" Or sPos = "丁" Then   '4
            lCol = lCol * 2
            lRow = lRow * 2
        Else
            lCol = 0
            lRow = 0
        End If

        '拼接为新图号
        Convert5W = FormateDXTNumber(lCol, lRow)
    End Function
    ' 名称：
    'Convert25K
    ' 描述：
    '将旧的2.5万图号转换为新的
    ' 参数：
    'pInfo10W--10万图号
    'pPos5W--5万图位置，如D
    'pPos25K--2.5万图位置，如1，2，3，4
    '返回值：
    '新分幅号，如果转换失败则返回空字符串
    Private Function Convert25K(ByVal pInfo10W As String, ByVal pPos5W As String, ByVal pPos25K As String) As String
        Convert25K = ""
        '判断一下
        If Trim(pInfo10W) = "" Then Exit Function
        If Trim(pPos5W) = "" Then Exit Function
        If Trim(pPos25K) = "" Then Exit Function

        Dim s5W As String
        Dim pos25K As String
        Dim lRow As Integer
        Dim lCol As Integer

        s5W = Convert5W(pInfo10W, pPos5W)
        If s5W = "" Then Exit Function
        If Len(s5W) <> 6 Then Exit Function

        ' The level-E pair is doubled again with digits 1–4 following the same odd/even pattern as
        ' A–D: "005012" with "2" gives 9 and 24, "009024", on a 48x48 grid.
        lCol = Val(Left(s5W, 3))
        lRow = Val(Right(s5W, 3))
        pos25K = Trim(pPos25K)
        If pos25K = "1" Then
            lCol = lCol * 2 - 1
            lRow = lRow * 2 - 1
        ElseIf pos25K = "2" Then
            lCol = lCol * 2 - 1
            lRow = lRow * 2
        ElseIf pos25K = "3" Then
            lCol = lCol * 2
            lRow = lRow * 2 - 1
        ElseIf pos25K = "4" Then
            lCol = lCol * 2
            lRow = lRow * 2
        Else
            lCol = 0
            lRow = 0
        End If

        '拼接为新图号
        Convert25K = FormateDXTNumber(lCol, lRow)
    End Function
    ' 名称：
    'Convert1W
    ' 描述：
    '将旧的1万图号转换为新的
    ' 参数：
    'pInfo10W--10万图号
    'pPos1W--1万图位置
    '返回值：
    '新分幅号，如果转换失败则返回空字符串
    Private Function Convert1W(ByVal pInfo10W As String, ByVal pPos1W As String) As String

        Convert1W = ""

        '判断一下
        If Trim(pInfo10W) = "" Then Exit Function
        If Trim(pPos1W) = "" Then Exit Function
        Dim s10W As String
        s10W = Me.Convert10W(pInfo10W)

        If s10W = "" Then Exit Function
        If Len(s10W) <> 6 Then Exit Function

        Dim l10WCol As Integer
        Dim l10WRow As Integer
        Dim lPosCol As Integer
        Dim lPosRow As Integer
        Dim lNum As Long
        ' The two indexes of the 12x12 sheet are read back in the order Convert10W wrote them,
        ' first three digits then last three.
        l10WCol = CInt(Val(Left(s10W, 3)))
        l10WRow = CInt(Val(Right(s10W, 3)))
        lNum = CLng(Val(pPos1W))

        '1:1万图幅划分
        lPosCol = 8
        lPosRow = 8
        '判断一下
        If lNum < 1 Or lNum > lPosCol * lPosRow Then Exit Function

        Dim lSCol As Integer
        Dim lSRow As Integer
        ' Decoding is row by row on 8 columns: position 10 gives Fix(10/8)=1 and remainder 2, so
        ' local row 2, column 2.
        lSRow = CInt(Fix(lNum / lPosRow))
        lSCol = CInt(lNum Mod lPosRow)

        If lSCol > 0 Then
            lSRow = lSRow + 1
        Else
            lSCol = lPosRow
        End If

        '计算1万图的真正"图幅超级行列号"：按照基本图幅的行列号规则，每个1:10万的新图幅内再分8*8的小图幅
        l10WCol = lPosCol * (l10WCol - 1) + lSRow
        l10WRow = lPosRow * (l10WRow - 1) + lSCol

        Convert1W = FormateDXTNumber(l10WCol, l10WRow)

    End Function
    ' 名称：
    'FormateDXTNumber
    ' 描述：
    '将正常的图幅行列号转换为3位数字的格式
    ' 参数：
    'pRow--行号
    'pCol--列号
    '返回值：
    'String
    Private Function FormateDXTNumber(ByVal pRow As Integer, ByVal pCol As Integer) As String
        '拼接为新图号
        FormateDXTNumber = Format(pRow, "000") + Format(pCol, "000")

    End Function
    ' 名称：
    'GetOldMapNumber
    ' 描述：
    '根据新的图幅号得到旧的图幅号；
    '第4位：图幅级别代码（A、B、C、D、E、F、G）；
    '第5位及以后: 3位列号和3位行号
    Public Function GetOldMapNumber(ByVal pNewMapNumber As String) As String
        ' Runtime errors, including any raised during the recursive calls below, land on L0 and
        ' give an empty string.
        On Error GoTo L0

        Dim lLen As Long
        Dim inew250KMapNum As String            '新图幅号中1:25万的那一幅图号
        Dim ilatitude As String                 '纬度
        Dim lNewCol As Long                     '新行列号的列号（小图幅所在的列数）
        Dim lNewRow As Long                     '新行列号的行号（小图幅所在的行数）
        Dim lOldCol As Long                     '旧行列号的列号（小图幅所在的列数）
        Dim lOldRow As Long                     '旧行列号的行号（小图幅所在的行数）
        Dim lNewRowColNum As Long               '新行列号，没有行列的概念，只有唯一小图幅号的流水号概念
        Dim lOldRowColNum As Long               '旧图幅中的象限号
        Dim l50KUnitDevNum As Long              '图幅行列划分数
        Dim sOldNumber As String
        Dim itmpOldMapNum As String

        GetOldMapNumber = ""
        '----------------------------------------------------------------------------------------------
        'Step 1: 新图幅号长度必须大于等于3，否则认为输入参数无效
        '----------------------------------------------------------------------------------------------
        lLen = Len(pNewMapNumber)
        ' Fewer than three characters cannot hold the letter and two digits.
        If lLen < 3 Then Exit Function

        '---------------------------------------------------------------------------------------------------
        'STEP 2: 找到新图幅号的第4个字符。如果长度只有3，则必然是A，否则取第4个字符即可
        '---------------------------------------------------------------------------------------------------
        Dim sCode4 As String                        '新图号代码的第4位是图幅级别代码

        ' A three-character number carries no level letter and is read as level A; longer numbers
        ' take their fourth character as the level.
        If lLen = 3 Then
            sCode4 = "A"
        Else
            sCode4 = UCase(Mid(pNewMapNumber, 4, 1))
        End If


        '-----------------------------------------------------------------------------------------------
        'STEP 3: 分离出第一位字母及后两位数字
        '-----------------------------------------------------------------------------------------------

        inew250KMapNum = Mid(pNewMapNumber, 1, 1)
        ilatitude = Mid(pNewMapNumber, 2, 2)

        '-----------------------------------------------------------------------------------------------
        'STEP 4: 开始具体分离成4部分，90%的工作将在这里完成！！！！
        '----------------------------------------------------------------------------------------------
        Select Case UCase(inew250KMapNum)
            Case "A"
                GetOldMapNumber = "1"
            Case "B"
                GetOldMapNumber = "2"
            Case "C"
                GetOldMapNumber = "3"
            Case "D"
                GetOldMapNumber = "4"
            Case "E"
                GetOldMapNumber = "5"
            Case "F"
                GetOldMapNumber = "6"
            Case "G"
                GetOldMapNumber = "7"
            Case "H"
                GetOldMapNumber = "8"
            Case "I"
                GetOldMapNumber = "9"
            Case "J"
                GetOldMapNumber = "10"
            Case "K"
                GetOldMapNumber = "11"
            Case "L"
                GetOldMapNumber = "12"
            Case "M"
                GetOldMapNumber = "13"
            Case "N"
                GetOldMapNumber = "14"
            Case "O"
                GetOldMapNumber = "15"
            Case "P"
                GetOldMapNumber = "16"
            Case "Q"
                GetOldMapNumber = "17"
            Case "R"
                GetOldMapNumber = "18"
            Case "S"
                GetOldMapNumber = "19"
            Case "T"
                GetOldMapNumber = "20"
            Case "U"
                GetOldMapNumber = "21"
            Case "V"
                GetOldMapNumber = "22"
            Case Else
                Exit Function
        End Select
        ' Only the letter is case-insensitive; the two latitude characters must give a Val of 1–60
        ' and are copied unchanged, so "J05" yields "10-05".
        If Val(ilatitude) < 1 Or Val(ilatitude) > 60 Then Exit Function

        GetOldMapNumber = GetOldMapNumber + "-" + ilatitude
        '表示直接得到了标准的图幅号
        Select Case UCase(sCode4)
            ' Level A ignores anything after the fourth character, so "J50A" and "J50" both give
            ' "10-50".
            Case "A"
                Exit Function

                '表示要找到所在图幅的行列划分数
            Case "B"
                ' Grid size per side for each level within one block: B 2, C 4, D 12, E 24 (twice
                ' D), F 48 (twice E), G 96 (eight times D); it bounds the index checks below.
                l50KUnitDevNum = 2
            Case "C"
                l50KUnitDevNum = 4
            Case "D"
                l50KUnitDevNum = 12
            Case "E"
                l50KUnitDevNum = 24
            Case "F"
                l50KUnitDevNum = 48
            Case "G"
                l50KUnitDevNum = 96
            Case Else
                Exit Function
        End Select

        '---------------------------------------------------------------------------------------------------
        'STEP 5:
        '1、总共有10个字符，算法才是有效的
        '2、第5位开始的3位列号和3位行号必须在1到行列划分数之间，否则返回无效
        '3、新的行列号用小行号、小列号的流水号形式
        '---------------------------------------------------------------------------------------------------


        '-----------------------------------------------------
        '
        '   找到这个字符号中的5位开始的m列号和n行号,并检查其有效性；
        '-----------------------------------------------------
        If lLen <> 10 Then Exit Function
        ' Characters 5–7 and 8–10 hold the two indexes, in the order GetNewDXTNumber writes them.
        lNewCol = CLng(Val(Mid(pNewMapNumber, 5, 3)))
        lNewRow = CLng(Val(Mid(pNewMapNumber, 8, 3)))

        ' After these checks the pair becomes a row-by-row sequence (first-1)*size+second, so
        ' "J50D003006" gives 2*12+6=30.
        If lNewCol < 1 Or lNewCol > l50KUnitDevNum Then Exit Function
        If lNewRow < 1 Or lNewRow > l50KUnitDevNum Then Exit Function

        '-----------------------------------------------------------------
        '       注意：旧图幅的行列号从1开始，而小行号、小列号也是从1开始的！！！！
        '-----------------------------------------------------------------

        '计算新行列号的流水号
        lNewRowColNum = (lNewCol - 1) * l50KUnitDevNum + lNewRow

        '------------------------------------------------------------------
        '       在上面的小图幅流水号的基础上找到旧图幅的编号，注意不是简单
        '       的加1或者是减1就能完成的。
        '-----------------------------------------------------------------

        Select Case UCase(sCode4)
            ' The level-B sequence 1–4 maps to 甲乙丙丁, whatever form the old number used:
            ' "J50B001002" gives 2 and "10-50-乙".
            Case "B"
                '根本没有旧行列号的流水号的概念，不在计算过程之中
                Select Case lNewRowColNum
                    Case 1
                        GetOldMapNumber = GetOldMapNumber + "-" + "甲"
                        Exit Function
                    Case 2
                        GetOldMapNumber = GetOldMapNumber + "-" + "乙"
                        Exit Function
                    Case 3
                        GetOldMapNumber = GetOldMapNumber + "-" + "丙"
                        Exit Function
                    Case 4
                        GetOldMapNumber = GetOldMapNumber + "-" + "丁"
                        Exit Function
                End Select
            ' Level C writes the sequence back as two digits in brackets: "J50C002003" gives 7 and
            ' "10-50-[07]".
            Case "C"
                '根本没有旧行列号的流水号的概念，不在计算过程之中
                GetOldMapNumber = GetOldMapNumber + "-" + "[" + Format(lNewRowColNum, "00") + "]"
                Exit Function

                '流水号即为旧图号
            Case "D" 'l50KUnitDevNum = 12
                ' For level D the sequence itself is the old position: "J50D003006" gives
                ' "10-50-30".
                GetOldMapNumber = GetOldMapNumber + "-" + CStr(lNewRowColNum)
                Exit Function

            Case "E" 'l50KUnitDevNum = 24
                '行列号除以2取整得到上一级图幅的行列号，需要做递归调用以得到上一级的旧图号；
                '->行列号的奇偶决定所在象限1-4
                lOldCol = CLng(Fix(lNewCol / 2))
                If lNewCol Mod 2 > 0 Then
                    lOldCol = lOldCol + 1
                    lOldRowColNum = 1
                Else
                    lOldRowColNum = 3
                End If

                lOldRow = CLng(Fix(lNewRow / 2))
                If lNewRow Mod 2 > 0 Then
                    lOldRow = lOldRow + 1
                Else
                    lOldRowColNum = lOldRowColNum + 1
                End If

                sOldNumber = inew250KMapNum + ilatitude + "D" + Format(lOldCol, "000") + Format(lOldRow, "000")
                ' The recursive call rebuilds the parent's full old number, which then replaces
                ' the prefix: "J50E005012" gives parent "J50D003006", quarter 2, and "10-50-30-B".
                itmpOldMapNum = GetOldMapNumber(sOldNumber)

                Select Case lOldRowColNum
                    Case 1
                        GetOldMapNumber = itmpOldMapNum + "-" + "A"
                        Exit Function
                    Case 2
                        GetOldMapNumber = itmpOldMapNum + "-" + "B"
                        Exit Function
                    Case 3
                        GetOldMapNumber = itmpOldMapNum + "-" + "C"
                        Exit Function
                    Case 4
                        GetOldMapNumber = itmpOldMapNum + "-" + "D"
                        Exit Function
                End Select
            ' Same halving, but the parent is a level-E sheet, so the recursion runs F to E to D
            ' and the quarter is appended as a digit.
            Case "F"
                '行列号除以2取整得到上一级图幅的行列号，需要做递归调用以得到上一级的旧图号；
                '->行列号的奇偶决定所在象限1-4
                lOldCol = CLng(Fix(lNewCol / 2))
                If lNewCol Mod 2 > 0 Then
                    lOldCol = lOldCol + 1
                    lOldRowColNum = 1
                Else
                    lOldRowColNum = 3
                End If

                lOldRow = CLng(Fix(lNewRow / 2))
                If lNewRow Mod 2 > 0 Then
                    lOldRow = lOldRow + 1
                Else
                    lOldRowColNum = lOldRowColNum + 1
                End If

                sOldNumber = inew250KMapNum + ilatitude + "E" + Format(lOldCol, "000") + Format(lOldRow, "000")
                itmpOldMapNum = GetOldMapNumber(sOldNumber)
                ' "J50F009024" gives parent "J50E005012", which resolves to "10-50-30-B", and
                ' quarter 2, so the result is "10-50-30-B-2".
                GetOldMapNumber = itmpOldMapNum + "-" + CStr(lOldRowColNum)
                Exit Function
            Case "G"
                '每幅1:10万图内再分8*8的1:1万图，递归得到1:10万旧图号
                lOldCol = (lNewCol - 1) \ 8 + 1
                lOldRow = (lNewRow - 1) \ 8 + 1
                lOldRowColNum = (lNewCol - 8 * (lOldCol - 1) - 1) * 8 + (lNewRow - 8 * (lOldRow - 1))
                sOldNumber = inew250KMapNum + ilatitude + "D" + Format(lOldCol, "000") + Format(lOldRow, "000")
                itmpOldMapNum = GetOldMapNumber(sOldNumber)
                GetOldMapNumber = itmpOldMapNum + "-(" + CStr(lOldRowColNum) + ")"
                Exit Function
        End Select
        Exit Function
L0:
        GetOldMapNumber = ""
    End Function

End Class
