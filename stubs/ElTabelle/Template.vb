'###############################################################################################
''*　スタンドイン : GrapeCity El Tabelle (GrapeCity.Win.ElTabelle) の代用品。本物ではない。
''*　機能 : MultiRowSheet のテンプレート・列挙・イベント引数・見出し
''##############################################################################################
Namespace GrapeCity.Win.ElTabelle

#Region "列挙"
    Public Enum EditType
        Replace
        Normal
        ReadWrite
    End Enum

    Public Enum MKeyAction
        NextCell = 0
        PreviousCell = 1
        [Next] = 2
        Previous = 3
        Up = 4
        Down = 5
        FirstCellInMRow = 16
        LastCellInMRow = 18
    End Enum

    Public Enum MoveStatus
        Home
        Left
        Right
        Up
        Down
        NextCell
        PreviousCell
        Mouse
    End Enum

    Public Enum DirectionMode
        None
        Horizontal
        Vertical
        Both
    End Enum

    Public Enum CellNotifyEvents
        MCheckBoxClick
        MCheckBoxCheckStateChanged
        MReadOnlyTextBoxClick
    End Enum
#End Region

#Region "イベント引数"
    Public Class MCellNotifyEventArgs
        Inherits EventArgs
        Public ReadOnly Property Name As CellNotifyEvents
        Public Sub New(ByVal enmName As CellNotifyEvents)
            Name = enmName
        End Sub
    End Class

    Public Class MEnterEditEventArgs
        Inherits EventArgs
    End Class

    Public Class MRowInsertedEventArgs
        Inherits EventArgs
        Public ReadOnly Property MRow As Integer
        Public Sub New(ByVal intMRow As Integer)
            MRow = intMRow
        End Sub
    End Class

    Public Class MLeaveCellEventArgs
        Inherits EventArgs
        Public ReadOnly Property MoveStatus As MoveStatus
        Public Property Cancel As Boolean
        Public Sub New(ByVal enmStatus As MoveStatus)
            MoveStatus = enmStatus
        End Sub
    End Class
#End Region

