'###############################################################################################
''*　機能 : DataDynamics.ActiveReports の代替（スタンドイン）。本物の帳票エンジンではない。
''*         rptSK0302SITZ と印刷処理が使うメンバだけを持ち、頁をテキスト行で組み立てる。
'###############################################################################################
Namespace DataDynamics.ActiveReports

#Region " 列挙型 "
    Public Enum GroupKeepTogether
        None
        FirstDetail
    End Enum

    Public Enum NewPage
        None
        Before
        After
    End Enum

    Public Enum RepeatStyle
        None
        All
        OnPageIncludeNoDetail
    End Enum

    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    ''' <summary>
    ''' In this stub SummaryType has only None and PageCount. ActiveReports also has grand-total,
    ''' sub-total and page-total summaries, and a layout that names one of them fails in Enum.Parse
    ''' here.
    ''' </summary>
    Public Enum SummaryType
        None
        PageCount
    End Enum
#End Region

#Region " コントロール "
    ''' <summary>X=桁位置(半角), Y=セクション内の行, W=桁数(0=制限なし)</summary>
    Public MustInherit Class ARControl
        Public Property Name As String = ""
        Public Property Visible As Boolean = True
        ''' <summary>
        ''' In this stub X, Y and W are whole character columns, a line number within the section
        ''' and a width in columns. Any non-ASCII character other than half-width katakana counts as
        ''' two columns. ActiveReports places controls by Left, Top and Width in inches.
        ''' </summary>
        Public Property X As Integer
        Public Property Y As Integer
        Public Property W As Integer
        Public Property RightAlign As Boolean

        Friend Overridable Function fnc表示文字() As String
            Return ""
        End Function
    End Class

    Public Class Label
        Inherits ARControl
        Public Property Text As String = ""

        Friend Overrides Function fnc表示文字() As String
            Return Text
        End Function
    End Class

    Public Class TextBox
        Inherits ARControl
        Private mobjValue As Object
        Public Property Text As String = ""
        Public Property DataField As String = ""
        Public Property OutputFormat As String = ""
        Public Property SummaryGroup As String = ""
        Public Property SummaryRunning As SummaryRunning
        Public Property SummaryType As SummaryType

        '[機能] 値をセットし、OutputFormat で Text を作る
        Public Property Value As Object
            Get
                Return mobjValue
            End Get
            Set(value As Object)
                mobjValue = value
                If value Is Nothing OrElse IsDBNull(value) Then
                    Text = ""
                ElseIf OutputFormat <> "" AndAlso IsNumeric(value) Then
                    Text = Format(CDec(value), OutputFormat)
                Else
                    Text = CStr(value)
                End If
            End Set
        End Property

        Friend Overrides Function fnc表示文字() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Line and Shape keep the empty text of ARControl, so this stub never outputs them;
    ''' ActiveReports draws them.
    ''' </summary>
    Public Class Line
        Inherits ARControl
    End Class

    Public Class Shape
        Inherits ARControl
    End Class
#End Region

#Region " セクション "
    Public MustInherit Class Section
        Public Property Name As String = ""
        Public Property NewPage As NewPage
        Public ReadOnly Property Controls As New List(Of ARControl)
        Public Event Format As EventHandler
        Public Event BeforePrint As EventHandler
        Public Event AfterPrint As EventHandler

        '[機能] イベント発生 (0=Format, 1=BeforePrint, 2=AfterPrint)
        Friend Sub subRaise(ByVal intKind As Integer)
            Select Case intKind
                Case 0 : RaiseEvent Format(Me, EventArgs.Empty)
                Case 1 : RaiseEvent BeforePrint(Me, EventArgs.Empty)
                Case Else : RaiseEvent AfterPrint(Me, EventArgs.Empty)
            End Select
        End Sub

        '[機能] 表示中コントロールの文字を X 桁に並べた行 (Y ごとに1行)
        Friend Function fncLines() As List(Of String)
            Dim dic As New SortedDictionary(Of Integer, String)
            For Each ctl In Controls.OrderBy(Function(c) c.X)
                Dim str As String = ctl.fnc表示文字()
                If Not ctl.Visible OrElse str = "" Then Continue For
                Dim strLine As String = Nothing
                If Not dic.TryGetValue(ctl.Y, strLine) Then strLine = ""
                strLine &= Space(Math.Max(If(strLine = "", 0, 1), ctl.X - fnc桁数(strLine)))
                dic(ctl.Y) = strLine & fnc桁合せ(str, ctl.W, ctl.RightAlign)
            Next
            Return dic.Values.Select(Function(s) s.TrimEnd()).ToList()
        End Function

        Private Shared Function fnc桁数(ByVal str As String) As Integer
            Return str.Sum(Function(c) If(AscW(c) > &H7F AndAlso (AscW(c) < &HFF61 OrElse AscW(c) > &HFF9F), 2, 1))
        End Function

        Private Shared Function fnc桁合せ(ByVal str As String, ByVal intW As Integer, ByVal blnRight As Boolean) As String
            If intW = 0 Then Return str
            Do While fnc桁数(str) > intW
                str = str.Substring(0, str.Length - 1)
            Loop
            Dim strPad As String = Space(intW - fnc桁数(str))
            Return If(blnRight, strPad & str, str & strPad)
        End Function
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
        Public Property DataField As String = ""
        ''' <summary>
        ''' GroupKeepTogether and KeepTogether are only stored here and nothing in this stub reads
        ''' them, so no group or section is kept together on a page as ActiveReports does.
        ''' </summary>
        Public Property GroupKeepTogether As GroupKeepTogether
        Public Property KeepTogether As Boolean
        Public Property RepeatStyle As RepeatStyle
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class ReportFooter
        Inherits Section
    End Class

    Public Class SectionCollection
        Inherits List(Of Section)

        Default Public Overloads ReadOnly Property Item(ByVal strName As String) As Section
            Get
                Return Find(Function(s) s.Name = strName)
            End Get
        End Property
    End Class
#End Region

#Region " レポート "
    Public Class ActiveReport
        Public ReadOnly Property Sections As New SectionCollection
        Public Property DataSource As Object
        Public ReadOnly Property Document As New Global.DataDynamics.ActiveReports.Document.Document
        Public Event DataInitialize As EventHandler

        Private mlstHead As List(Of GroupHeader)
        Private mrowNow As DataRow
        Private mlstLines As List(Of String)
        Private mintPage As Integer                '現在頁 (0=未開始)
        Private mintOpen As Integer                '開いているグループ数
        Private mblnBreak As Boolean               '改頁待ち
        Private mblnBody As Boolean                '頁に本文あり
        Private mdicStart As Dictionary(Of String, Integer)   'グループ → 開始頁
        Private mdicInst As Dictionary(Of String, Integer)    'グループ → 何件目
        Private ReadOnly mdicPages As New Dictionary(Of String, List(Of Integer))   'グループ → 件ごとの頁数 (1回目に数える)

        '###############################################################################################
        ''*　機能 : レイアウト(XML)を型のアセンブリの埋込みリソースから読む
        ''*         要素名=セクション/コントロールの型名、属性=プロパティ
        '###############################################################################################
        Public Sub LoadLayout(ByVal typ As Type, ByVal strName As String)
            ' This stub reads XML whose element names are its own type names and whose attributes
            ' are set as properties by reflection; ActiveReports loads its RPX layout format
            ' instead. An element with no matching type throws, and so does an attribute with no
            ' matching property.
            Dim xmlDoc As New Xml.XmlDocument
            Using st = typ.Assembly.GetManifestResourceStream(strName)
                xmlDoc.Load(st)
            End Using
            Sections.Clear()
            For Each xmlSec As Xml.XmlElement In xmlDoc.DocumentElement.SelectNodes("*")
                Dim sec = CType(fnc生成(xmlSec), Section)
                For Each xmlCtl As Xml.XmlElement In xmlSec.SelectNodes("*")
                    sec.Controls.Add(CType(fnc生成(xmlCtl), ARControl))
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Function fnc生成(ByVal xmlEle As Xml.XmlElement) As Object
            Dim obj = Activator.CreateInstance(GetType(Section).Assembly.GetType("DataDynamics.ActiveReports." & xmlEle.Name, True))
            For Each xmlAtt As Xml.XmlAttribute In xmlEle.Attributes
                Dim prp = obj.GetType().GetProperty(xmlAtt.Name)
                prp.SetValue(obj, If(prp.PropertyType.IsEnum, [Enum].Parse(prp.PropertyType, xmlAtt.Value), Convert.ChangeType(xmlAtt.Value, prp.PropertyType)))
            Next
            Return obj
        End Function

        '###############################################################################################
        ''*　機能 : 実行。1回目で各グループの頁数を数え、2回目で頁を作る
        '###############################################################################################
        Public Sub Run()
            ' In this stub each page is a list of text lines, where ActiveReports renders drawn
            ' pages. A new page starts only where a NewPage setting asks for one, never because a
            ' page is full. The first pass only records each group's page counts, so PageCount
            ' boxes with no running summary can show totals in the second pass.
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            mdicPages.Clear()
            sub走査(True)
            sub走査(False)
        End Sub

        Private Sub sub走査(ByVal blnCount As Boolean)
            Dim dtb = CType(DataSource, DataTable)
            Dim rowPrev As DataRow = Nothing
            mlstHead = Sections.OfType(Of GroupHeader).ToList()
            mintPage = 0
            mintOpen = 0
            mblnBreak = False
            mdicStart = New Dictionary(Of String, Integer) From {{"", 1}}
            mdicInst = New Dictionary(Of String, Integer)
            Document.Pages.Clear()
            mrowNow = If(dtb.Rows.Count > 0, dtb.Rows(0), Nothing)

            sub印字(Sections.OfType(Of ReportHeader).FirstOrDefault())
            For Each row As DataRow In dtb.Rows
                '値の変わった一番外のグループから開き直す
                Dim intChg = mlstHead.Count
                For i = 0 To mlstHead.Count - 1
                    If rowPrev Is Nothing OrElse Not Equals(rowPrev(mlstHead(i).DataField), row(mlstHead(i).DataField)) Then
                        intChg = i
                        Exit For
                    End If
                Next
                If rowPrev IsNot Nothing Then sub閉じる(intChg, blnCount)
                mrowNow = row
                '改頁前のグループは外側のヘッダごと次頁へ
                If mlstHead.Skip(intChg).Any(Function(h) h.NewPage = NewPage.Before) Then mblnBreak = True
                For i = intChg To mlstHead.Count - 1
                    mintOpen = i
                    sub印字(mlstHead(i))
                Next
                mintOpen = mlstHead.Count
                sub印字(Sections.OfType(Of Detail).FirstOrDefault())
                rowPrev = row
            Next
            If rowPrev IsNot Nothing Then sub閉じる(0, blnCount)
            sub印字(Sections.OfType(Of ReportFooter).FirstOrDefault())
            sub頁終り()
            If blnCount Then mdicPages("") = New List(Of Integer) From {mintPage}
        End Sub

        '[機能] グループ intLv 以内を内側から閉じる (フッタ印字、頁数記録)
        Private Sub sub閉じる(ByVal intLv As Integer, ByVal blnCount As Boolean)
            Dim lstFoot = Sections.OfType(Of GroupFooter).Reverse().ToList()
            For i = mlstHead.Count - 1 To intLv Step -1
                mintOpen = i + 1
                If i < lstFoot.Count Then sub印字(lstFoot(i))
                mintOpen = i
                If blnCount Then
                    Dim strG = mlstHead(i).Name
                    If Not mdicPages.ContainsKey(strG) Then mdicPages(strG) = New List(Of Integer)
                    mdicPages(strG).Add(mintPage - mdicStart(strG) + 1)
                End If
            Next
        End Sub

        '[機能] 本文セクション1件の印字 (改頁判定つき)
        Private Sub sub印字(ByVal sec As Section)
            If sec Is Nothing Then Return
            sub連結(sec)
            sec.subRaise(0)
            If Not TypeOf sec Is GroupHeader AndAlso sec.NewPage = NewPage.Before Then mblnBreak = True
            If mintPage = 0 OrElse (mblnBreak AndAlso mblnBody) Then sub新頁()
            mblnBreak = False
            If TypeOf sec Is GroupHeader Then
                Dim intN As Integer
                mdicInst(sec.Name) = If(mdicInst.TryGetValue(sec.Name, intN), intN + 1, 0)
                mdicStart(sec.Name) = mintPage
            End If
            If fnc出力(sec) Then mblnBody = True
            sec.subRaise(2)
            If sec.NewPage = NewPage.After Then mblnBreak = True
        End Sub

        '[機能] 頁を閉じて新しい頁を始める (頁ヘッダ、繰返しグループヘッダ)
        Private Sub sub新頁()
            sub頁終り()
            mintPage += 1
            mlstLines = New List(Of String)
            mblnBody = False
            Dim secPH = Sections.OfType(Of PageHeader).FirstOrDefault()
            If secPH IsNot Nothing Then
                sub連結(secPH)
                secPH.subRaise(0)
                fnc出力(secPH)
                secPH.subRaise(2)
            End If
            '繰返しは Format と BeforePrint のみ (AfterPrint は最初の印字だけ)
            For i = 0 To mintOpen - 1
                If mlstHead(i).RepeatStyle <> RepeatStyle.None Then
                    sub連結(mlstHead(i))
                    mlstHead(i).subRaise(0)
                    fnc出力(mlstHead(i))
                End If
            Next
        End Sub

        Private Sub sub頁終り()
            If mintPage = 0 OrElse mlstLines Is Nothing Then Return
            Dim secPF = Sections.OfType(Of PageFooter).FirstOrDefault()
            If secPF IsNot Nothing Then
                sub連結(secPF)
                secPF.subRaise(0)
                fnc出力(secPF)
                secPF.subRaise(2)
            End If
            Document.Pages.Add(String.Join(vbCrLf, mlstLines))
            mlstLines = Nothing
        End Sub

        '[機能] 頁数集計 → BeforePrint → 行追加。行が出たら True
        Private Function fnc出力(ByVal sec As Section) As Boolean
            For Each txt In sec.Controls.OfType(Of TextBox)().Where(Function(t) t.SummaryType = SummaryType.PageCount)
                Dim strG = txt.SummaryGroup
                Dim intN As Integer
                mdicInst.TryGetValue(strG, intN)
                If txt.SummaryRunning = SummaryRunning.None Then
                    Dim lst As List(Of Integer) = Nothing
                    txt.Value = If(mdicPages.TryGetValue(strG, lst) AndAlso intN < lst.Count, lst(intN), 0)
                ElseIf txt.SummaryRunning = SummaryRunning.Group AndAlso mdicStart.ContainsKey(strG) Then
                    txt.Value = mintPage - mdicStart(strG) + 1
                Else
                    txt.Value = mintPage
                End If
            Next
            sec.subRaise(1)
            Dim lstAdd = sec.fncLines()
            mlstLines.AddRange(lstAdd)
            Return lstAdd.Count > 0
        End Function

        '[機能] DataField の列値をテキストボックスへ
        Private Sub sub連結(ByVal sec As Section)
            If mrowNow Is Nothing Then Return
            For Each txt In sec.Controls.OfType(Of TextBox)()
                If txt.DataField <> "" AndAlso mrowNow.Table.Columns.Contains(txt.DataField) Then txt.Value = mrowNow(txt.DataField)
            Next
        End Sub
    End Class
#End Region

End Namespace
