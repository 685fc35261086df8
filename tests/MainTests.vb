''' <summary>
''' Tests the entry point end to end: an ITTAI_MT conversion, the messages for a missing input,
''' setting folder, mapping file or layout, GetCode's code-page detection and LpcLengthB's byte
''' count. The error test edits YPRFC_File.xml and moves the setting folder beside the assembly,
''' restoring both in Finally blocks so later tests see them unchanged.
''' </summary>
<TestFixture>
Public Class MainTests

    Private Shared ReadOnly SettingDir As String = Path.Combine(Path.GetDirectoryName(GetType(BusClass).Assembly.Location), "YPRFileConvert")

    <Test>
    Public Sub IttaiMtConvertsEveryRowWithItsHeader()
        ' Quoting keeps りんご, 青森産 one value; 伝票番号 1001 is expected as MT-1001.
        Dim c = Conv.Run("ITTAI_MT", """伝票番号"",""出荷日"",""郵便番号"",""住所"",""氏名"",""電話番号"",""品名""" & vbLf &
                         """1001"",""2026/03/04"",""100-0001"",""東京都千代田区1-1"",""山田 太郎"",""03-1234-5678"",""りんご, 青森産""" & vbLf &
                         """1002"",""2026/03/05"",""530-0001"",""大阪府大阪市北区2-2"",""佐藤 花子"",""06-1234-5678"",""みかん""" & vbLf)
        Assert.AreEqual("", c.Err)
        Assert.AreEqual("ITTAI_MT", c.Kind)
        Assert.AreEqual(New String() {
            """お客様側管理番号"",""発送予定日"",""お届け先郵便番号"",""お届け先住所"",""お届け先名称"",""お届け先電話番号"",""品名""",
            """MT-1001"",""2026/03/04"",""100-0001"",""東京都千代田区1-1"",""山田 太郎"",""03-1234-5678"",""りんご, 青森産""",
            """MT-1002"",""2026/03/05"",""530-0001"",""大阪府大阪市北区2-2"",""佐藤 花子"",""06-1234-5678"",""みかん"""}, c.Lines)
    End Sub

    <Test>
    Public Sub ErrorsLeaveNoOutput()
        Dim RetPath As String = "", RetKind As String = ""
        Assert.AreEqual("指定されたファイルが存在しません。", BusClass.Main(Path.Combine(SettingDir, "none.csv"), "ITTAI_MT", RetPath, RetKind, Nothing))
        Dim c = Conv.Run("ITTAI_MT", "伝票番号,出荷日,郵便番号" & vbLf & "1001,2026/03/04,100-0001" & vbLf)
        Assert.AreEqual("ファイルの種別が判別できません。", c.Err)
        Assert.IsEmpty(c.Outputs())
        Dim fileXml As String = Path.Combine(SettingDir, "YPRFC_File.xml")
        Dim kept As String = File.ReadAllText(fileXml)
        Try
            ' NOMAP has no MAPFILE and gives the kind error; NOFILE names a missing map and gives
            ' the mapping error with no output.
            File.WriteAllText(fileXml, kept.Replace("</FileSettings>", "<NOMAP><COLCNT_OLD>1</COLCNT_OLD></NOMAP>" &
                              "<NOFILE><MAPFILE>none.xml</MAPFILE><COLCNT_OLD>1</COLCNT_OLD><KUGIRI>,</KUGIRI><MIDASI>1</MIDASI></NOFILE></FileSettings>"))
            c = Conv.Run("NOMAP", "a,b" & vbLf & "1,2" & vbLf)
            Assert.AreEqual("ファイルの種別が判別できません。", c.Err)
            c = Conv.Run("NOFILE", "a,b" & vbLf & "1,2" & vbLf)
            Assert.AreEqual("マッピングファイルが存在しません。", c.Err)
            Assert.IsEmpty(c.Outputs())
        Finally
            File.WriteAllText(fileXml, kept)
        End Try
        ' While the folder is moved, any test converting at the same time also sees the settings
        ' error.
        Directory.Move(SettingDir, SettingDir & "_moved")
        Try
            c = Conv.Run("ITTAI_MT", "a,b" & vbLf & "1,2" & vbLf)
            Assert.AreEqual("設定ファイルが存在しません。", c.Err)
        Finally
            Directory.Move(SettingDir & "_moved", SettingDir)
        End Try
    End Sub

    <Test>
    Public Sub GetCodeTellsEachEncoding()
        Dim text As String = "お届け先の住所と氏名"
        ' Japanese text in UTF-8, Shift_JIS, EUC-JP and ISO-2022-JP must come back with its own
        ' code page; the last two byte arrays must give Nothing.
        For Each cp As Integer In New Integer() {65001, 932, 51932, 50220}
            Assert.AreEqual(cp, BusClass.GetCode(Encoding.GetEncoding(cp).GetBytes(text)).CodePage, "code page " & cp)
        Next
        Assert.AreEqual(1200, BusClass.GetCode(Encoding.Unicode.GetBytes("order-id")).CodePage)
        Assert.AreEqual(20127, BusClass.GetCode(Encoding.ASCII.GetBytes("order-id")).CodePage)
        Assert.IsNull(BusClass.GetCode(New Byte() {&H80}))
        Assert.IsNull(BusClass.GetCode(New Byte() {&H41, &H7F}))
    End Sub

    <Test>
    Public Sub LpcLengthBCountsBytes()
        ' Each kana counts two and each ASCII letter one, matching the Shift_JIS byte count.
        Assert.AreEqual(6, BusClass.LpcLengthB("あいう"))
        Assert.AreEqual(3, BusClass.LpcLengthB("abc"))
    End Sub
End Class
