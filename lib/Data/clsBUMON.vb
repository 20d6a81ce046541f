Imports System.Data.OracleClient

Namespace clsBUMON

    '###############################################################################################
    ''*　機能 : 部門マスタ (BUMON) の読込
    '###############################################################################################
    Public Class mclsBUMON

        Public Structure Data
            Public mintKAISYA, mintCD As Integer
            Public mstrNM As String
            Public mintSIZEKUBN, mintSIRTAX As Integer
        End Structure

        Public mcnnMate As OracleConnection
        ''' <summary>
        ''' Only element 0 is used. Its company and code are the lookup key and its other fields
        ''' receive the row, so the caller must create the array first.
        ''' </summary>
        Public mudtBUMON() As Data

        ' ==========================================================================================
        ' [機能] mudtBUMON(0) の会社・コードの部門を mudtBUMON(0) に読む  [ret] False=未登録
        ' ==========================================================================================
        Public Function fnc部門_get() As Boolean
            ' Any exception, such as a closed connection or a DBNull failing Integer conversion,
            ' gives False just like a missing row.
            Try
                With mudtBUMON(0)
                    Dim r As DataRow = fncGetRow(mcnnMate, "SELECT * FROM BUMON WHERE KAISYA = :KAISYA AND CD = :CD", ":KAISYA", .mintKAISYA, ":CD", .mintCD)
                    If r Is Nothing Then Return False
                    ' Fields are assigned only when the row exists. On a missing row, element 0
                    ' keeps its earlier name and flags.
                    .mstrNM = r("NM").ToString : .mintSIZEKUBN = r("SIZEKUBN") : .mintSIRTAX = r("SIRTAX")
                End With
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
