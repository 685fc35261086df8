''' <summary>
''' Tests Rakuten convenience-pickup files, where the first header decides between
''' RAKUTEN_CONVENIENCE and RAKUTEN_CONVENIENCE_PAY whatever kind is asked for. Pickup rows are
''' expected to take store codes and names from the 受取店舗 text, and home-delivery rows keep their
''' cash-on-delivery values. A file without a 配送方法 column must fail and leave no output.
''' </summary>
<TestFixture>
Public Class ConvenienceTests

    ''' <summary>
    ''' Columns after the order-number header; the PAY layout appends 置き配フラグ and 置き配場所.
    ''' </summary>
    Private Const Columns As String = "決済方法,配送方法,受取店舗,発送予定日,送付先郵便番号,送付先住所,送付先名,送付先電話番号,代引金額"

    <Test>
    Public Sub PickupRowsTakeTheStoreFromThePickupText()
        ' ローソン 神田店(0001-234567) splits into コンビニコード 0001, 店舗コード 234567 and the names ローソン and 神田店,
        ' the bracket becomes 記事1 and the store leaves the address. Row two's ABC is expected as
        ' 0003. Pickup rows show 代引金額 0 despite 1500, with flag 2 for コンビニ and 4 for 郵便局.
        Dim c = Conv.Run("RAKUTEN_CONVENIENCE_PAY", "コンビニ受取受注番号," & Columns & vbLf &
            "123456-20260304-0000012345,代金引換,コンビニ受取（ローソン）,ローソン 神田店(0001-234567),2026-03-01,100-0001,東京都千代田区神田1-2 ローソン 神田店,山田 太郎,03-1234-5678,1500" & vbLf &
            "123456-20260304-1234567890,代金引換,コンビニ受取,ファミリーマート 梅田店(ABC-123456),2026-03-01,530-0001,大阪府大阪市北区梅田1-1 ファミリーマート 梅田店,佐藤 花子,06-1234-5678,1500" & vbLf &
            "123456-20260304-0000012347,クレジット,郵便局受取,日本郵便 神田郵便局(1001-012345),2026-03-01,100-0002,東京都千代田区神田2-2 日本郵便 神田郵便局,鈴木 一郎,03-1111-2222,2000" & vbLf &
            "123456-20260304-0000012348,代金引換,宅配便,,2026-03-01,100-0003,東京都千代田区3-3,高橋 次郎,03-3333-4444,3000" & vbLf &
            "123456-20260304-0000012349,クレジット,宅配便,,2026-03-01,100-0003,東京都千代田区3-3,高橋 次郎,03-3333-4444,0" & vbLf)
        Assert.AreEqual("RAKUTEN_CONVENIENCE", c.Kind)
        Dim heads As String() = {"お客様指定配送種類", "お届け先住所123", "代引金額", "コンビニ等受取判別フラグ", "通販業者コード", "コンビニコード", "コンビニ名", "店舗コード", "店舗名", "記事1", "認証番号"}
        Dim expected As String()() = {
            New String() {"コンビニ", "東京都千代田区神田1-2", "0", "2", "510001", "0001", "ローソン", "234567", "神田店", "(0001-234567)", "0008241"},
            New String() {"コンビニ", "大阪府大阪市北区梅田1-1", "0", "2", "510001", "0003", "ファミリーマート", "123456", "梅田店", "(0003-123456)", "3060426"},
            New String() {"郵便局", "東京都千代田区神田2-2", "0", "4", "510001", "1001", "日本郵便", "012345", "神田郵便局", "(1001-012345)", "0008241"},
            New String() {"代引", "東京都千代田区3-3", "3000", "0", "", "", "", "", "", "", ""},
            New String() {"元払", "東京都千代田区3-3", "0", "0", "", "", "", "", "", "", ""}}
        For row As Integer = 1 To expected.Length
            Assert.AreEqual(expected(row - 1), c.Cells(row, heads), "row " & row)
        Next
    End Sub

    <Test>
    Public Sub PayPlacesAHomeDeliveryWithTheFlag()
        ' 置き配フラグ 1 gives flag 6 with 置き配場所 01 as 通販業者コード and 店舗コード 1; flag 0 leaves them blank and
        ' keeps 900.
        Dim c = Conv.Run("RAKUTEN_CONVENIENCE", "コンビニ受取注文番号," & Columns & ",置き配フラグ,置き配場所" & vbLf &
            "123456-20260304-0000012348,クレジット,宅配便,,2026-03-01,100-0003,東京都千代田区3-3,高橋 次郎,03-3333-4444,0,1,01" & vbLf &
            "123456-20260304-0000012349,代引,宅配便,,2026-03-01,100-0003,東京都千代田区3-3,高橋 次郎,03-3333-4444,900,0,02" & vbLf)
        Assert.AreEqual("RAKUTEN_CONVENIENCE_PAY", c.Kind)
        Assert.AreEqual(New String() {"6", "01", "1"}, {c.Cell(1, "コンビニ等受取判別フラグ"), c.Cell(1, "通販業者コード"), c.Cell(1, "店舗コード")})
        Assert.AreEqual(New String() {"0", "", "", "900"}, {c.Cell(2, "コンビニ等受取判別フラグ"), c.Cell(2, "通販業者コード"), c.Cell(2, "店舗コード"), c.Cell(2, "代引金額")})
        ' The 注文番号 header without the two extra columns matches no layout.
        c = Conv.Run("RAKUTEN_CONVENIENCE", "コンビニ受取注文番号," & Columns & vbLf & "1-2-3,代引,宅配便,,,,,,,0" & vbLf)
        Assert.AreEqual("ファイルの種別が判別できません。", c.Err)
    End Sub

    <Test>
    Public Sub NoDeliveryMethodColumnFails()
        Dim c = Conv.Run("RAKUTEN_CONVENIENCE", "コンビニ受取受注番号," & Columns.Replace("配送方法,", "") & ",備考" & vbLf & "1-2-3,代引,,,,,,,0," & vbLf)
        StringAssert.StartsWith("処理中にエラーが発生しました。", c.Err)
        Assert.IsEmpty(c.Outputs())
    End Sub
End Class
