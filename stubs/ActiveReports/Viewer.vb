'###############################################################################################
''*　機能 : DataDynamics.ActiveReports の Document と Viewer の代替（スタンドイン）。
''*         Document は頁ごとのテキスト、Viewer はそれを頁区切りつきで表示するだけ。
'###############################################################################################
Namespace DataDynamics.ActiveReports.Document
    ''' <summary>
    ''' Each page is a plain text string here, and Viewer shows the pages in a read-only text box;
    ''' ActiveReports keeps drawn Page objects and its viewer renders them.
    ''' </summary>
    Public Class Document
        Public ReadOnly Property Printer As New Printer
        ''' <summary>頁ごとの本文 (行は vbCrLf 区切り)</summary>
        Public ReadOnly Property Pages As New List(Of String)
    End Class

    Public Class Printer
        Public Property Landscape As Boolean
    End Class
End Namespace

Namespace DataDynamics.ActiveReports
    Public Class Viewer
        Inherits UserControl

        Private ReadOnly mtxtView As New System.Windows.Forms.TextBox With {
            .Multiline = True, .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both,
            .Dock = DockStyle.Fill, .BackColor = Color.White}
        Private mdoc As Global.DataDynamics.ActiveReports.Document.Document

        Public Sub New()
            '全角=半角2桁の幅になるよう偶数ピクセルで指定
            mtxtView.Font = New Font("ＭＳ ゴシック", 14, GraphicsUnit.Pixel)
            If mtxtView.Font.Name <> "ＭＳ ゴシック" Then mtxtView.Font = New Font("IPAGothic", 14, GraphicsUnit.Pixel)
            Controls.Add(mtxtView)
        End Sub

        '[機能] 文書をセットし、頁区切りを入れて表示
        Public Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Get
                Return mdoc
            End Get
            Set(value As Global.DataDynamics.ActiveReports.Document.Document)
                mdoc = value
                Dim sb As New Text.StringBuilder
                For i = 0 To value.Pages.Count - 1
                    sb.AppendLine(StrDup(50, "-") & String.Format(" {0} / {1} 頁 ", i + 1, value.Pages.Count) & StrDup(50, "-"))
                    sb.AppendLine(value.Pages(i)).AppendLine()
                Next
                mtxtView.Text = sb.ToString()
                mtxtView.Select(0, 0)
            End Set
        End Property
    End Class
End Namespace
