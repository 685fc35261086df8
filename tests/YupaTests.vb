''' <summary>
''' Tests the YUPA_STANDARD, YUPA_STANDARD2 and YUPA_STANDARD3 layouts from full header lists and
''' one sample row each. Row edits a copy of a sample so each line differs only in named cells. The
''' expected output shows the コンビニ等受取判別フラグ deciding which dates, amounts, mail fields and store
''' codes survive, and YupaMidasi deciding whether the first line is a header.
''' </summary>
<TestFixture>
Public Class YupaTests

    ''' <summary>
    ''' StdRow holds one value per Std header in the same order, as Std2Row does for Std2.
    ''' </summary>
    Private Shared ReadOnly Std As String() = "予約確定識別コード,コンビニ等受取判別フラグ,お客様側管理番号,発送予定日,発送日,複数個口数,お届け先郵便番号,お届け先住所123,お届け先名称,お届け先電話番号,代引金額,代引金額消費税,損害要償額,お届け先配達予告メール使用区分,ご依頼主お届け通知メール使用区分,お届け先再配達予告メール使用区分,ご依頼主メールアドレス,通販業者コード,コンビニコード,コンビニ名,店舗コード,店舗名,認証番号".Split(","c)
    Private Shared ReadOnly StdRow As String() = ",,X000020099,20260301,20260302,3,100-0001,東京都千代田区1-1,山田 太郎,03-1234-5678,1000,80,5000,1,1,1,a@example.jp,510001,0001,ローソン,234567,神田,1234567".Split(","c)
    Private Shared ReadOnly Std2 As String() = "お客様側管理番号,予約確定識別コード,発送予定日,発送日,コンビニ等受取判別フラグ,保冷種別,複数個口数,お届け先郵便番号,お届け先住所,お届け先住所2,お届け先住所3,お届け先名称,お届け先電話番号,お届け先局留め区分,お届け先局留め郵便局名,お届け先局留め郵便番号,お届け先局留めメール使用区分,お届け先配達予告メール使用区分,お届け先再配達予告メール使用区分,ご依頼主メールアドレス,ご依頼主お届け通知メール使用区分,損害要償額,代引金額,代引消費税金額,コンビニ等受取通販業者コード,コンビニ等受取コンビニコード,コンビニ等受取コンビニ名,コンビニ等受取店舗コード,コンビニ等受取店舗名,コンビニ等受取認証番号,コンビニ受取備考1,コンビニ受取備考2".Split(","c)
    Private Shared ReadOnly Std2Row As String() = "X000020099,DENKAKUTEI,20260301,20260302,,1,2,100-0001,東京都千代田区,神田1-2,ビル3F,山田 太郎,03-1234-5678,1,神田郵便局,100-0009,1,1,1,a@example.jp,1,5000,1000,80,510001,0001,ローソン,234567,神田,7654321,備考A,備考B".Split(","c)

    ''' <summary>The row with the values given as header, value pairs changed.</summary>
    Private Shared Function Row(ByVal heads As String(), ByVal values As String(), ByVal ParamArray changes As String()) As String
        ' Cloning keeps the shared sample rows unchanged between calls; changes alternates header
        ' and value, hence the step of two.
        Dim r As String() = CType(values.Clone(), String())
        For i As Integer = 0 To changes.Length - 1 Step 2
            r(Array.IndexOf(heads, changes(i))) = changes(i + 1)
        Next
        Return String.Join(",", r) & vbLf
    End Function

    <Test>
    Public Sub StandardRulesFollowTheCodes()
        ' DENKAKUTEI is kept and XYZ becomes DENYOYAKU. A blank flag becomes 0, keeps 発送日 and
        ' clears the store fields; flags 1 and 2 keep 発送予定日 instead, set one parcel, drop 損害要償額
        ' and mail fields and strip the store from the address; flag 2 also zeroes 代引金額 and blanks
        ' 51000 and 00001.
        Dim c = Conv.Run("YUPA_STANDARD", String.Join(",", Std) & vbLf &
            Row(Std, StdRow, "予約確定識別コード", "DENKAKUTEI") &
            Row(Std, StdRow, "予約確定識別コード", "XYZ", "コンビニ等受取判別フラグ", "1", "お届け先住所123", "東京都千代田区神田1-2 ローソン 神田店") &
            Row(Std, StdRow, "コンビニ等受取判別フラグ", "2", "お届け先住所123", "大阪府大阪市北区梅田1-1 ファミリーマート 梅田店", "通販業者コード", "51000", "コンビニコード", "00001") &
            Row(Std, StdRow, "コンビニ等受取判別フラグ", "6", "通販業者コード", "01", "店舗コード", "1") &
            Row(Std, StdRow, "コンビニ等受取判別フラグ", "6", "通販業者コード", "あ", "店舗コード", "12") &
            Row(Std, StdRow, "コンビニ等受取判別フラグ", "4", "店舗コード", "12"))
        Assert.AreEqual("YUPA_STANDARD", c.Kind)
        Dim heads As String() = {"予約確定識別コード", "コンビニ等受取判別フラグ", "発送予定日", "発送日", "複数個口数", "お届け先住所123", "代引金額", "損害要償額", "お届け先配達予告メール使用区分", "ご依頼主メールアドレス", "通販業者コード", "コンビニコード", "店舗コード", "店舗名", "認証番号"}
        Assert.AreEqual(New String() {"DENKAKUTEI", "0", "", "20260302", "3", "東京都千代田区1-1", "1000", "5000", "1", "a@example.jp", "", "", "", "", ""}, c.Cells(1, heads))
        Assert.AreEqual(New String() {"DENYOYAKU", "1", "20260301", "", "1", "東京都千代田区神田1-2", "1000", "", "0", "", "510001", "0001", "234567", "神田店", "1234567"}, c.Cells(2, heads))
        Assert.AreEqual(New String() {"DENYOYAKU", "2", "20260301", "", "1", "大阪府大阪市北区梅田1-1", "0", "", "0", "", "", "", "234567", "神田店", "1234567"}, c.Cells(3, heads))
        ' Flag 6 keeps 通販業者コード 01 and 店舗コード 1 but blanks 12 beside あ; flag 4 zeroes 代引金額 and keeps
        ' the 認証番号.
        Assert.AreEqual(New String() {"6", "3", "1000", "5000", "01", "", "1", ""}, c.Cells(4, "コンビニ等受取判別フラグ", "複数個口数", "代引金額", "損害要償額", "通販業者コード", "コンビニコード", "店舗コード", "認証番号"))
        Assert.AreEqual(New String() {"あ", ""}, c.Cells(5, "通販業者コード", "店舗コード"))
        Assert.AreEqual(New String() {"0", "12", "1234567"}, c.Cells(6, "代引金額", "店舗コード", "認証番号"))
    End Sub

    <Test>
    Public Sub Standard2SkipsTheHeaderLineOnlyWhenTold()
        ' Flag 1 strips store names from all three address lines; flags 1 and 3 clear 保冷 and 局留め,
        ' and flag 3 keeps the 認証番号 that the blank-flag row loses.
        Dim rows As String = Row(Std2, Std2Row) &
            Row(Std2, Std2Row, "コンビニ等受取判別フラグ", "1", "お届け先住所", "東京都千代田区神田1-2 ローソン 神田店", "お届け先住所2", "ミニストップ 神田店", "お届け先住所3", "3F ファミリーマート") &
            Row(Std2, Std2Row, "コンビニ等受取判別フラグ", "3", "コンビニ等受取通販業者コード", "620001")
        ' YupaMidasi 1 skips the input header, so one header and three data lines come out.
        Dim c = Conv.Run("YUPA_STANDARD2", String.Join(",", Std2) & vbLf & rows, "1")
        Assert.AreEqual("YUPA_STANDARD2", c.Kind)
        Assert.AreEqual(4, c.Lines.Length)
        Dim heads As String() = {"保冷種別", "お届け先住所", "お届け先住所2", "お届け先住所3", "お届け先局留め区分", "お届け先局留め郵便局名", "コンビニ等受取認証番号"}
        Assert.AreEqual(New String() {"1", "東京都千代田区", "神田1-2", "ビル3F", "1", "神田郵便局", ""}, c.Cells(1, heads))
        Assert.AreEqual(New String() {"0", "東京都千代田区神田1-2", "", "3F", "0", "", "0013400"}, c.Cells(2, heads))
        Assert.AreEqual(New String() {"0", "東京都千代田区", "神田1-2", "ビル3F", "0", "", "7654321"}, c.Cells(3, heads))
        ' Headerless rows give the same data lines with YupaMidasi 0, and as YUPA_STANDARD3 with
        ' none given.
        Dim plain = Conv.Run("YUPA_STANDARD2", rows, "0")
        Assert.AreEqual(c.Lines.Skip(1).ToArray(), plain.Lines)
        Dim third = Conv.Run("YUPA_STANDARD3", rows)
        Assert.AreEqual("YUPA_STANDARD3", third.Kind)
        Assert.AreEqual(c.Lines.Skip(1).ToArray(), third.Lines)
    End Sub

    <Test>
    Public Sub FewerColumnsFail()
        ' A three-column STANDARD2 row and a five-column STANDARD file both give the kind error.
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("YUPA_STANDARD2", "X000020099,DENKAKUTEI,20260301" & vbLf, "0").Err)
        Assert.AreEqual("ファイルの種別が判別できません。", Conv.Run("YUPA_STANDARD", String.Join(",", Std.Take(5)) & vbLf & "DENKAKUTEI,0,X1,20260301,20260302" & vbLf).Err)
    End Sub
End Class
