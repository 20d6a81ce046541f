Imports System.Data.OracleClient

Namespace clsSYOHN

    '###############################################################################################
    ''*　機能 : 商品マスタ (SYOHN) の読込
    '###############################################################################################
    Public Class mclsSYOHN

        ''' <summary>
        ''' One product record. fnc商品_get uses its mintKAISYA, mintTENPO and mlngCD as the key and
        ''' overwrites the other fields from the SYOHN row with that key.
        ''' </summary>
        Public Structure Data
            Public mintKAISYA, mintTENPO, mintSIIRE, mintITAK, mintBUMON, mintCOLONO, mintSIZENO, mintKISETU, mintSIRTAX As Integer
            Public mlngCD As Long
            Public mstrCOLOR, mstrSSIZE, mstrNM, mstrHINBAN As String
            Public mdecUKIN, mdecUKINS As Decimal
            Public mintGENKA, mintSETKUB, mintMAKER As Integer
        End Structure

        Public mcnnMate As OracleConnection
        ''' <summary>
        ''' fnc商品_get works only on element 0. The caller must size the array and set the key fields
        ''' of element 0 before calling. If the array is unset, the exception is raised inside the
        ''' Try and comes back as False.
        ''' </summary>
        Public mudtSYOHN() As Data
        Public mintKaisya As Integer
        Public mintTenpo As Integer
        Public mlngCd As Long
        Public mstrSyohn_Name As String = ""

        ' ==========================================================================================
        ' [機能] mudtSYOHN(0) の会社・店舗・コードの商品を mudtSYOHN(0) に読む  [ret] False=未登録
        ' ==========================================================================================
        Public Function fnc商品_get() As Boolean
            Try
                With mudtSYOHN(0)
                    Dim r As DataRow = fncGetRow(mcnnMate, "SELECT * FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD", _
                                                 ":KAISYA", .mintKAISYA, ":TENPO", .mintTENPO, ":CD", .mlngCD)
                    ' When no row comes back, the product counts as unregistered and element 0
                    ' keeps its earlier contents.
                    If r Is Nothing Then Return False
                    ' Numeric columns go through implicit conversion, so a NULL in any of them
                    ' throws and the Catch returns False. Fields assigned before that point keep
                    ' their new values. Text columns use ToString, which turns a NULL into an
                    ' empty string.
                    .mintSIIRE = r("SIIRE") : .mintITAK = r("ITAK") : .mintBUMON = r("BUMON")
                    .mintCOLONO = r("COLONO") : .mstrCOLOR = r("COLOR").ToString : .mintSIZENO = r("SIZENO") : .mstrSSIZE = r("SSIZE").ToString
                    .mstrNM = r("NM").ToString : .mintKISETU = r("KISETU") : .mintSIRTAX = r("SIRTAX") : .mdecUKIN = r("UKIN") : .mdecUKINS = r("UKINS")
                    .mintGENKA = r("GENKA") : .mintSETKUB = r("SETKUB") : .mintMAKER = r("MAKER") : .mstrHINBAN = r("HINBAN").ToString
                End With
                Return True
            Catch ex As Exception
                ' Database and conversion errors give the same False as a missing product, so
                ' False alone does not prove the code is unregistered.
                Return False
            End Try
        End Function

        ' ==========================================================================================
        ' [機能] mintKaisya・mintTenpo・mlngCd の商品があるか (あれば mstrSyohn_Name に名称)
        ' ==========================================================================================
        Public Function fncSyohn_Check() As Boolean
            Try
                Dim r As DataRow = fncGetRow(mcnnMate, "SELECT NM FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD", _
                                             ":KAISYA", mintKaisya, ":TENPO", mintTenpo, ":CD", mlngCd)
                ' The name is cleared when no row matches. After an exception this line is not
                ' reached and the earlier name stays.
                mstrSyohn_Name = If(r Is Nothing, "", r("NM").ToString)
                Return r IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
