''' <summary>
''' Tests the BIDDERS layout and two EKESSAI layouts: record-grouped files of C1, H1, S1, G1 and T1
''' lines, and plain one-row-per-order files reported as EKESSAI_PCS. Output is expected sorted by
''' 管理番号, with each group's recipients crossed with its goods and delivery dates built on the
''' current year.
''' </summary>
<TestFixture>
Public Class EkessaiTests

    <Test>
    Public Sub BiddersSplitsPostalCodesAndCutsNumbers()
        ' The long number loses its first six characters while B-12345 stays whole; 代金引換便 gives 代引
        ' but 代金引換 元払; a leading postal code is split from the address, and the notice flag is 1
        ' only with a mail address.
        Dim c = Conv.Run("BIDDERS", "注文番号,支払方法,送付先名,送付先住所,送付先電話番号,依頼主名,依頼主住所,メールアドレス,商品名" & vbLf &
            "B-2026030400001234567,代金引換便,山田 太郎,100-0001 東京都千代田区1-1,03-1234-5678,店 一郎,530-0001 大阪府大阪市北区2-2,a@example.jp,りんご" & vbLf &
            "B-12345,代金引換,佐藤 花子,東京都千代田区2-2,03-1111-2222,店 一郎,大阪府,,みかん" & vbLf)
        Assert.AreEqual("BIDDERS", c.Kind)
        Dim heads As String() = {"お客様側管理番号", "お客様指定配送種類", "お届け先郵便番号", "お届け先住所", "お届け先配達予告メール使用区分", "ご依頼主郵便番号", "ご依頼主住所"}
        Assert.AreEqual(New String() {"030400001234567", "代引", "100-0001", "東京都千代田区1-1", "1", "530-0001", "大阪府大阪市北区2-2"}, c.Cells(1, heads))
        Assert.AreEqual(New String() {"B-12345", "元払", "", "東京都千代田区2-2", "0", "", "大阪府"}, c.Cells(2, heads))
    End Sub

    <Test>
    Public Sub RecordGroupsJoinSortAndFollowTheRules()
        ' Group 20260002 has three S1 and two G1 lines with a T1 between, so six rows follow: each
        ' good once per recipient, in S1 order.
        Dim c = Conv.Run("EKESSAI", "C1,K001,店 一郎" & vbLf & "H1,20260002,20260301,001" & vbLf &
            "S1,山田 太郎,100-0001,東京都千代田区1-1,03-1234-5678,030462" & vbLf &
            "S1,佐藤 花子,530-0001,大阪府大阪市北区2-2,06-1234-5678,021599" & vbLf &
            "S1,鈴木 一郎,530-0002,大阪府大阪市北区3-3,06-1111-2222,0000" & vbLf &
            "G1,りんご,2" & vbLf & "T1,trailer" & vbLf & "G1,みかん,3" & vbLf &
            "H1,20260001,20260301,あ1" & vbLf & "S1,高橋 次郎,100-0003,東京都千代田区3-3,03-3333-4444," & vbLf & "G1,ぶどう,1" & vbLf &
            "C1,K002,店 二郎" & vbLf & "H1,20260003,20260302,002" & vbLf & "S1,田中 三郎,100-0004,東京都千代田区4-4,03-4444-5555,041066" & vbLf & "G1,もも,4" & vbLf)
        Assert.AreEqual("EKESSAI", c.Kind)
        ' A February request is expected in next year only when the test runs in November or
        ' December.
        Dim y As String = Now.Year.ToString, nextYear As String = If(Now.Month >= 11, Now.Year + 1, Now.Year).ToString
        Assert.AreEqual(New String() {"20260001", "20260002", "20260002", "20260002", "20260002", "20260002", "20260002", "20260003"}, c.Column("お客様側管理番号"))
        Assert.AreEqual(New String() {"ぶどう", "りんご", "りんご", "りんご", "みかん", "みかん", "みかん", "もも"}, c.Column("品名"))
        Assert.AreEqual(New String() {"高橋 次郎", "山田 太郎", "佐藤 花子", "鈴木 一郎"}, c.Column("お届け先名称").Take(4).ToArray())
        Assert.AreEqual(New String() {"元払", "元払", "代引"}, {c.Cell(1, "お客様指定配送種類"), c.Cell(2, "お客様指定配送種類"), c.Cell(8, "お客様指定配送種類")})
        ' S1 tail 030462 gives 0304 with band 52 and 021599 gives 0215 with 99; 0000 or empty
        ' gives blanks.
        Assert.AreEqual(New String() {"", y & "0304", nextYear & "0215", "", y & "0410"}, {c.Cell(1, "配達希望日"), c.Cell(2, "配達希望日"), c.Cell(3, "配達希望日"), c.Cell(4, "配達希望日"), c.Cell(8, "配達希望日")})
        Assert.AreEqual(New String() {"", "52", "99", "", "56"}, {c.Cell(1, "配達希望時間帯"), c.Cell(2, "配達希望時間帯"), c.Cell(3, "配達希望時間帯"), c.Cell(4, "配達希望時間帯"), c.Cell(8, "配達希望時間帯")})
    End Sub

    <Test>
    Public Sub PlainFilesAreTheOtherLayout()
        ' Either kind gives EKESSAI_PCS; rows sort by first column, and field 002 gives 代引, 001
        ' 元払.
        Dim plain As String = "20260012,山田 太郎,100-0001,東京都千代田区1-1,03-1234-5678,030462,002,りんご,2" & vbLf &
                              "20260011,佐藤 花子,530-0001,大阪府大阪市北区2-2,06-1234-5678,,001,みかん,1" & vbLf
        For Each named As String In New String() {"EKESSAI", "EKESSAI_PCS"}
            Dim c = Conv.Run(named, plain)
            Assert.AreEqual("EKESSAI_PCS", c.Kind, named)
            Assert.AreEqual(New String() {"20260011", "20260012"}, c.Column("お客様側管理番号"), named)
            Assert.AreEqual(New String() {"元払", "代引"}, c.Column("お客様指定配送種類"), named)
        Next
        ' Three columns are too few for the plain layout.
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("EKESSAI_PCS", "20260011,佐藤 花子,530-0001" & vbLf).Err)
    End Sub
End Class
