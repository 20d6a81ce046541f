Imports System.Data.OracleClient

Namespace clsSIIRE

    '###############################################################################################
    ''*　機能 : 仕入先 (ブランド) マスタ (SIIRE) の読込
    '###############################################################################################
    Public Class mclsSIIRE

        Public Structure Data
            Public mintKAISYA, mintCD As Integer
            Public mstrNM As String
            Public mintSOUGAKU, mintTAXKUBN, mintTAXCOMP, mintHAKUBN, mintHAHOU As Integer
        End Structure

        Public mcnnMate As OracleConnection
        ''' <summary>
        ''' Only element 0 is used. Its company and code select the row, and its other fields
        ''' receive the values.
        ''' </summary>
        Public mudtSIIRE() As Data

        ' ==========================================================================================
        ' [機能] mudtSIIRE(0) の会社・コードの仕入先を mudtSIIRE(0) に読む  [ret] False=未登録
        ' ==========================================================================================
        Public Function fnc仕入先_get() As Boolean
            ' Connection errors and failed conversions are caught and returned as False, the same
            ' result as a supplier that is not found.
            Try
                With mudtSIIRE(0)
                    Dim r As DataRow = fncGetRow(mcnnMate, "SELECT * FROM SIIRE WHERE KAISYA = :KAISYA AND CD = :CD", ":KAISYA", .mintKAISYA, ":CD", .mintCD)
                    If r Is Nothing Then Return False
                    ' Integer fields are converted implicitly from the DataRow values, so a DBNull
                    ' in any of them throws and ends in False.
                    .mstrNM = r("NM").ToString : .mintSOUGAKU = r("SOUGAKU") : .mintTAXKUBN = r("TAXKUBN")
                    .mintTAXCOMP = r("TAXCOMP") : .mintHAKUBN = r("HAKUBN") : .mintHAHOU = r("HAHOU")
                End With
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
