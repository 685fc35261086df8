''' <summary>
''' Checks that a tab-separated Amazon order report, run through Conv, turns into a fixed expected
''' CSV. The same report is given in UTF-8, in Shift_JIS and with commas for tabs, and each run must
''' give identical lines. A changed first header or too few columns must give the kind error.
''' </summary>
<TestFixture>
Public Class AmazonTests

    ''' <summary>
    ''' Six data rows: three identical ones, two other orders, then the first row again. Expected
    ''' keeps one copy of the leading run and the trailing repeat as its own row, so only adjacent
    ''' duplicates are expected to merge.
    ''' </summary>
    Private Const Report As String = "order-id	order-item-id	purchase-date	recipient-name	ship-postal-code	ship-state	ship-city	ship-address-1	ship-address-2	ship-address-3	ship-phone-number	product-name	quantity-purchased	payment-method	cod-collectible-amount	scheduled-delivery-start-date" & vbLf &
        "123-4567890-1234567	111	2026-03-01	山田 太郎	100-0001	東京都	千代田区	丸の内1-9-1	グラントウキョウ5F		03-1234-5678	りんご	1	COD	5980	2026-03-04T09:00:00+09:00" & vbLf &
        "123-4567890-1234567	111	2026-03-01	山田 太郎	100-0001	東京都	千代田区	丸の内1-9-1	グラントウキョウ5F		03-1234-5678	りんご	1	COD	5980	2026-03-04T09:00:00+09:00" & vbLf &
        "123-4567890-1234567	111	2026-03-01	山田 太郎	100-0001	東京都	千代田区	丸の内1-9-1	グラントウキョウ5F		03-1234-5678	りんご	1	COD	5980	2026-03-04T09:00:00+09:00" & vbLf &
        "123-4567890-1234567	222	2026-03-01	山田 太郎	100-0001	東京都	千代田区	丸の内1-9-1	グラントウキョウ5F		03-1234-5678	みかん	2	COD	5980	" & vbLf &
        "999-0000000-0000001	333	2026-03-01	佐藤 花子	530-0001	大阪府	大阪市北区	梅田2-2			06-1234-5678	ぶどう	1	Other		" & vbLf &
        "123-4567890-1234567	111	2026-03-01	山田 太郎	100-0001	東京都	千代田区	丸の内1-9-1	グラントウキョウ5F		03-1234-5678	りんご	1	COD	5980	2026-03-04T09:00:00+09:00" & vbLf
    ''' <summary>
    ''' From Report: 123-4567890-1234567 loses its first four characters, COD gives 代引 and Other 元払,
    ''' 2026-03-04T09:00:00+09:00 gives 20260304, and state, city and the three address lines join
    ''' without spaces.
    ''' </summary>
    Private Shared ReadOnly Expected As String() = {
        """お客様側管理番号"",""お客様指定配送種類"",""配達希望日"",""お届け先郵便番号"",""お届け先住所"",""お届け先名称"",""お届け先電話番号"",""代引金額"",""品名"",""個数""",
        """4567890-1234567"",""代引"",""20260304"",""100-0001"",""東京都千代田区丸の内1-9-1グラントウキョウ5F"",""山田 太郎"",""03-1234-5678"",""5980"",""りんご"",""1""",
        """4567890-1234567"",""代引"","""",""100-0001"",""東京都千代田区丸の内1-9-1グラントウキョウ5F"",""山田 太郎"",""03-1234-5678"",""5980"",""みかん"",""2""",
        """0000000-0000001"",""元払"","""",""530-0001"",""大阪府大阪市北区梅田2-2"",""佐藤 花子"",""06-1234-5678"","""",""ぶどう"",""1""",
        """4567890-1234567"",""代引"",""20260304"",""100-0001"",""東京都千代田区丸の内1-9-1グラントウキョウ5F"",""山田 太郎"",""03-1234-5678"",""5980"",""りんご"",""1"""}

    <Test>
    Public Sub ReportsConvertInEitherEncodingAndDelimiter()
        Assert.AreEqual(Expected, Conv.Run("AMAZON", Report).Lines, "UTF-8, tab")
        Assert.AreEqual(Expected, Conv.Run("AMAZON", Report, enc:=Encoding.GetEncoding("Shift_JIS")).Lines, "Shift_JIS, tab")
        Dim c = Conv.Run("AMAZON", Report.Replace(vbTab, ","))
        Assert.AreEqual("AMAZON", c.Kind)
        Assert.AreEqual(Expected, c.Lines, "UTF-8, comma")
    End Sub

    <Test>
    Public Sub OtherHeaderOrFewerColumnsFail()
        ' Renaming order-id, or a file of only three columns, gives the kind error even though
        ' AMAZON is asked for.
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("AMAZON", Report.Replace("order-id", "order-no")).Err)
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("AMAZON", "order-id	order-item-id	product-name" & vbLf & "1-2-3	111	りんご" & vbLf).Err)
    End Sub
End Class
