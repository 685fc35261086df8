''' <summary>
''' Tests Yahoo order files joined with a detail file found in the same folder. Each order is
''' expected to give one row per detail line, or one row with an empty 品名 when it has none. The V2_8
''' layout uses its own detail header and leaves the older detail file unused.
''' </summary>
<TestFixture>
Public Class YahooTests

    ''' <summary>
    ''' 2026年3月4日 gives 20260304, other date text nothing; 12:00~14:00 gives 52, 午前中 51, 時間指定なし or
    ''' blank 00, 23時～24時 blank; only Pay Kind 2 gives 代引.
    ''' </summary>
    Private Const Orders As String = "Order ID,Ship Name,Ship Zip,Ship Address,Ship Phone,Shipping Req Date,Shipping Req Time,Pay Kind" & vbLf &
        "shop-10001,山田 太郎,100-0001,東京都千代田区1-1,03-1234-5678,2026年3月4日,12:00~14:00,2" & vbLf &
        "shop-10002,佐藤 花子,530-0001,大阪府大阪市北区2-2,06-1234-5678,お届け日指定なし,午前中,1" & vbLf &
        "shop-10003,鈴木 一郎,530-0002,大阪府大阪市北区3-3,06-1111-2222,,時間指定なし,3" & vbLf &
        "shop-10004,高橋 次郎,530-0003,大阪府大阪市北区4-4,06-3333-4444,,,2" & vbLf &
        "shop-10005,田中 三郎,530-0004,大阪府大阪市北区5-5,06-5555-6666,,23時～24時," & vbLf
    Private Const Items As String = "Order ID,Line ID,Title,Quantity" & vbLf & "shop-10001,1,りんご,2" & vbLf & "shop-10001,2,みかん,3" & vbLf & "shop-10003,1,ぶどう,1" & vbLf

    <Test>
    Public Sub OrdersJoinTheirDetailRows()
        Dim c = Conv.Run("YAHOO", Orders, others:={Items})
        Assert.AreEqual("YAHOO", c.Kind)
        Assert.AreEqual(New String() {"shop-10001", "shop-10001", "shop-10002", "shop-10003", "shop-10004", "shop-10005"}, c.Column("お客様側管理番号"))
        Assert.AreEqual(New String() {"りんご", "みかん", "", "ぶどう", "", ""}, c.Column("品名"))
        Assert.AreEqual(New String() {"20260304", "20260304", "", "", "", ""}, c.Column("配達希望日"))
        Assert.AreEqual(New String() {"52", "52", "51", "00", "00", ""}, c.Column("配達希望時間帯"))
        Assert.AreEqual(New String() {"代引", "代引", "元払", "元払", "代引", "元払"}, c.Column("お客様指定配送種類"))
    End Sub

    <Test>
    Public Sub OrdersAloneConvertAndDetailsAloneFail()
        Dim c = Conv.Run("YAHOO", Orders)
        Assert.AreEqual(New String() {"", "", "", "", ""}, c.Column("品名"))
        ' With the detail file as input and the orders beside it, the column-shortage error is
        ' expected.
        Assert.AreEqual("Yahooのファイルの項目数が不足しています。", Conv.Run("YAHOO", Items, others:={Orders}).Err)
    End Sub

    <Test>
    Public Sub V2_8JoinsItsOwnDetailFile()
        ' Prefecture, city and both address lines join into one address and payment_d1 gives 代引;
        ' the Items rows must not appear.
        Dim c = Conv.Run("YAHOO_V2_8", "OrderId,ShipName,ShipZipCode,ShipPrefecture,ShipCity,ShipAddress1,ShipAddress2,ShipPhoneNumber,ShipRequestDate,ShipRequestTime,PayMethod" & vbLf &
                         "shop-20001,山田 太郎,100-0001,東京都,千代田区,丸の内1-9-1,グラントウキョウ5F,03-1234-5678,2026/03/04,12:00-14:00,payment_d1" & vbLf &
                         "shop-20002,佐藤 花子,530-0001,大阪府,大阪市北区,梅田2-2,,06-1234-5678,,,payment_a1" & vbLf,
                         others:={Items, "OrderId,LineId,Title,Quantity" & vbLf & "shop-20002,1,りんご,2" & vbLf & "shop-20002,2,みかん,3" & vbLf})
        Assert.AreEqual("YAHOO_V2_8", c.Kind)
        Assert.AreEqual(New String() {"", "りんご", "みかん"}, c.Column("品名"))
        Assert.AreEqual(New String() {"代引", "元払", "元払"}, c.Column("お客様指定配送種類"))
        Assert.AreEqual(New String() {"東京都千代田区丸の内1-9-1グラントウキョウ5F", "大阪府大阪市北区梅田2-2", "大阪府大阪市北区梅田2-2"}, c.Column("お届け先住所"))
        ' A two-column file is still accepted as YAHOO_V2_8.
        Assert.AreEqual("YAHOO_V2_8", Conv.Run("YAHOO_V2_8", "OrderId,ShipName" & vbLf & "shop-20003,山田 太郎" & vbLf).Kind)
    End Sub
End Class
