Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Data.OracleClient

''' <summary>
''' 共通DBクラス：共通設定ファイルの読込／書戻し、DB接続、伝票番号の採番
''' </summary>
Public Class clsCommDB

#Region " 定数・変数定義 "
    ''' <summary>C_FILE_初期設定:共通設定（XMLファイル）のファイル名</summary>
    Public Const C_FILE_初期設定 As String = "\INI\SKCOMMON.xml"

    ''' <summary>共通設定（XMLファイル）用構造体</summary>
    Public Structure 初期設定Data
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml端末 As String
        Public Xml担当者 As String
        Public Xml担当Level As String
        Public Xml処理店舗 As String
        Public Xml合計検証 As String
        Public Xml下代表示 As String
        Public Xml伝票変更Pass As String
        Public Xml伝票削除Pass As String
        Public XmlPassWord As String
        Public Xml実行chk As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlConnect As String
    End Structure

    ''' <summary>
    ''' Filled from the XML file by the constructor. Callers may change its fields, and psb共通終了
    ''' writes the whole structure back, not only the changed fields.
    ''' </summary>
    Public Xml初期設定 As 初期設定Data
    ''' <summary>
    ''' Created here but opened only by pfcConnect. pfcGetSirtzSEQ_999 needs it to be open.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Holds the number drawn by the last successful pfcGetSirtzSEQ_999. A failed call leaves the
    ''' previous value in place.
    ''' </summary>
    Public mintSirtzSEQ_999 As Integer
    Private mstrFILE_NAME As String
#End Region

    Public Sub New()
        '###############################################################################################
        ''*　機能 : 共通設定の読込（プログラムの置き場所の INI フォルダ）
        ''##############################################################################################
        mstrFILE_NAME = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & C_FILE_初期設定
        ' Encoding.Default is the system ANSI code page, so the file is read and written in that
        ' encoding. A missing file throws here, out of the constructor.
        Dim sr As New StreamReader(mstrFILE_NAME, Encoding.Default)
        Try
            Xml初期設定 = CType(New XmlSerializer(GetType(初期設定Data)).Deserialize(sr), 初期設定Data)
        Finally
            sr.Close()
        End Try
    End Sub

    ''' <summary>DB接続（接続文字列は共通設定から）</summary>
    Public Function pfcConnect() As Boolean
        Try
            ' Any failure returns False and the exception is discarded. This includes a bad
            ' connection string or calling Open on a connection that is already open.
            mcnnMate.ConnectionString = Xml初期設定.XmlConnect
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>終了処理：担当者等を共通設定ファイルへ書き戻す</summary>
    Public Sub psb共通終了()
        ' Passing False overwrites the file instead of appending. The same encoding as the
        ' constructor is used, so the next start reads it back the same way.
        Dim writer As New StreamWriter(mstrFILE_NAME, False, Encoding.Default)
        Try
            Call New XmlSerializer(GetType(初期設定Data)).Serialize(writer, Xml初期設定)
        Finally
            writer.Close()
        End Try
    End Sub

    ''' <summary>仕入伝票番号の採番（シーケンス）：mintSirtzSEQ_999 に次の番号</summary>
    Public Function pfcGetSirtzSEQ_999() As Boolean
        Try
            ' Draws the next value of an Oracle sequence on mcnnMate. If pfcConnect has not
            ' succeeded, or the value does not fit in Integer, the exception becomes False and
            ' mintSirtzSEQ_999 is unchanged.
            Dim cmd As New OracleCommand("SELECT SITZ_DENP_SEQ.NEXTVAL FROM DUAL", mcnnMate)
            mintSirtzSEQ_999 = CInt(cmd.ExecuteScalar())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
