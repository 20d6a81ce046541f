' Lays out and fills an ActiveReports slip report: the constructor loads the layout and binds its
' sections and controls, DataInitialize sets up grouping and page counters, and format and print
' events adjust each slip while it renders. Rows nest by KUBN, TENPO, SIIRE_NM, DDATE and DENP,
' and each DENP value starts a new page. GroupHeader1_Format picks the slip title from the KUBN
' code. Detail_Format numbers the rows and forces a page break after every 13th row on a page.
' GroupHeader5_AfterPrint resets the two row counters that Detail_Format shares with it, and
' GroupHeader5_BeforePrint hides the page numbering on one-page slips.
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

''' <summary>
''' The layout lives in an embedded .rpx file, so every section and control field below stays
''' Nothing until InitializeReport has run.
''' </summary>
Public Class rptSK0302SITZ
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' The section fields are WithEvents so the Handles clauses below can bind to them. The
    ''' handlers only attach once InitializeReport assigns the real sections from the loaded layout.
    ''' </summary>
    Private WithEvents ReportHeader As DataDynamics.ActiveReports.ReportHeader = Nothing
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents GroupHeader1 As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents GroupHeader2 As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents GroupHeader3 As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents GroupHeader4 As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents GroupHeader5 As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents GroupFooter5 As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents GroupFooter4 As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents GroupFooter3 As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents GroupFooter2 As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing
    Private WithEvents ReportFooter As DataDynamics.ActiveReports.ReportFooter = Nothing
    ''' <summary>
    ''' Each control field is filled by position in InitializeReport, so its name only holds if the
    ''' control order in the .rpx matches the indexes used there.
    ''' </summary>
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private txtTitle As DataDynamics.ActiveReports.TextBox
    Private txtKUBN As DataDynamics.ActiveReports.TextBox
    Private txtSIIRE_NM As DataDynamics.ActiveReports.TextBox
    Private Label11 As DataDynamics.ActiveReports.Label
    Private Line17 As DataDynamics.ActiveReports.Line
    Private txtKAISYA As DataDynamics.ActiveReports.TextBox
    Private Line8 As DataDynamics.ActiveReports.Line
    Private lblH4 As DataDynamics.ActiveReports.Label
    Private Label2 As DataDynamics.ActiveReports.Label
    Private lblH6 As DataDynamics.ActiveReports.Label
    Private lblH5 As DataDynamics.ActiveReports.Label
    Private Shape4 As DataDynamics.ActiveReports.Shape
    Private Shape3 As DataDynamics.ActiveReports.Shape
    Private Shape7 As DataDynamics.ActiveReports.Shape
    Private Shape6 As DataDynamics.ActiveReports.Shape
    Private Label13 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private Label14 As DataDynamics.ActiveReports.Label
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label9 As DataDynamics.ActiveReports.Label
    Private txtTENPO_NM As DataDynamics.ActiveReports.TextBox
    Private lblH16 As DataDynamics.ActiveReports.Label
    Private txtMEMO As DataDynamics.ActiveReports.TextBox
    Private txtTANTO As DataDynamics.ActiveReports.TextBox
    Private txtDDATE As DataDynamics.ActiveReports.TextBox
    Private lblH17 As DataDynamics.ActiveReports.Label
    Private lblH19 As DataDynamics.ActiveReports.Label
    Private lblH21 As DataDynamics.ActiveReports.Label
    Private lblH22 As DataDynamics.ActiveReports.Label
    Private lblH25 As DataDynamics.ActiveReports.Label
    Private lblH18 As DataDynamics.ActiveReports.Label
    Private Line52 As DataDynamics.ActiveReports.Line
    Private Line53 As DataDynamics.ActiveReports.Line
    Private Line54 As DataDynamics.ActiveReports.Line
    Private Line57 As DataDynamics.ActiveReports.Line
    Private Line58 As DataDynamics.ActiveReports.Line
    Private Line59 As DataDynamics.ActiveReports.Line
    Private Line60 As DataDynamics.ActiveReports.Line
    Private Line61 As DataDynamics.ActiveReports.Line
    Private Line62 As DataDynamics.ActiveReports.Line
    Private Line63 As DataDynamics.ActiveReports.Line
    Private txtTENPO As DataDynamics.ActiveReports.TextBox
    Private txtDENP As DataDynamics.ActiveReports.TextBox
    Private Label As DataDynamics.ActiveReports.Label
    Private Line As DataDynamics.ActiveReports.Line
    Private txtTANTO_NM As DataDynamics.ActiveReports.TextBox
    Private Line2 As DataDynamics.ActiveReports.Line
    Private Line3 As DataDynamics.ActiveReports.Line
    Private Line4 As DataDynamics.ActiveReports.Line
    Private Label10 As DataDynamics.ActiveReports.Label
    Private txtPageTotal As DataDynamics.ActiveReports.TextBox
    Private txtPageNum As DataDynamics.ActiveReports.TextBox
    Private lblHifun As DataDynamics.ActiveReports.Label
    Private Line16 As DataDynamics.ActiveReports.Line
    Private Line20 As DataDynamics.ActiveReports.Line
    Private Line6 As DataDynamics.ActiveReports.Line
    Private Line13 As DataDynamics.ActiveReports.Line
    Private txtKISETU_NM As DataDynamics.ActiveReports.TextBox
    Private txtSIZE_NM As DataDynamics.ActiveReports.TextBox
    Private txtCOLOR_NM As DataDynamics.ActiveReports.TextBox
    Private txtBUMON_NM As DataDynamics.ActiveReports.TextBox
    Private txtHINBAN As DataDynamics.ActiveReports.TextBox
    Private txtLINE As DataDynamics.ActiveReports.TextBox
    Private txtJAN_NM As DataDynamics.ActiveReports.TextBox
    Private txtDKIN As DataDynamics.ActiveReports.TextBox
    Private txtJAN As DataDynamics.ActiveReports.TextBox
    Private txtKOSU As DataDynamics.ActiveReports.TextBox
    Private Line64 As DataDynamics.ActiveReports.Line
    Private Line65 As DataDynamics.ActiveReports.Line
    Private Line66 As DataDynamics.ActiveReports.Line
    Private Line69 As DataDynamics.ActiveReports.Line
    Private Line70 As DataDynamics.ActiveReports.Line
    Private Line71 As DataDynamics.ActiveReports.Line
    Private Line72 As DataDynamics.ActiveReports.Line
    Private Line73 As DataDynamics.ActiveReports.Line
    Private Line74 As DataDynamics.ActiveReports.Line
    Private Line75 As DataDynamics.ActiveReports.Line
    Private Line76 As DataDynamics.ActiveReports.Line
    Private txtDKEI As DataDynamics.ActiveReports.TextBox
    Private txtBIKO As DataDynamics.ActiveReports.TextBox
    Private Line1 As DataDynamics.ActiveReports.Line
    Private Line18 As DataDynamics.ActiveReports.Line
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label12 As DataDynamics.ActiveReports.Label
    Private Line7 As DataDynamics.ActiveReports.Line
    Private Line5 As DataDynamics.ActiveReports.Line
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Label8 As DataDynamics.ActiveReports.Label
    Private txtTKOSU As DataDynamics.ActiveReports.TextBox
    Private Line9 As DataDynamics.ActiveReports.Line
    Private Line10 As DataDynamics.ActiveReports.Line
    Private Line11 As DataDynamics.ActiveReports.Line
    Private Line12 As DataDynamics.ActiveReports.Line
    Private Line14 As DataDynamics.ActiveReports.Line
    Private Line15 As DataDynamics.ActiveReports.Line
    Private txtTDKEI As DataDynamics.ActiveReports.TextBox

    '初期値設定
    Private mintLineCnt As Integer = 0 '行カウント
    ''' <summary>
    ''' mintLineCnt counts rows on the current page and drives the 13-row page break. mintLineGyo
    ''' numbers rows across the whole slip. Both are reset in GroupHeader5_AfterPrint, and
    ''' mintLineCnt is also reset when a break is forced.
    ''' </summary>
    Private mintLineGyo As Integer = 0 '行数


#Region " コンストラクタ "
    Public Sub InitializeReport()
        ' The resource name must match the embedded .rpx, including its namespace prefix.
        ' LoadLayout builds the sections, so all of the lookups below depend on it running first.
        LoadLayout(Me.GetType(), "SK0302.rptSK0302SITZ.rpx")
        ' Sections are fetched by name, and these names must exist in the .rpx exactly as written
        ' for the casts to line up.
        Me.ReportHeader = CType(Me.Sections.Item("ReportHeader"), DataDynamics.ActiveReports.ReportHeader)
        Me.PageHeader = CType(Me.Sections.Item("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GroupHeader1 = CType(Me.Sections.Item("GroupHeader1"), DataDynamics.ActiveReports.GroupHeader)
        Me.GroupHeader2 = CType(Me.Sections.Item("GroupHeader2"), DataDynamics.ActiveReports.GroupHeader)
        Me.GroupHeader3 = CType(Me.Sections.Item("GroupHeader3"), DataDynamics.ActiveReports.GroupHeader)
        Me.GroupHeader4 = CType(Me.Sections.Item("GroupHeader4"), DataDynamics.ActiveReports.GroupHeader)
        Me.GroupHeader5 = CType(Me.Sections.Item("GroupHeader5"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections.Item("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GroupFooter5 = CType(Me.Sections.Item("GroupFooter5"), DataDynamics.ActiveReports.GroupFooter)
        Me.GroupFooter4 = CType(Me.Sections.Item("GroupFooter4"), DataDynamics.ActiveReports.GroupFooter)
        Me.GroupFooter3 = CType(Me.Sections.Item("GroupFooter3"), DataDynamics.ActiveReports.GroupFooter)
        Me.GroupFooter2 = CType(Me.Sections.Item("GroupFooter2"), DataDynamics.ActiveReports.GroupFooter)
        Me.GroupFooter1 = CType(Me.Sections.Item("GroupFooter1"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections.Item("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        Me.ReportFooter = CType(Me.Sections.Item("ReportFooter"), DataDynamics.ActiveReports.ReportFooter)
        ' Controls are fetched by index within their section. Adding or reordering a control in
        ' the layout shifts these positions. For example, inserting a label ahead of txtPage in
        ' PageHeader makes Item(1) that label, and the TextBox cast then fails.
        Me.lblDATE = CType(Me.PageHeader.Controls.Item(0), DataDynamics.ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls.Item(1), DataDynamics.ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.PageHeader.Controls.Item(2), DataDynamics.ActiveReports.TextBox)
        Me.Label5 = CType(Me.PageHeader.Controls.Item(3), DataDynamics.ActiveReports.Label)
        Me.Label6 = CType(Me.PageHeader.Controls.Item(4), DataDynamics.ActiveReports.Label)
        ' GroupHeader1 holds the title box and the KUBN box that GroupHeader1_Format reads. No
        ' controls are bound from GroupHeader2.
        Me.txtTitle = CType(Me.GroupHeader1.Controls.Item(0), DataDynamics.ActiveReports.TextBox)
        Me.txtKUBN = CType(Me.GroupHeader1.Controls.Item(1), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRE_NM = CType(Me.GroupHeader3.Controls.Item(0), DataDynamics.ActiveReports.TextBox)
        Me.Label11 = CType(Me.GroupHeader3.Controls.Item(1), DataDynamics.ActiveReports.Label)
        Me.Line17 = CType(Me.GroupHeader3.Controls.Item(2), DataDynamics.ActiveReports.Line)
        Me.txtKAISYA = CType(Me.GroupHeader3.Controls.Item(3), DataDynamics.ActiveReports.TextBox)
        ' GroupHeader4 contributes only a line to the code. Its grouping on DDATE is set in
        ' DataInitialize.
        Me.Line8 = CType(Me.GroupHeader4.Controls.Item(0), DataDynamics.ActiveReports.Line)
        ' GroupHeader5 is the per-slip header, indexes 0 to 49. It includes txtMEMO, which
        ' Detail_Format copies into the first row's remark, and the page counters toggled in
        ' GroupHeader5_BeforePrint.
        Me.lblH4 = CType(Me.GroupHeader5.Controls.Item(0), DataDynamics.ActiveReports.Label)
        Me.Label2 = CType(Me.GroupHeader5.Controls.Item(1), DataDynamics.ActiveReports.Label)
        Me.lblH6 = CType(Me.GroupHeader5.Controls.Item(2), DataDynamics.ActiveReports.Label)
        Me.lblH5 = CType(Me.GroupHeader5.Controls.Item(3), DataDynamics.ActiveReports.Label)
        Me.Shape4 = CType(Me.GroupHeader5.Controls.Item(4), DataDynamics.ActiveReports.Shape)
        Me.Shape3 = CType(Me.GroupHeader5.Controls.Item(5), DataDynamics.ActiveReports.Shape)
        Me.Shape7 = CType(Me.GroupHeader5.Controls.Item(6), DataDynamics.ActiveReports.Shape)
        Me.Shape6 = CType(Me.GroupHeader5.Controls.Item(7), DataDynamics.ActiveReports.Shape)
        Me.Label13 = CType(Me.GroupHeader5.Controls.Item(8), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.GroupHeader5.Controls.Item(9), DataDynamics.ActiveReports.Label)
        Me.Label14 = CType(Me.GroupHeader5.Controls.Item(10), DataDynamics.ActiveReports.Label)
        Me.Label1 = CType(Me.GroupHeader5.Controls.Item(11), DataDynamics.ActiveReports.Label)
        Me.Label9 = CType(Me.GroupHeader5.Controls.Item(12), DataDynamics.ActiveReports.Label)
        Me.txtTENPO_NM = CType(Me.GroupHeader5.Controls.Item(13), DataDynamics.ActiveReports.TextBox)
        Me.lblH16 = CType(Me.GroupHeader5.Controls.Item(14), DataDynamics.ActiveReports.Label)
        Me.txtMEMO = CType(Me.GroupHeader5.Controls.Item(15), DataDynamics.ActiveReports.TextBox)
        Me.txtTANTO = CType(Me.GroupHeader5.Controls.Item(16), DataDynamics.ActiveReports.TextBox)
        Me.txtDDATE = CType(Me.GroupHeader5.Controls.Item(17), DataDynamics.ActiveReports.TextBox)
        Me.lblH17 = CType(Me.GroupHeader5.Controls.Item(18), DataDynamics.ActiveReports.Label)
        Me.lblH19 = CType(Me.GroupHeader5.Controls.Item(19), DataDynamics.ActiveReports.Label)
        Me.lblH21 = CType(Me.GroupHeader5.Controls.Item(20), DataDynamics.ActiveReports.Label)
        Me.lblH22 = CType(Me.GroupHeader5.Controls.Item(21), DataDynamics.ActiveReports.Label)
        Me.lblH25 = CType(Me.GroupHeader5.Controls.Item(22), DataDynamics.ActiveReports.Label)
        Me.lblH18 = CType(Me.GroupHeader5.Controls.Item(23), DataDynamics.ActiveReports.Label)
        Me.Line52 = CType(Me.GroupHeader5.Controls.Item(24), DataDynamics.ActiveReports.Line)
        Me.Line53 = CType(Me.GroupHeader5.Controls.Item(25), DataDynamics.ActiveReports.Line)
        Me.Line54 = CType(Me.GroupHeader5.Controls.Item(26), DataDynamics.ActiveReports.Line)
        Me.Line57 = CType(Me.GroupHeader5.Controls.Item(27), DataDynamics.ActiveReports.Line)
        Me.Line58 = CType(Me.GroupHeader5.Controls.Item(28), DataDynamics.ActiveReports.Line)
        Me.Line59 = CType(Me.GroupHeader5.Controls.Item(29), DataDynamics.ActiveReports.Line)
        Me.Line60 = CType(Me.GroupHeader5.Controls.Item(30), DataDynamics.ActiveReports.Line)
        Me.Line61 = CType(Me.GroupHeader5.Controls.Item(31), DataDynamics.ActiveReports.Line)
        Me.Line62 = CType(Me.GroupHeader5.Controls.Item(32), DataDynamics.ActiveReports.Line)
        Me.Line63 = CType(Me.GroupHeader5.Controls.Item(33), DataDynamics.ActiveReports.Line)
        Me.txtTENPO = CType(Me.GroupHeader5.Controls.Item(34), DataDynamics.ActiveReports.TextBox)
        Me.txtDENP = CType(Me.GroupHeader5.Controls.Item(35), DataDynamics.ActiveReports.TextBox)
        Me.Label = CType(Me.GroupHeader5.Controls.Item(36), DataDynamics.ActiveReports.Label)
        Me.Line = CType(Me.GroupHeader5.Controls.Item(37), DataDynamics.ActiveReports.Line)
        Me.txtTANTO_NM = CType(Me.GroupHeader5.Controls.Item(38), DataDynamics.ActiveReports.TextBox)
        Me.Line2 = CType(Me.GroupHeader5.Controls.Item(39), DataDynamics.ActiveReports.Line)
        Me.Line3 = CType(Me.GroupHeader5.Controls.Item(40), DataDynamics.ActiveReports.Line)
        Me.Line4 = CType(Me.GroupHeader5.Controls.Item(41), DataDynamics.ActiveReports.Line)
        Me.Label10 = CType(Me.GroupHeader5.Controls.Item(42), DataDynamics.ActiveReports.Label)
        ' Indexes 43 to 45 are the page total, the page number and the separator label that
        ' GroupHeader5_BeforePrint shows or hides together.
        Me.txtPageTotal = CType(Me.GroupHeader5.Controls.Item(43), DataDynamics.ActiveReports.TextBox)
        Me.txtPageNum = CType(Me.GroupHeader5.Controls.Item(44), DataDynamics.ActiveReports.TextBox)
        Me.lblHifun = CType(Me.GroupHeader5.Controls.Item(45), DataDynamics.ActiveReports.Label)
        Me.Line16 = CType(Me.GroupHeader5.Controls.Item(46), DataDynamics.ActiveReports.Line)
        Me.Line20 = CType(Me.GroupHeader5.Controls.Item(47), DataDynamics.ActiveReports.Line)
        Me.Line6 = CType(Me.GroupHeader5.Controls.Item(48), DataDynamics.ActiveReports.Line)
        Me.Line13 = CType(Me.GroupHeader5.Controls.Item(49), DataDynamics.ActiveReports.Line)
        ' The Detail row holds indexes 0 to 27. Detail_Format writes txtLINE (index 5) and txtBIKO
        ' (index 22).
        Me.txtKISETU_NM = CType(Me.Detail.Controls.Item(0), DataDynamics.ActiveReports.TextBox)
        Me.txtSIZE_NM = CType(Me.Detail.Controls.Item(1), DataDynamics.ActiveReports.TextBox)
        Me.txtCOLOR_NM = CType(Me.Detail.Controls.Item(2), DataDynamics.ActiveReports.TextBox)
        Me.txtBUMON_NM = CType(Me.Detail.Controls.Item(3), DataDynamics.ActiveReports.TextBox)
        Me.txtHINBAN = CType(Me.Detail.Controls.Item(4), DataDynamics.ActiveReports.TextBox)
        Me.txtLINE = CType(Me.Detail.Controls.Item(5), DataDynamics.ActiveReports.TextBox)
        Me.txtJAN_NM = CType(Me.Detail.Controls.Item(6), DataDynamics.ActiveReports.TextBox)
        Me.txtDKIN = CType(Me.Detail.Controls.Item(7), DataDynamics.ActiveReports.TextBox)
        Me.txtJAN = CType(Me.Detail.Controls.Item(8), DataDynamics.ActiveReports.TextBox)
        Me.txtKOSU = CType(Me.Detail.Controls.Item(9), DataDynamics.ActiveReports.TextBox)
        Me.Line64 = CType(Me.Detail.Controls.Item(10), DataDynamics.ActiveReports.Line)
        Me.Line65 = CType(Me.Detail.Controls.Item(11), DataDynamics.ActiveReports.Line)
        Me.Line66 = CType(Me.Detail.Controls.Item(12), DataDynamics.ActiveReports.Line)
        Me.Line69 = CType(Me.Detail.Controls.Item(13), DataDynamics.ActiveReports.Line)
        Me.Line70 = CType(Me.Detail.Controls.Item(14), DataDynamics.ActiveReports.Line)
        Me.Line71 = CType(Me.Detail.Controls.Item(15), DataDynamics.ActiveReports.Line)
        Me.Line72 = CType(Me.Detail.Controls.Item(16), DataDynamics.ActiveReports.Line)
        Me.Line73 = CType(Me.Detail.Controls.Item(17), DataDynamics.ActiveReports.Line)
        Me.Line74 = CType(Me.Detail.Controls.Item(18), DataDynamics.ActiveReports.Line)
        Me.Line75 = CType(Me.Detail.Controls.Item(19), DataDynamics.ActiveReports.Line)
        Me.Line76 = CType(Me.Detail.Controls.Item(20), DataDynamics.ActiveReports.Line)
        Me.txtDKEI = CType(Me.Detail.Controls.Item(21), DataDynamics.ActiveReports.TextBox)
        Me.txtBIKO = CType(Me.Detail.Controls.Item(22), DataDynamics.ActiveReports.TextBox)
        Me.Line1 = CType(Me.Detail.Controls.Item(23), DataDynamics.ActiveReports.Line)
        Me.Line18 = CType(Me.Detail.Controls.Item(24), DataDynamics.ActiveReports.Line)
        Me.Label3 = CType(Me.Detail.Controls.Item(25), DataDynamics.ActiveReports.Label)
        Me.Label12 = CType(Me.Detail.Controls.Item(26), DataDynamics.ActiveReports.Label)
        Me.Line7 = CType(Me.Detail.Controls.Item(27), DataDynamics.ActiveReports.Line)
        ' The slip footer holds the total boxes txtTKOSU and txtTDKEI. No code in this class sets
        ' them, so their values come from how they are defined in the layout.
        Me.Line5 = CType(Me.GroupFooter5.Controls.Item(0), DataDynamics.ActiveReports.Line)
        Me.Label7 = CType(Me.GroupFooter5.Controls.Item(1), DataDynamics.ActiveReports.Label)
        Me.Label8 = CType(Me.GroupFooter5.Controls.Item(2), DataDynamics.ActiveReports.Label)
        Me.txtTKOSU = CType(Me.GroupFooter5.Controls.Item(3), DataDynamics.ActiveReports.TextBox)
        Me.Line9 = CType(Me.GroupFooter5.Controls.Item(4), DataDynamics.ActiveReports.Line)
        Me.Line10 = CType(Me.GroupFooter5.Controls.Item(5), DataDynamics.ActiveReports.Line)
        Me.Line11 = CType(Me.GroupFooter5.Controls.Item(6), DataDynamics.ActiveReports.Line)
        Me.Line12 = CType(Me.GroupFooter5.Controls.Item(7), DataDynamics.ActiveReports.Line)
        Me.Line14 = CType(Me.GroupFooter5.Controls.Item(8), DataDynamics.ActiveReports.Line)
        Me.Line15 = CType(Me.GroupFooter5.Controls.Item(9), DataDynamics.ActiveReports.Line)
        Me.txtTDKEI = CType(Me.GroupFooter5.Controls.Item(10), DataDynamics.ActiveReports.TextBox)
    End Sub

    Public Sub New()
        MyBase.New()
        ' The layout must load inside the constructor so the WithEvents fields exist before the
        ' report raises any event.
        InitializeReport()
    End Sub
#End Region

    ''' <summary>
    ''' Runs once before any data row is read, so these group settings replace whatever the .rpx
    ''' defines for the same properties.
    ''' </summary>
    Private Sub rptSK0302_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        With Me.GroupHeader1
            ' The five headers nest in order: KUBN, then TENPO, SIIRE_NM, DDATE and DENP. A group
            ' breaks whenever its field value changes, so the data source must be sorted by these
            ' keys in this order, or the same slip splits into several groups.
            .DataField = "KUBN"
            ' FirstDetail keeps each group header on the same page as its first detail row instead
            ' of leaving it alone at a page bottom.
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
            .KeepTogether = True
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.All
        End With

        With Me.GroupHeader2
            .DataField = "TENPO"
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
            .KeepTogether = True
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.All
        End With

        With Me.GroupHeader3
            .DataField = "SIIRE_NM"
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
            .KeepTogether = True
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.All
        End With

        With Me.GroupHeader4
            .DataField = "DDATE"
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
            .KeepTogether = True
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            ' DDATE and DENP headers repeat on every page of their group, so a slip that runs onto
            ' a second page reprints its header there.
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPageIncludeNoDetail
        End With

        With Me.GroupHeader5
            .DataField = "DENP"
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
            .KeepTogether = False
            ' Starting each DENP group on a fresh page is what lets the per-slip page count and
            ' the 13-row counter line up with physical pages.
            .NewPage = DataDynamics.ActiveReports.NewPage.Before
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPageIncludeNoDetail
        End With

        With Me.txtPageNum
            ' With Running set to Group, this counts pages within the current DENP group. A slip
            ' over three pages shows 1, 2 and 3 on its pages.
            .SummaryGroup = "GroupHeader5"
            .SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.Group
            .SummaryType = DataDynamics.ActiveReports.SummaryType.PageCount
        End With

        With Me.txtPageTotal
            ' With no running total, this shows the slip's full page count on every page, for
            ' example 3 on each page of a three-page slip. GroupHeader5_BeforePrint reads this
            ' value.
            .SummaryGroup = "GroupHeader5"
            .SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.None
            .SummaryType = DataDynamics.ActiveReports.SummaryType.PageCount
        End With

        ' Now is read once here, so every page of the run shows the same print time. The
        ' non-pattern characters in the format string are copied through as literal text.
        Me.lblDATE.Text = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")
        ' Starts the remark box empty. Detail_Format then decides row by row whether it carries
        ' the memo.
        Me.txtBIKO.Text = ""

        ' The company name is read from the modSK0302 module variable at initialization, so it has
        ' to be set before the report runs.
        Me.txtKAISYA.Text = modSK0302.gstr会社名
    End Sub

    ''' <summary>
    ''' This runs on the Format event, so the title is set before the header is laid out. Each
    ''' KUBN code picks its own slip title, and any code other than 1–4, 11 or 12 prints the
    ''' unknown-type title.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        '区分
        Select Case fncCheck_CInt(Me.txtKUBN.Text)
            ' The title is chosen from the integer returned by fncCheck_CInt for the KUBN text
            ' box, compared against the fixed codes below.
            Case 1 '仕入
                Me.txtTitle.Text = "仕 入 伝 票"
            Case 2 '返品
                Me.txtTitle.Text = "返 品 伝 票"
            Case 3 '値引
                Me.txtTitle.Text = "値 引 伝 票"
            Case 4 '売価変更
                Me.txtTitle.Text = "売価変更 伝 票"
            Case 11 '現金仕入
                Me.txtTitle.Text = "現金仕入 伝 票"
            Case 12 '現金返品
                Me.txtTitle.Text = "現金返品 伝 票"
            Case Else
                Me.txtTitle.Text = "区分不明 伝 票"
        End Select
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        '行数もカウント
        mintLineCnt += 1
        mintLineGyo += 1
        ' The row number printed in the line column is the running count within the slip. For
        ' example, the 14th row of a slip prints 14 even though it is the first row on its page.
        Me.txtLINE.Value = mintLineGyo

        ' Rows with a count of 1 to 12 flow on. The 13th row sets NewPage.After, so the page
        ' breaks after that row, and the counter returns to 0. The next row counts as 1 on the new
        ' page, which caps each page at 13 detail rows.
        If mintLineCnt < 13 Then
            Me.Detail.NewPage = DataDynamics.ActiveReports.NewPage.None
        Else
            Me.Detail.NewPage = DataDynamics.ActiveReports.NewPage.After
            mintLineCnt = 0
        End If

        ' The slip memo from the header appears only in the remark of the slip's first row. Every
        ' later row clears it, because the same text box is reused for every row.
        If mintLineGyo = 1 Then
            Me.txtBIKO.Text = Me.txtMEMO.Text
        Else
            Me.txtBIKO.Text = ""
        End If
    End Sub

    Private Sub GroupHeader5_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader5.AfterPrint
        ' Clearing both counters after the slip header prints makes the next slip's rows start
        ' again at 1. The row-per-page count also starts fresh, matching the page break that
        ' NewPage.Before forces for each slip.
        mintLineCnt = 0
        mintLineGyo = 0
    End Sub

    ''' <summary>
    ''' A slip that fits on one page (total under 2) hides the page number, its separator label and
    ''' the page total. Slips on several pages show them.
    ''' </summary>
    Private Sub GroupHeader5_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader5.BeforePrint
        ' The page total text is produced by the PageCount summary set up in DataInitialize. It
        ' must convert to an integer here, and a total of 0 or 1 is treated as a single-page slip.
        If CType(Me.txtPageTotal.Text, Integer) < 2 Then
            Me.txtPageTotal.Visible = False
            Me.txtPageNum.Visible = False
            Me.lblHifun.Visible = False
        Else
            Me.txtPageTotal.Visible = True
            Me.txtPageNum.Visible = True
            Me.lblHifun.Visible = True
        End If
    End Sub

    Private Sub GroupFooter5_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter5.BeforePrint

    End Sub
End Class
