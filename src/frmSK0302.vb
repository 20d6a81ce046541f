' Declares the designer-held part of a Windows Forms screen. It holds a multi-row sheet, a date
' text box with its label, a relative path to an XML user-settings file, and Boolean flags and a
' Decimal as form-wide state; Dispose frees the component container before the base form.
Option Strict On
Option Explicit On

Imports GrapeCity.Win.ElTabelle
Imports GrapeCity.Win.ElTabelle.Design
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data.OracleClient

Imports clsCommDB
Imports clsSYOHN
Imports clsTENPO
Imports clsTANTO
Imports clsSIIRE
Imports clsBUMON
Imports clsSITZ
Imports clsTAXMF
Imports clsSYSTM
Imports clsSNAME
Imports clsKIKAK
Imports frmMASTER_GET
Imports cls共通処理



<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose, not from the finalizer, and only
        ' when it was created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mrsMEISAI As GrapeCity.Win.ElTabelle.MultiRowSheet
    Friend WithEvents txtDDate As NnsTextBox.NnsTextBox
    Friend WithEvents lblDDate As Label

    ''' <summary>C_FILE_MyXML:ユーザー設定（XMLファイル）のファイル名</summary>
    Private Const C_FILE_MyXML As String = "\INI\SK0302_単品仕入入力.xml"
    ''' <summary>mblnChk_Cancel:キャンセルチェック</summary>
    Private mblnChk_Cancel As Boolean
    ''' <summary>mblnERR_On:エラー、警告ONの場合、ログ出力する</summary>
    Private mblnERR_On As Boolean
    ''' <summary>mblnFlgUpKey:上変更フラグ</summary>
    Private mblnFlgUpKey As Boolean
    ''' <summary>mXml画面定義:XMLファイル</summary>
    Private mXml画面定義 As XmlData


    ''' <summary>
    ''' Neither field is set here, so each starts as False or 0.
    ''' </summary>
    Private mblnFlgMrsNG As Boolean
    Private mdecOldTax As Decimal

End Class