#Region "テンプレート"
    ' [機能] テンプレートのセル (Kind: T=文字, N=数値, C=チェックボックス)
    Public Class TemplateCell
        Public Property Key As String
        Public Property Text As String
        Public Property Column As Integer
        Public Property Row As Integer
        Public Property Kind As String
        Public Property CanActivate As Boolean
        Public Property Width As Integer
        Public Property InitValue As String
    End Class

    Public Class Template
        Friend ReadOnly mlstCells As New List(Of TemplateCell)
        Public ReadOnly Property Cells(ByVal intCol As Integer, ByVal intRow As Integer) As TemplateCell
            Get
                Return mlstCells.Find(Function(c) c.Column = intCol AndAlso c.Row = intRow)
            End Get
        End Property
    End Class

    ' [機能] リソースの文字列 "key,caption,col,row,kind,edit(1/0),width,init;..." から作るテンプレート
    <ComponentModel.TypeConverter(GetType(TemplateDataConverter))>
    Public Class TemplateData
        Public ReadOnly Property Template As New Template
        Public Sub New(ByVal strDef As String)
            For Each strCell As String In strDef.Split(";"c)
                If strCell.Trim = "" Then Continue For
                Dim strF() As String = strCell.Trim.Split(","c)
                Template.mlstCells.Add(New TemplateCell With {.Key = strF(0), .Text = strF(1), .Column = CInt(strF(2)), .Row = CInt(strF(3)),
                    .Kind = strF(4), .CanActivate = strF(5) = "1", .Width = CInt(strF(6)), .InitValue = strF(7)})
            Next
        End Sub
    End Class

    Public Class TemplateDataConverter
        Inherits ComponentModel.TypeConverter
        Public Overrides Function CanConvertFrom(ByVal context As ComponentModel.ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function
        Public Overrides Function ConvertFrom(ByVal context As ComponentModel.ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf value Is String Then Return New TemplateData(CStr(value))
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
    End Class
#End Region

#Region "見出し・ショートカット"
    Public Class MShortcuts
        Friend ReadOnly mdicKeys As New Dictionary(Of Keys, Integer())
        Public Sub Add(ByVal enmKey As Keys, ByVal enmActions() As MKeyAction)
            mdicKeys(enmKey) = Array.ConvertAll(enmActions, Function(a) CInt(a))
        End Sub
        Public Sub Add(ByVal enmKey As Keys, ByVal intActions() As Integer)
            mdicKeys(enmKey) = intActions
        End Sub
    End Class

    Public Class MRowFooters
        Public Property MaxMFooters As Integer
    End Class

    Public Class MRowHeader
        Private ReadOnly mobjRow As DataGridViewRow
        Friend Sub New(ByVal objRow As DataGridViewRow)
            mobjRow = objRow
        End Sub
        Public Property Caption As String
            Get
                Return Convert.ToString(mobjRow.HeaderCell.Value)
            End Get
            Set(ByVal value As String)
                mobjRow.HeaderCell.Value = value
            End Set
        End Property
    End Class

    Public Class MRowHeaders
        Private ReadOnly mgrd As DataGridView
        Friend Sub New(ByVal grd As DataGridView)
            mgrd = grd
        End Sub
        Public Property MaxMHeaders As Integer
        Default Public ReadOnly Property Item(ByVal intMRow As Integer, ByVal intRow As Integer, ByVal intCol As Integer) As MRowHeader
            Get
                Return New MRowHeader(mgrd.Rows(intMRow))
            End Get
        End Property
    End Class

    Public Class MColumnHeader
        Private ReadOnly mobjCol As DataGridViewColumn
        Friend Sub New(ByVal objCol As DataGridViewColumn)
            mobjCol = objCol
        End Sub
        Public Property Value As Object
            Get
                Return mobjCol.HeaderText
            End Get
            Set(ByVal value As Object)
                mobjCol.HeaderText = Convert.ToString(value)
            End Set
        End Property
    End Class

    Public Class MColumnHeaders
        Private ReadOnly msht As MultiRowSheet
        Friend Sub New(ByVal sht As MultiRowSheet)
            msht = sht
        End Sub
        Public Property AllowResize As DirectionMode
            Get
                Return If(msht.mgrd.AllowUserToResizeColumns, DirectionMode.Horizontal, DirectionMode.None)
            End Get
            Set(ByVal value As DirectionMode)
                msht.mgrd.AllowUserToResizeColumns = value <> DirectionMode.None
            End Set
        End Property
        ' [機能] テンプレートセル (c, r) の列見出し
        Default Public ReadOnly Property Item(ByVal intCol As Integer, ByVal intRow As Integer) As MColumnHeader
            Get
                Return New MColumnHeader(msht.mgrd.Columns(msht.Template.mlstCells.IndexOf(msht.Template.Cells(intCol, intRow))))
            End Get
        End Property
    End Class

    ' [機能] 1 セルの値 (mrsMEISAI(mrow, key) / ActiveCell)
    Public Class MCell
        Private ReadOnly msht As MultiRowSheet
        Private ReadOnly mintRow, mintCol As Integer
        Friend Sub New(ByVal sht As MultiRowSheet, ByVal intRow As Integer, ByVal intCol As Integer)
            msht = sht : mintRow = intRow : mintCol = intCol
        End Sub
        Public Property Value As Object
            Get
                Return msht.mgrd(mintCol, mintRow).Value
            End Get
            Set(ByVal value As Object)
                msht.subSetValue(mintRow, mintCol, value)
            End Set
        End Property
        Public Property Text As String
            Get
                Return Convert.ToString(Value)
            End Get
            Set(ByVal value As String)
                msht.subSetValue(mintRow, mintCol, value)
            End Set
        End Property
    End Class
#End Region

End Namespace
