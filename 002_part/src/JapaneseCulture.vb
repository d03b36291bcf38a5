' Converts between Gregorian dates and Japanese-era dates using a list of eras supplied through
' EraInfo, falling back to the supplied DateTimeFormatInfo for dates before every listed era. The
' EraInfo setter keeps only eras numbered 5 or more and stores them in descending number order,
' and every lookup takes the first match in that order. IsEra2019Date records the matched era in
' private fields, which toJpEra2019Sub and the by-reference overload then read, so a successful
' IsEra2019Date call must come first; ToJpEra2019 makes that call itself. Parsing runs the other
' way: dateJPtoAD rewrites an era-year string into a Gregorian-year string that DateTime parsing
' can read.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class JapaneseCulture
    Public Structure stEraInfo
        Public Number As String
        Public Japanese As String
        Public FirstDate As DateTime
        Public Alphabetical As String
    End Structure

    ''' <summary>
    ''' Eras in descending Number order; the EraInfo setter replaces the whole list.
    ''' </summary>
    Private _eraInfo As New List(Of stEraInfo)

    ''' <summary>
    ''' These fields hold the era last matched by IsEra2019Date and keep their old values when a
    ''' later call finds no match.
    ''' </summary>
    Private Era2019Japanese As String = ""      '旧年号：日本語
    Private Era2019Alphabetical As String = ""  '旧年号：英字
    Private Era2019Number As String = ""        '旧年号：番号
    Private Era2019FirstYear As Integer         '旧年号：開始年（西暦）
    Private Era2019FirstMonth As Integer        '旧年号：開始月
    Private Era2019FirstDay As Integer          '旧年号：開始日

    '日本時間DateTimeFormatInfo
    Private myFormatJP As DateTimeFormatInfo

    ''' <summary>
    ''' Placeholder texts that formatJpToMark puts into a format string in place of era and year
    ''' patterns, and that toJpEra2019Sub replaces after formatting.
    ''' </summary>
    Private Const markEraJP As String = "元号漢字"
    Private Const markYearJP2 As String = "和暦年２"
    Private Const markYearJP1 As String = "和暦年１"

    Public Property EraInfo() As List(Of stEraInfo)
        Get
            Return _eraInfo
        End Get
        Set(ByVal value As List(Of stEraInfo))
            ' Keys are the numbers negated, so the ascending SortedDictionary yields eras in
            ' descending Number order; for example numbers 5, 7, 6 come out as 7, 6, 5. A
            ' non-integer Number makes Integer.Parse throw, and a duplicate Number makes Add
            ' throw.
            Dim srtDic As New SortedDictionary(Of Integer, stEraInfo)
            For Each e As stEraInfo In value
                ' Eras numbered below 5 are dropped and are never seen by any lookup.
                If Integer.Parse(e.Number) >= 5 Then
                    srtDic.Add(Integer.Parse(e.Number) * -1, e)
                End If
            Next
            _eraInfo = New List(Of stEraInfo)
            For Each e As KeyValuePair(Of Integer, stEraInfo) In srtDic
                _eraInfo.Add(e.Value)
            Next
        End Set
    End Property

    Public Sub New(ByVal formatInfo As DateTimeFormatInfo)
        myFormatJP = formatInfo
    End Sub

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - ParseEra2019Date
    '---------------------------------------------------------------------------------------
    Public Function ParseEra2019(ByVal strDate As String) As DateTime

        ' An empty result means no era name matched or no year digits followed it, and MinValue is
        ' returned without parsing; a non-empty string that DateTime.Parse cannot read still
        ' throws.
        Dim strWorkDate As String = dateNewEraToAd(strDate)
        Return If(strWorkDate.Length <> 0,
            DateTime.Parse(strWorkDate), DateTime.MinValue)
    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - TryParseEra2019Date
    '---------------------------------------------------------------------------------------
    Public Function TryParseEra2019(ByVal strDate As String, ByRef datDate As Date) As Boolean
        Dim blnRetCode As Boolean = False

        Dim strWorkDate As String = dateNewEraToAd(strDate)

        If strWorkDate.Length <> 0 Then
            ' When no era matches, datDate is left unchanged and False is returned.
            blnRetCode = DateTime.TryParse(strWorkDate, datDate)
        End If

        Return blnRetCode

    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - ToJpEra2019Date
    '---------------------------------------------------------------------------------------
    Public Function ToJpEra2019(ByVal wDate As Date, ByVal strFormat As String) As String
        Dim strDate As String = Nothing

        ' The check also stores the matched era in the fields that toJpEra2019Sub reads, so it
        ' must run first.
        If (IsEra2019Date(wDate)) Then
            strDate = toJpEra2019Sub(wDate, strFormat)
        Else
            strDate = wDate.ToString(strFormat, myFormatJP)
        End If

        Return strDate

    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - IsEra2019Date
    '---------------------------------------------------------------------------------------
    Public Function IsEra2019Date(ByVal wDate As Date) As Boolean

        Dim blnRetCode As Boolean = False

        For i As Integer = 0 To EraInfo.Count - 1

            With EraInfo.Item(i)

                ' Only year, month and day are compared, so the time of day never affects the
                ' match; a date on or after the era's first day matches.
                If wDate.Year < .FirstDate.Year Then Continue For
                If wDate.Year = .FirstDate.Year AndAlso wDate.Month < .FirstDate.Month Then Continue For
                If wDate.Year = .FirstDate.Year AndAlso wDate.Month = .FirstDate.Month AndAlso
                    wDate.Day < .FirstDate.Day Then Continue For

                blnRetCode = True
                ' The first matching era wins, so with the list in descending Number order,
                ' higher-numbered eras are tried first.
                eraInfoValues = EraInfo.Item(i)

                Exit For

            End With

        Next

        Return blnRetCode

    End Function

    Public Function IsEra2019Date(ByVal pDate As DateTime, ByRef pEraInfo As stEraInfo) As Boolean
        If (IsEra2019Date(pDate)) Then
            ' The era is rebuilt from the stored fields, so the returned FirstDate has no time
            ' part.
            pEraInfo = New stEraInfo With {.Number = Era2019Number, .Japanese = Era2019Japanese, .Alphabetical = Era2019Alphabetical, .FirstDate = New DateTime(Era2019FirstYear, Era2019FirstMonth, Era2019FirstDay)}
            Return (True)
        Else
            Return (False)
        End If
    End Function
    Private WriteOnly Property eraInfoValues() As stEraInfo
        Set(ByVal value As stEraInfo)

            'v2019改元対応-新元号対応(2019/09/04)
            '  - 元号用項目へデータ設定
            Era2019Japanese = value.Japanese            '元号：日本語
            Era2019Alphabetical = value.Alphabetical    '元号：英字
            Era2019Number = value.Number                '元号：番号
            Era2019FirstYear = value.FirstDate.Year     '元号：開始年（西暦）
            Era2019FirstMonth = value.FirstDate.Month   '元号：開始月
            Era2019FirstDay = value.FirstDate.Day       '元号：開始日

        End Set
    End Property
    '---------------------------------------------------------------------------------------
    'v2019改元対応 - ReplaceEra2019NameJpToAlpha
    '---------------------------------------------------------------------------------------
    Public Function ReplaceEra2019NameJpToAlpha(ByVal strWareki As String) As String

        Dim strRetCode As String

        For i As Integer = 0 To EraInfo.Count - 1
            ' Only the first era whose Japanese name occurs is replaced, though every occurrence
            ' of that name is.
            If strWareki.IndexOf(EraInfo.Item(i).Japanese) >= 0 Then
                strWareki = strWareki.Replace(EraInfo.Item(i).Japanese, EraInfo.Item(i).Alphabetical)
                Exit For
            End If
        Next

        strRetCode = strWareki

        Return strRetCode

    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元処理 - ToJpEra2019
    '---------------------------------------------------------------------------------------
    Private Function toJpEra2019Sub(ByVal pDate As DateTime, ByVal pFormat As String) As String
        Dim strRetCode As String = String.Empty
        Dim jpFormat As String = String.Empty
        Dim strYearJP As String = String.Empty

        ' An empty result means the format had no era or year pattern or was shorter than two
        ' characters, so the plain formatter is used instead.
        jpFormat = formatJpToMark(pFormat)
        If jpFormat <> String.Empty Then
            strRetCode = pDate.ToString(jpFormat, myFormatJP)
            strRetCode = Replace(strRetCode, markEraJP, Era2019Japanese)
            ' The first year of an era counts as year 1: a date three years after the era's first
            ' year gives 4, which the two-digit marker pads to 04.
            strYearJP = yearADtoJP(Year(pDate), Era2019FirstYear)
            strRetCode = Replace(strRetCode, markYearJP2, strYearJP.PadLeft(2, "0"c))
            strRetCode = Replace(strRetCode, markYearJP1, strYearJP)
        Else
            strRetCode = pDate.ToString(pFormat, myFormatJP)
        End If

        Return strRetCode
    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - yearADtoJP
    '---------------------------------------------------------------------------------------
    Private Function yearADtoJP(ByVal pYearAD As Integer, ByVal pFirstYear As Integer) As String
        Dim strRetCode As String = String.Empty
        strRetCode = CStr(pYearAD - pFirstYear + 1)
        Return strRetCode
    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - formatJpToMark
    '---------------------------------------------------------------------------------------
    Private Function formatJpToMark(ByVal pFormat As String) As String
        Dim strRetCode As String = String.Empty
        ' Escaped \g and \y are swapped for temporary text so the pattern replacements below leave
        ' them as literals; they are restored afterwards.
        Dim checkG As Boolean = (pFormat.IndexOf("\g") >= 0)
        Dim checkY As Boolean = (pFormat.IndexOf("\y") >= 0)

        If pFormat.Length >= 2 Then
            If checkG Then pFormat = pFormat.Replace("\g", "エスケープｇ")
            If checkY Then pFormat = pFormat.Replace("\y", "エスケープｙ")
            If pFormat.IndexOf("g"c) >= 0 OrElse pFormat.IndexOf("y"c) >= 0 Then
                ' A run of g becomes the era marker, a run of two or more y becomes the two-digit
                ' year marker, and each remaining single y becomes the one-digit marker; for
                ' example "ggyy/MM/dd" becomes the era marker, then the two-digit marker, then
                ' "/MM/dd".
                strRetCode = Regex.Replace(pFormat, "g+", markEraJP)
                strRetCode = Regex.Replace(strRetCode, "y{2,}", markYearJP2)
                strRetCode = strRetCode.Replace("y", markYearJP1)
                If checkG Then strRetCode = strRetCode.Replace("エスケープｇ", "\g")
                If checkY Then strRetCode = strRetCode.Replace("エスケープｙ", "\y")
            End If
        End If

        Return strRetCode
    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - dateNewEraToAd  和暦から西暦へ
    '---------------------------------------------------------------------------------------
    Private Function dateNewEraToAd(ByVal pDateStr As String) As String
        Dim strRetCode As String = String.Empty
        ' Eras are tried in list order and the first non-empty result wins. That includes the
        ' single space dateJPtoAD returns when it finds the era but no year digits, which the
        ' final Trim turns into an empty result.
        For i As Integer = 0 To EraInfo.Count - 1
            strRetCode = dateJPtoAD(pDateStr, Me.EraInfo.Item(i))
            If strRetCode.Length <> 0 Then
                Exit For
            End If
        Next i
        Return strRetCode.Trim
    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - dateJPtoAD 和暦から西暦へ
    '---------------------------------------------------------------------------------------
    Private Function dateJPtoAD(ByVal pDateStr As String, ByVal pEraInfo As stEraInfo) As String
        Dim strRetCode As String = String.Empty
        Dim wErajp As String
        Dim wStart As Integer
        Dim wNumber As String
        Dim wBiko As String
        Dim wX As String = String.Empty
        Dim wY As String = String.Empty
        Dim i As Integer = 0

        wNumber = String.Empty
        wBiko = String.Empty
        wStart = 0

        ' Character set for the Like test below: the first character of the Japanese name plus the
        ' alphabetical name in upper and lower case, so the era letter matches in either case.
        wErajp = Left(pEraInfo.Japanese, 1) &
                pEraInfo.Alphabetical.ToUpper & pEraInfo.Alphabetical.ToLower
        pDateStr = pDateStr.Trim

        ' Finds the first character in the set; any text before it is kept in wNumber, and wStart
        ' points past either the full two-character Japanese name or the single matched character.
        For i = 0 To Len(pDateStr) - 1
            If CStr(pDateStr.Chars(i)) Like "[" + wErajp + "]" Then
                If i >= 1 Then
                    wNumber = pDateStr.Substring(0, i)
                End If
                If i < pDateStr.Length - 1 AndAlso pDateStr.Substring(i, 2) = pEraInfo.Japanese Then
                    wStart = i + 2
                Else
                    wStart = i + 1
                End If
                Exit For
            End If
        Next
        '元号が見つかった場合
        If wStart >= 1 Then
            wY = String.Empty
            '備考
            For i = wStart To Len(pDateStr) - 1
                wX = pDateStr.Substring(i, 1)
                If wX Like "[0-9]" Then
                    wY = wY + wX
                Else
                    If wY.Length = 0 AndAlso (wX = " " Or wX = "　") Then
                        Continue For
                    End If
                    wBiko = pDateStr.Substring(i)
                    Exit For
                End If
            Next
            '和暦年＝数値チェック
            wY = YearJPtoAD(wY, pEraInfo.FirstDate.Year)
            ' For an alphabetical name X whose first year is F, "X2/05/01" gives digits "2",
            ' remainder "/05/01" and the result " F+1 /05/01", which the caller trims.
            If wY.Length <> 0 Then
                strRetCode = wNumber & " " & wY & " " & wBiko
            Else
                strRetCode = " "
            End If
        End If

        Return strRetCode
    End Function

    '---------------------------------------------------------------------------------------
    'v2019改元対応 - yearJPtoAD
    '---------------------------------------------------------------------------------------
    Private Function YearJPtoAD(ByVal pYearJP As String, ByVal pFirstYear As Integer) As String
        Dim strRetCode As String = ""

        ' IsNumeric rejects an empty digit string, so an era name with no year after it gives an
        ' empty result here.
        If IsNumeric(pYearJP) Then
            strRetCode = CStr(pFirstYear + CInt(pYearJP) - 1)
        End If

        Return strRetCode
    End Function
End Class
