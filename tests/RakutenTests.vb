''' <summary>
''' Tests the Rakuten layouts, whose kind comes from the first header and column count, not the kind
''' asked for: 15 columns for TSUJO, KYODO and AUCTION, 13 for OKURIJO, 16 for PAY. Other tests
''' check order-number trimming, payment and cooling words, joined dates, 無効 cells and the 置き配
''' columns.
''' </summary>
<TestFixture>
Public Class RakutenTests

    Private Const Tsujo As String = "受注番号,決済方法,配送区分,発送予定日,お届け日（年）,お届け日（月）,お届け日（日）,送付先郵便番号,送付先住所,送付先名,送付先電話番号,代引金額,代引消費税,保険金額,無効フラグ"
    Private Const Okurijo As String = "受注番号,決済方法,配送区分,発送予定日,お届け日（年）,お届け日（月）,お届け日（日）,お届け時間,送付先郵便番号,送付先住所,送付先名,送付先電話番号,代引金額"
    Private Const Pay As String = "注文番号,支払方法名,配送区分,発送予定日,お届け日（年）,お届け日（月）,お届け日（日）,送付先郵便番号,送付先住所,送付先名,送付先電話番号,代引金額,代引消費税,保険金額,置き配フラグ,置き配場所"

    ''' <summary>A file of the header and the lines given, or of one empty row as wide as the header.</summary>
    Private Shared Function Rows(ByVal header As String, ByVal ParamArray lines As String()) As String
        ' New String(n - 1) {} has n elements, so joining gives n - 1 commas: one empty row as
        ' wide as the header.
        If lines.Length = 0 Then lines = New String() {String.Join(",", New String(header.Split(","c).Length - 1) {})}
        Return header & vbLf & String.Join(vbLf, lines) & vbLf
    End Function

    <Test>
    Public Sub FirstHeaderAndColumnCountDecideTheKind()
        Assert.AreEqual("RAKUTEN_TSUJO", Conv.Run("RAKUTEN_PAY", Rows(Tsujo)).Kind)
        Assert.AreEqual("RAKUTEN_OKURIJO", Conv.Run("RAKUTEN_TSUJO", Rows(Okurijo)).Kind)
        Assert.AreEqual("RAKUTEN_KYODO", Conv.Run("RAKUTEN_TSUJO", Rows(Tsujo.Replace("受注番号", "共同購入受注番号"))).Kind)
        Assert.AreEqual("RAKUTEN_AUCTION", Conv.Run("RAKUTEN_KYODO", Rows(Tsujo.Replace("受注番号", "オークション受注番号"))).Kind)
        Assert.AreEqual("RAKUTEN_PAY", Conv.Run("RAKUTEN_AUCTION", Rows(Pay)).Kind)
        ' One column more than OKURIJO, or one fewer than PAY, matches no layout.
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("RAKUTEN_TSUJO", Rows(Okurijo & ",備考")).Err)
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("RAKUTEN_PAY", Rows(Pay.Substring(0, Pay.LastIndexOf(",")))).Err)
    End Sub

    <Test>
    Public Sub TsujoRulesBeforeAndAfterMapping()
        ' 123456-20260304-0000012345 keeps 0304-0000012345 while 123456 stays whole; 配送区分 2 gives
        ' チルド, 3 冷凍, 1 nothing; year, month and day join as 20260304.
        Dim c = Conv.Run("RAKUTEN_TSUJO", Rows(Tsujo,
            "123456-20260304-0000012345,代金引換,2,2026-03-01,2026,3,4,100-0001,東京都千代田区1-1,山田 太郎,03-1234-5678,1500,120,無効,無効",
            "123456-20260304-0000012346,クレジットカード,3,2026-03-02,2026,12,25,530-0001,大阪府大阪市北区2-2,佐藤 花子,06-1234-5678,無効,0,5000,有効",
            "123456,銀行振込,1,,,,,530-0002,大阪府,鈴木 一郎,06-1111-2222,0,0,0,"))
        Assert.AreEqual("RAKUTEN_TSUJO", c.Kind)
        Assert.AreEqual(New String() {"0304-0000012345", "0304-0000012346", "123456"}, c.Column("お客様側管理番号"))
        Assert.AreEqual(New String() {"代引", "元払", "元払"}, c.Column("お客様指定配送種類"))
        Assert.AreEqual(New String() {"チルド", "冷凍", ""}, c.Column("保冷種別"))
        Assert.AreEqual(New String() {"20260301", "20260304", "20261225"}, {c.Cell(1, "発送予定日"), c.Cell(1, "配達希望日"), c.Cell(2, "配達希望日")})
        ' A 無効 cell comes out as 0, whether in 保険金額, 代引金額 or 無効フラグ, whose value lands in 記事1.
        Assert.AreEqual(New String() {"0", "1500", "0", "5000"}, {c.Cell(1, "損害要償額"), c.Cell(1, "代引金額"), c.Cell(2, "代引金額"), c.Cell(2, "損害要償額")})
        Assert.AreEqual(New String() {"0", "有効", ""}, c.Column("記事1"))
    End Sub

    <Test>
    Public Sub OkurijoReadsCoolingAndTimeAsText()
        ' 冷蔵 and チルド give チルド, 冷凍便 冷凍, 常温 nothing; 14時～16時 gives 53, 午前中 51, なし or blank 00; コレクト
        ' counts as 代引.
        Dim c = Conv.Run("RAKUTEN_OKURIJO", Rows(Okurijo,
            "1-20260304-0000012345,コレクト,冷蔵,,,,,14時～16時,100-0001,東京都,山田,03,1500",
            "1-20260304-0000012346,クレジット,冷凍便,,,,,午前中,100-0001,東京都,山田,03,0",
            "1-20260304-0000012347,クレジット,常温,,,,,なし,100-0001,東京都,山田,03,0",
            "1-20260304-0000012348,クレジット,チルド,,,,,,100-0001,東京都,山田,03,0"))
        Assert.AreEqual("RAKUTEN_OKURIJO", c.Kind)
        Assert.AreEqual(New String() {"チルド", "冷凍", "", "チルド"}, c.Column("保冷種別"))
        Assert.AreEqual(New String() {"53", "51", "00", "00"}, c.Column("配達希望時間帯"))
        Assert.AreEqual("代引", c.Cell(1, "お客様指定配送種類"))
    End Sub

    <Test>
    Public Sub PayPlacesTheParcelOnlyWithTheFlag()
        ' Flags 1 and 01 both give flag 6 with the place as 通販業者コード; flag 0 leaves codes blank,
        ' and 楽天ペイ gives 元払.
        Dim c = Conv.Run("RAKUTEN_PAY", Rows(Pay,
            "1-20260304-0000012345,代引,,,,,,100-0001,東京都,山田,03,1500,120,0,1,01",
            "1-20260304-0000012346,楽天ペイ,,,,,,100-0001,東京都,山田,03,0,0,0,0,02",
            "1-20260304-0000012347,楽天ペイ,,,,,,100-0001,東京都,山田,03,0,0,0,01,03"))
        Assert.AreEqual("RAKUTEN_PAY", c.Kind)
        Assert.AreEqual(New String() {"代引", "6", "01", "1", "01"}, c.Cells(1, "お客様指定配送種類", "コンビニ等受取判別フラグ", "通販業者コード", "店舗コード", "記事1"))
        Assert.AreEqual(New String() {"元払", "0", "", "", ""}, c.Cells(2, "お客様指定配送種類", "コンビニ等受取判別フラグ", "通販業者コード", "店舗コード", "記事1"))
        Assert.AreEqual(New String() {"6", "03"}, c.Cells(3, "コンビニ等受取判別フラグ", "通販業者コード"))
    End Sub
End Class
