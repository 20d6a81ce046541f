Imports System.Data.OracleClient

Namespace clsTANTO

    '###############################################################################################
    ''*　機能 : 担当者マスタ (TANTO) の読込
    '###############################################################################################
    Public Class mclsTANTO

        Public mcnnMate As OracleConnection
        Public mintKAISYA As Integer
        Public mlngCD As Long
        Public mstrTANTO_Name As String = ""
        Public mintLevel As Integer
        ''' <summary>
        ''' Read from the PASSWD column as an Integer, so only a numeric password can be held.
        ''' </summary>
        Public mintPassWord As Integer

        ' ==========================================================================================
        ' [機能] mintKAISYA・mlngCD の担当者を読む (名称・レベル・パスワード)  [ret] False=未登録
        ' ==========================================================================================
        Public Function fncTANTO_Check() As Boolean
            Try
                Dim r As DataRow = fncGetRow(mcnnMate, "SELECT * FROM TANTO WHERE KAISYA = :KAISYA AND CD = :CD", ":KAISYA", mintKAISYA, ":CD", mlngCD)
                ' With no match, the name, level and password keep whatever an earlier call left
                ' in them, so read them only after True.
                If r Is Nothing Then Return False
                ' TLEVEL and PASSWD are converted implicitly. A NULL in either throws and the
                ' Catch returns False, possibly after the name has already been overwritten.
                mstrTANTO_Name = r("NM").ToString : mintLevel = r("TLEVEL") : mintPassWord = r("PASSWD")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
