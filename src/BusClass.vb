' Converts one delimited text file into a new text file whose columns are laid out by an XML
' mapping, with parsing options and value corrections chosen by a kind name. Main drives every
' step: it loads shared settings from YPRFC.xml and per-kind options (mapping file, column counts,
' delimiter, quote, header flag) from YPRFC_File.xml, reads the input into a DataTable, and then
' confirms or replaces the requested kind using the table's column count and first column name.
' The table then passes through kind-specific stages (joining a companion file, sorting, removing
' adjacent duplicates, row corrections). After that, OutPutFile writes one line per row and calls
' KobetsuHosei_Ato for each output column. State lives in Shared fields (the settings, the
' requested kind that steers encoding and tab detection, and per-row codes that earlier output
' columns set for later ones), so Main must run first and the order of columns in the mapping
' matters.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data.SqlTypes

''' <summary>
''' Every member is Shared, so the whole conversion runs through Main and the Shared fields below
''' with no instance; one set of fields exists per process, and each Main call resets only part of
''' it.
''' </summary>
Public Class BusClass

#Region "宣言"
    ''' <summary>
    ''' Sub-folder under the application directory that holds both settings files and every mapping
    ''' file; paths are built as DirectoryPath &amp; "\" &amp; XML_DI &amp; name, so the trailing
    ''' backslash is part of every path.
    ''' </summary>
    Const XML_DI As String = "YPRFileConvert\"
    ''' <summary>
    ''' Serialized Settings object read by GetSettings; Main stops with ErrMsgXXX when this file or
    ''' the per-kind options file is missing.
    ''' </summary>
    Const SettingXML_Path As String = "YPRFC.xml"
    ''' <summary>
    ''' Per-kind options file; GetFileSetting looks up an element whose tag equals the kind name, so
    ''' each kind constant below must match a tag in this file exactly, case included.
    ''' </summary>
    Const SettingFileXML_Path As String = "YPRFC_File.xml"
    Const MappingXML_EX As String = ".xml"
    ''' <summary>
    ''' Tag of the elements GetMappings returns from a mapping file; OutPutFile uses only the first
    ''' such element, whose child elements define the output columns in order.
    ''' </summary>
    Const MappingXML_Tag As String = "MAPPOS"
    ''' <summary>
    ''' Kind names: each one is an element tag in YPRFC_File.xml, a value Main can return in RetKind
    ''' and a Case label throughout. FileKind_Henkan treats RAKUTEN_TSUJO through RAKUTEN_PAY as one
    ''' group, so the file content picks the member, not the requested kind.
    ''' </summary>
    Const RAKUTEN_TSUJO As String = "RAKUTEN_TSUJO"
    Const RAKUTEN_KYODO As String = "RAKUTEN_KYODO"
    Const RAKUTEN_AUCTION As String = "RAKUTEN_AUCTION"
    Const RAKUTEN_OKURIJO As String = "RAKUTEN_OKURIJO"
    Const RAKUTEN_PAY As String = "RAKUTEN_PAY"
    Const YAHOO As String = "YAHOO"
    Const YAHOO_V2_8 As String = "YAHOO_V2_8"
    Const BIDDERS As String = "BIDDERS"
    Const EKESSAI As String = "EKESSAI"
    Const EKESSAI_PCS As String = "EKESSAI_PCS"
    Const AMAZON As String = "AMAZON"
    ''' <summary>
    ''' Sentinel that FileKind_Henkan returns when a YAHOO file has the key as its first column but
    ''' fewer columns than COLCNT_OLD; Main turns it into ErrMsg005 instead of the generic
    ''' ErrMsg002.
    ''' </summary>
    Const YahooSiteiErr As String = "ERR_YAHOO_001"
    Const RAKUTEN_CONVENIENCE As String = "RAKUTEN_CONVENIENCE"
    Const RAKUTEN_CONVENIENCE_PAY As String = "RAKUTEN_CONVENIENCE_PAY"
    Const ITTAI_MT As String = "ITTAI_MT"
    Const YUPA_STANDARD As String = "YUPA_STANDARD"
    ''' <summary>
    ''' Row state for the YUPA kinds: KobetsuHosei_Ato sets it at the 予約確定識別コード column and reads it
    ''' at 発送予定日 and 発送日 in the same row, so the mapping must place that column first. Main clears
    ''' it at the start of each run.
    ''' </summary>
    Private Shared m_yoyaku_shikibetsu_cd As String
    ''' <summary>
    ''' Receipt code for the YUPA kinds, set from コンビニ等受取判別フラグ: "" becomes "0", and "6" is stored as
    ''' "0" with m_shiteibasyo_flg set. Most later columns in the row branch on it, so it carries
    ''' over to the next row until that column is reached again.
    ''' </summary>
    Private Shared m_cvs_hanbetsu_cd As String
    ''' <summary>
    ''' True only when the receipt flag was "6"; it lets the code-"0" branches keep short code
    ''' values instead of blanking them.
    ''' </summary>
    Private Shared m_shiteibasyo_flg As Boolean
    Const YUPA_STANDARD2 As String = "YUPA_STANDARD2"
    Const YUPA_STANDARD3 As String = "YUPA_STANDARD3"
    ''' <summary>
    ''' Raw input value of コンビニ等受取通販業者コード for YUPA_STANDARD2/3, kept so that the later コンビニ等受取認証番号
    ''' column can test it. Main does not reset it, so until that column is reached it holds the
    ''' previous row's or previous run's value.
    ''' </summary>
    Private Shared m_cvs_gyosya_cd As String
    ''' <summary>
    ''' Header option passed into Main; OutPutFile copies it into BASE.ExportFile_MIDASI for
    ''' YUPA_STANDARD2/3, which overrides the settings file for those kinds.
    ''' </summary>
    Private Shared m_Yupa As String
    Private Shared m_cvs_nm As String
    Private Shared m_tempo_cd As String
    ''' <summary>
    ''' Output value of お客様側管理番号 for YUPA_STANDARD2/3; コンビニ等受取認証番号 derives its number from it, so
    ''' the mapping must write that column earlier in the row.
    ''' </summary>
    Private Shared m_kanri_cd As String
    ''' <summary>
    ''' Kind as requested by the caller, not as detected. TxtReadToDT picks its encoding and
    ''' StrSplit_Line its tab check from it, including when companion files are parsed, so Main sets
    ''' it before anything is read.
    ''' </summary>
    Private Shared m_Kind As String

    ''' <summary>
    ''' Count of trailing characters kept when KobetsuHosei_Ato cuts management and authentication
    ''' numbers; longer values lose their leading characters.
    ''' </summary>
    Private Const DENPYO_NO_LEN As Integer = 15
    '-----（TxtImport、TxtImport_Kobetsu）-----
    Private Const ErrMsgXXX As String = "設定ファイルが存在しません。"
    ' -----（BASE）-----
    Private Shared m_BASE As Settings       '設定値
    ''' <summary>
    ''' Set True only by GetCode when UTF-8 wins its byte vote; TxtReadToDT tests it right after
    ''' calling GetCode and resets it, so it means nothing between reads.
    ''' </summary>
    Private Shared m_encode As Boolean = False 'Amazonのエンコード用 2013/1/15
    'Amazonのタブ区切り判別フラグ 2013/12/26
    Private Shared m_AmazonTabFlg As Boolean = False
#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns the settings that Main last loaded; a value assigned from outside is replaced by the
    ''' next Main call, which reloads YPRFC.xml.
    ''' </summary>
    Public Shared Property BASE() As Settings
        Get
            Return m_BASE
        End Get
        Set(ByVal value As Settings)
            m_BASE = value
        End Set
    End Property
#End Region


    'メイン処理
    Public Shared Function Main(ByVal argPath As String, ByVal argKind As String, ByRef RetPath As String, ByRef RetKind As String, ByVal YupaMidasi As String) As String
        ' Returns "" on success, with RetPath set to the new file and RetKind to the detected
        ' kind. Any other return value is an error message, and then RetPath and RetKind are left
        ' as they were, because every error path returns before the final assignments.
        Dim TxtPath As String = ""
        Dim ExportPath As String = ""
        Dim FileKind_Old As String = ""
        Dim FileKind_New As String = ""
        Dim FileBase() As String
        Dim TxtReadToDT As New DataTable
        Try
            ' Per-run Shared state is reset first: m_Kind must hold the requested kind before
            ' TxtImport reads anything, and the YUPA row codes must not leak in from a previous
            ' run.
            m_Kind = argKind
            '初期化
            m_AmazonTabFlg = False
            m_Yupa = YupaMidasi
            m_yoyaku_shikibetsu_cd = String.Empty
            m_cvs_hanbetsu_cd = String.Empty
            m_shiteibasyo_flg = False
            '------------------
            '  設定／検証
            '------------------
            'Xmlが無い場合
            If Not File.Exists(My.Application.Info.DirectoryPath & "\" & XML_DI & SettingXML_Path) OrElse Not File.Exists(My.Application.Info.DirectoryPath & "\" & XML_DI & SettingFileXML_Path) Then
                ' This message is a constant rather than a settings entry because, without the
                ' settings file, there are no messages to read.
                Return ErrMsgXXX
            End If
            '設定を取得する
            m_BASE = GetSettings()
            '指定されたファイルの設定を取得する
            FileBase = GetFileSetting(argKind)
            ' FileBase holds MAPFILE, COLCNT, COLCNT_OLD, KUGIRI, KAKOMI and MIDASI in slots 0 to
            ' 5; an empty mapping name means the requested kind is not configured.
            If FileBase(0) = "" Then
                Return m_BASE.ErrMsg002
            End If
            '引数のパスが存在するかチェック
            If File.Exists(argPath) = False Then
                ' Checked only after the settings load, so the message can come from them.
                Return m_BASE.ErrMsg000
            End If
            ' The output file goes beside the input file, named from the settings prefix, the
            ' current time in ExportFile_TM format and the extension; TxtMake later deletes any
            ' existing file with that name.
            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(argPath)
            'txt出力先パス
            TxtPath = fi.DirectoryName & "\" & m_BASE.ExportFile_NM & Now.ToString(m_BASE.ExportFile_TM) & m_BASE.ExportFile_EX
            '------------------
            ' txt→DT・Kind取得
            '------------------
            TxtReadToDT = TxtImport(argPath, argKind, FileBase)
            ' Zero columns means the parse found nothing, for example an empty file without a
            ' header, and this is reported the same way as an unknown kind.
            If TxtReadToDT.Columns.Count = 0 Then
                Return m_BASE.ErrMsg002
            End If
            'ファイル種別取得
            FileKind_Old = FileKind_Henkan(argKind, TxtReadToDT.Columns, ReplaceNullValueAsLong(FileBase(1), 0), ReplaceNullValueAsLong(FileBase(2), 0))
            'ゆうＰからファイル種別取得
            If FileKind_Old = "" And argKind = YUPA_STANDARD Then
                ' The YUPA kinds get a second try when the first check fails:
                ' FileKind_Henkan_Kobetsu re-reads the file as UTF-8 and, through its ByRef
                ' parameter, replaces TxtReadToDT with the new table, which the rest of the run
                ' then uses.
                FileKind_Old = FileKind_Henkan_Kobetsu(argKind, TxtReadToDT.Columns, ReplaceNullValueAsLong(FileBase(1), 0), ReplaceNullValueAsLong(FileBase(2), 0), argPath, TxtReadToDT, FileBase)
            End If
            'ゆうＰからファイル種別取得
            If FileKind_Old = "" And argKind = YUPA_STANDARD2 Then ' 「ゆうパック（自社指定項目）倡、「ゆうパック取込倡はゆうＰを使用しない
                FileKind_Old = FileKind_Henkan_Kobetsu(argKind, TxtReadToDT.Columns, ReplaceNullValueAsLong(FileBase(1), 0), ReplaceNullValueAsLong(FileBase(2), 0), argPath, TxtReadToDT, FileBase)
            End If
            ' add start 2014/04/06 -----------------------------------
            'ゆうＰからファイル種別取得
            If FileKind_Old = "" AndAlso argKind = YUPA_STANDARD3 Then ' 「ゆうパック取込（保冷）」はゆうＰを使用しない
                FileKind_Old = FileKind_Henkan_Kobetsu(argKind, TxtReadToDT.Columns, ReplaceNullValueAsLong(FileBase(1), 0), ReplaceNullValueAsLong(FileBase(2), 0), argPath, TxtReadToDT, FileBase)
            End If
            ' add end   2014/04/06 -----------------------------------

            '判断できない場合
            If FileKind_Old = "" Then
                ' The kind is still unknown after all checks: neither the first column name nor
                ' the column count matched what the requested kind allows.
                Return m_BASE.ErrMsg002
            End If
            If FileKind_Old = YahooSiteiErr Then
                ' A YAHOO file whose key column is present but whose column count is too low gets
                ' its own message.
                Return m_BASE.ErrMsg005
            End If
            '変換元情報取得
            FileBase = GetFileSetting(FileKind_Old)
            ' Options are reloaded for the detected kind, which can differ from the requested one
            ' (RAKUTEN_TSUJO requested and RAKUTEN_OKURIJO detected, for example). So the mapping
            ' file and the delimiter used for a YAHOO companion file come from the detected kind.
            If FileBase(0) = "" Then
                Return m_BASE.ErrMsg002
            End If
            'ファイル種別判定用マッピングファイル存在チェック
            Dim ImportFilePath_Old As String = My.Application.Info.DirectoryPath & "\" & XML_DI & FileBase(0)
            ' The mapping XML for the detected kind defines every output column; without it
            ' nothing can be written.
            If Not File.Exists(ImportFilePath_Old) Then
                Return m_BASE.ErrMsg003
            End If
            'Yahoo複数ファイルの場合、2つめのファイルを読込んで結合する
            TxtReadToDT = YahooMeisaiAdd(argPath, FileKind_Old, FileBase, TxtReadToDT)
            'eKesai順序並び替え
            TxtReadToDT = eKessai_Sort(FileKind_Old, TxtReadToDT)
            'Amazon重複行削除
            TxtReadToDT = Amazon_RecRemove(FileKind_Old, TxtReadToDT)
            'ゆうパック（新システム用）追加
            TxtReadToDT = YUPA_STANDARD_ADD(FileKind_Old, TxtReadToDT)
            ' Each stage returns its input untouched unless the detected kind is its own, so every
            ' kind runs through the same order: join, sort, de-duplicate, schema copy, then
            ' KobetsuHosei_Mae, which edits the rows that the earlier stages produced.
            TxtReadToDT = YUPA_STANDARD_ADD2(FileKind_Old, TxtReadToDT)
            '額面変換等・個別補正 ***************************
            TxtReadToDT = KobetsuHosei_Mae(FileKind_Old, TxtReadToDT)
            '------------------
            ' txtファイル追加
            '------------------
            'txt 作成処理
            TxtMake(TxtPath)
            '------------------
            ' txt書き込み
            '------------------
            OutPutFile(FileKind_Old, TxtReadToDT, TxtPath, ImportFilePath_Old)
        Catch excExcept As OutOfMemoryException
            'MemoryError
            TxtDelete(TxtPath)
            ' Out-of-memory has its own message; the partly written output was deleted just
            ' before, so no truncated file is left behind.
            Return m_BASE.ErrMsg004
        Catch excExcept As Exception
            '処理エラー発生時
            TxtDelete(TxtPath)
            ' Any other failure returns the generic message followed by the full exception text
            ' with its stack trace, so the caller can see where parsing or mapping failed.
            Return m_BASE.ErrMsg999 & vbNewLine & vbNewLine & excExcept.ToString
        Finally
            ' Runs on every exit, including the early returns, and empties whichever table was
            ' last assigned to TxtReadToDT.
            TxtReadToDT.Clear()
        End Try
        ' Reached only when the Try block ran to its end, so RetPath and RetKind are set only on
        ' success.
        RetPath = TxtPath
        RetKind = FileKind_Old
        Return ""
    End Function


    '空の2つ目のファイル
    Private Shared Function YahooMeisaiAdd(ByVal argPath As String, ByVal argKind As String, ByVal FileBase() As String, ByVal argDT As DataTable) As DataTable
        ' Joins the YAHOO or YAHOO_V2_8 main table with a companion file from the same folder;
        ' other kinds pass through untouched. The companion is parsed with the main file's
        ' delimiter, quote and header options, so both files must share them.
        Dim dt As New DataTable
        If argKind <> YAHOO AndAlso argKind <> YAHOO_V2_8 Then
            Return argDT
        End If
        Try
            Dim Kugiri As String = FileBase(3)
            Dim Kakomi As String = FileBase(4)
            Dim Midasi As String = FileBase(5)
            '指定されたファイルが含まれているディレクトリ内にあるファイルをループする
            Dim MeisaiPath As String
            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(argPath)
            ' YahooSubFileExist fully parses every other file in the folder to find the companion,
            ' so the time this takes grows with what the folder holds.
            MeisaiPath = YahooSubFileExist(argKind, argPath, fi.DirectoryName, Kugiri, Kakomi, Midasi)
            ' An empty MeisaiPath means no companion was found; the result is then a copy of the
            ' main table with no detail columns, and that is not treated as an error.
            If argKind = YAHOO Then
                '2つ目のファイルが同一Dirに存在する場合 Datatable取得
                If MeisaiPath <> "" Then
                    ' The companion is parsed into its own table, whose columns YahooCon_Main
                    ' appends under a prefix.
                    Dim dtMeisai As New DataTable
                    dtMeisai = TxtReadToDT(MeisaiPath, Kugiri, Kakomi, Midasi)
                    'Yahooの請求と明細のデータテーブルを連結する
                    dt = YahooCon_Main(argDT, dtMeisai)
                Else
                    '2つ目のファイルが無い場合 1つめのデータテーブルそのまま
                    dt = argDT.Copy
                End If
            ElseIf argKind = YAHOO_V2_8 Then
                ' Same flow as YAHOO, joined on YAHOO_V2_8_KEY by YahooV2_8Con_Main.
                If MeisaiPath <> "" Then
                    Dim dtMeisai As New DataTable
                    dtMeisai = TxtReadToDT(MeisaiPath, Kugiri, Kakomi, Midasi)
                    'Yahooの請求と明細のデータテーブルを連結する
                    dt = YahooV2_8Con_Main(argDT, dtMeisai)
                Else
                    '2つ目のファイルが無い場合 1つめのデータテーブルそのまま
                    dt = argDT.Copy
                End If

            End If
        Catch excExcept As Exception
            ' Rethrown so that Main's catch turns any failure here, such as an unreadable
            ' companion file, into its error message.
            Throw excExcept
        End Try
        Return dt
    End Function
    'Yahoo複数ファイルの場合、2つめのファイルの存在を確認
    Private Shared Function YahooSubFileExist(ByVal FormatVersion As String, ByVal SiteiFilePath As String, ByVal DirStr As String, _
                                ByVal Kugiri As String, ByVal Kakomi As String, ByVal Midasi As String) As String
        ' Returns the full path of the first other file in DirStr, in the order Directory.GetFiles
        ' lists them, whose first column name equals the kind's key ignoring case; returns "" when
        ' none does.
        Dim retpath As String
        Dim Files As String()
        Dim File As String
        Dim dt As New DataTable
        Try
            '指定されたファイルが含まれているディレクトリ内にあるファイルをループする
            retpath = ""
            ' GetFiles with only a path lists just that folder, not its sub-folders, so the
            ' companion must sit directly beside the main file.
            Files = System.IO.Directory.GetFiles(DirStr)
            For Each File In Files

                '指定されたファイル以外の判定
                If File = SiteiFilePath Then
                    Continue For
                End If
                'ファイル内容チェック
                dt = New DataTable
                Try
                    ' A file that fails to parse counts as an empty table and is passed over.
                    ' Parsing uses the requested kind's encoding rules, because TxtReadToDT reads
                    ' m_Kind.
                    dt = TxtReadToDT(File, Kugiri, Kakomi, Midasi)
                Catch excExcept As Exception   '2018/11/01
                    dt = New DataTable   '2018/11/01
                End Try

                If FormatVersion = YAHOO Then
                    If dt.Columns.Count > 0 Then
                        '判定（変更の可能性あり）
                        If dt.Columns(0).ToString.ToLower.Equals(BASE.YAHOO_KEY.ToLower) Then
                            retpath = File
                            Exit For
                        End If
                    End If
                ElseIf FormatVersion = YAHOO_V2_8 Then
                    If dt.Columns.Count > 0 Then
                        '判定（変更の可能性あり）
                        If dt.Columns(0).ToString.ToLower.Equals(BASE.YAHOO_V2_8_KEY.ToLower) Then
                            retpath = File
                            Exit For
                        End If
                    End If

                End If

            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return retpath
    End Function
    Private Shared Function YahooCon_Main(ByVal argMotoDT1 As DataTable, ByVal argMotoDT2 As DataTable) As DataTable
        ' Left outer join of the main rows to the companion rows on the YAHOO_KEY column. Output
        ' columns are the main columns followed by the companion columns prefixed with
        ' Midasi_Yahoo, so names cannot clash. A main row with three matches gives three rows
        ' repeating the main values; a main row with no match gives one row whose companion
        ' columns stay DBNull. The cost is main rows times companion rows.
        Dim dt As New DataTable
        Try
            Dim ctr As Integer
            Dim ctr2 As Integer
            Dim ctrCol As Integer
            Dim ctr2Col As Integer
            Dim hitCnt As Integer
            For ctrCol = 0 To argMotoDT1.Columns.Count - 1
                dt.Columns.Add(argMotoDT1.Columns(ctrCol).ToString)
            Next
            For ctr2Col = 0 To argMotoDT2.Columns.Count - 1
                dt.Columns.Add(BASE.Midasi_Yahoo & argMotoDT2.Columns(ctr2Col).ToString)
            Next
            ' drNew is prepared with the main values before the search, so the first match and the
            ' no-match case can both add it as is.
            Dim drNew As DataRow
            For ctr = 0 To argMotoDT1.Rows.Count - 1
                drNew = dt.NewRow
                For ctrCol = 0 To argMotoDT1.Columns.Count - 1
                    drNew(argMotoDT1.Columns(ctrCol).ToString) = argMotoDT1.Rows(ctr).Item(ctrCol)
                Next
                hitCnt = 0
                For ctr2 = 0 To argMotoDT2.Rows.Count - 1
                    ' Both tables must have a column named YAHOO_KEY or Item throws; the values
                    ' are compared as Objects with late binding, which for these parsed strings is
                    ' a string comparison.
                    If argMotoDT1.Rows(ctr).Item(BASE.YAHOO_KEY) = argMotoDT2.Rows(ctr2).Item(BASE.YAHOO_KEY) Then
                        ' The first match fills the row already prepared; each later match gets a
                        ' fresh row that repeats the main values.
                        If hitCnt = 0 Then
                            dt.Rows.Add(drNew)
                            For ctr2Col = 0 To argMotoDT2.Columns.Count - 1
                                dt.Rows(dt.Rows.Count - 1).Item(BASE.Midasi_Yahoo & argMotoDT2.Columns(ctr2Col).ToString) = argMotoDT2.Rows(ctr2).Item(ctr2Col)
                            Next
                        Else
                            drNew = dt.NewRow
                            For ctrCol = 0 To argMotoDT1.Columns.Count - 1
                                drNew(argMotoDT1.Columns(ctrCol).ToString) = argMotoDT1.Rows(ctr).Item(ctrCol)
                            Next
                            For ctr2Col = 0 To argMotoDT2.Columns.Count - 1
                                drNew(BASE.Midasi_Yahoo & argMotoDT2.Columns(ctr2Col).ToString) = argMotoDT2.Rows(ctr2).Item(ctr2Col)
                            Next
                            dt.Rows.Add(drNew)
                        End If
                        hitCnt = hitCnt + 1
                    End If
                Next
                ' With no match the main row is still kept, with empty companion columns.
                If hitCnt = 0 Then
                    dt.Rows.Add(drNew)
                End If
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function
    Private Shared Function YahooV2_8Con_Main(ByVal argMotoDT1 As DataTable, ByVal argMotoDT2 As DataTable) As DataTable
        ' Same join as YahooCon_Main, keyed on YAHOO_V2_8_KEY with the Midasi_Yahoo_V2_8 prefix;
        ' the two joins repeat the same steps and must be changed together to stay alike.
        Dim dt As New DataTable
        Try
            Dim ctr As Integer
            Dim ctr2 As Integer
            Dim ctrCol As Integer
            Dim ctr2Col As Integer
            Dim hitCnt As Integer
            For ctrCol = 0 To argMotoDT1.Columns.Count - 1
                dt.Columns.Add(argMotoDT1.Columns(ctrCol).ToString)
            Next
            For ctr2Col = 0 To argMotoDT2.Columns.Count - 1
                dt.Columns.Add(BASE.Midasi_Yahoo_V2_8 & argMotoDT2.Columns(ctr2Col).ToString)
            Next
            Dim drNew As DataRow
            For ctr = 0 To argMotoDT1.Rows.Count - 1
                drNew = dt.NewRow
                For ctrCol = 0 To argMotoDT1.Columns.Count - 1
                    drNew(argMotoDT1.Columns(ctrCol).ToString) = argMotoDT1.Rows(ctr).Item(ctrCol)
                Next
                hitCnt = 0
                For ctr2 = 0 To argMotoDT2.Rows.Count - 1
                    If argMotoDT1.Rows(ctr).Item(BASE.YAHOO_V2_8_KEY) = argMotoDT2.Rows(ctr2).Item(BASE.YAHOO_V2_8_KEY) Then
                        If hitCnt = 0 Then
                            dt.Rows.Add(drNew)
                            For ctr2Col = 0 To argMotoDT2.Columns.Count - 1
                                dt.Rows(dt.Rows.Count - 1).Item(BASE.Midasi_Yahoo_V2_8 & argMotoDT2.Columns(ctr2Col).ToString) = argMotoDT2.Rows(ctr2).Item(ctr2Col)
                            Next
                        Else
                            drNew = dt.NewRow
                            For ctrCol = 0 To argMotoDT1.Columns.Count - 1
                                drNew(argMotoDT1.Columns(ctrCol).ToString) = argMotoDT1.Rows(ctr).Item(ctrCol)
                            Next
                            For ctr2Col = 0 To argMotoDT2.Columns.Count - 1
                                drNew(BASE.Midasi_Yahoo_V2_8 & argMotoDT2.Columns(ctr2Col).ToString) = argMotoDT2.Rows(ctr2).Item(ctr2Col)
                            Next
                            dt.Rows.Add(drNew)
                        End If
                        hitCnt = hitCnt + 1
                    End If
                Next
                If hitCnt = 0 Then
                    dt.Rows.Add(drNew)
                End If
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function

    'eKesai形式
    Private Shared Function eKessaiCon_Main(ByVal argMotoArr As ArrayList, ByVal argKugiri As String, ByVal argKakomi As String) As DataTable
        ' Flattens record-typed lines into one line per G1×S1 pair. The first comma field of each
        ' line is its type, and a group is one C1, one H1 and the S1 and G1 lines that follow.
        ' Example: C1, H1, S1, S1, G1 produces two lines, each G1 + S1 + C1 + H1. Lines of other
        ' types are ignored, and the result is split into columns by eKessaiCon_Sub2.
        Dim argDA As New ArrayList
        Dim dt As New DataTable
        Dim argStr_C1 As String
        Dim Retarr As ArrayList
        Dim argStr_H1 As String
        Dim argStr_S1_ArryList As ArrayList
        Dim argStr_G1_ArryList As ArrayList
        Try
            Dim ctr As Integer
            Dim argStrBuff As String
            Dim astrBuff() As String

            argStr_C1 = ""
            argStr_H1 = ""
            Retarr = New ArrayList
            argStr_S1_ArryList = New ArrayList
            argStr_G1_ArryList = New ArrayList
            For ctr = 0 To argMotoArr.Count - 1
                argStrBuff = argMotoArr(ctr)
                astrBuff = argMotoArr(ctr).Split(",")
                ' A new C1 or H1 closes the current group only when it is complete (C1, H1, at
                ' least one S1 and at least one G1). When it is not complete nothing is cleared,
                ' so its S1 and G1 lines stay and join the next group.
                If argStr_C1 <> "" And argStr_H1 <> "" And argStr_S1_ArryList.Count <> 0 And argStr_G1_ArryList.Count <> 0 Then
                    ' C1 resets both header lines; the H1 branch below resets only H1, so later H1
                    ' blocks reuse the same C1.
                    If astrBuff(0) = "C1" Then
                        Retarr = eKessaiCon_Sub1(argStr_C1, argStr_H1, argStr_S1_ArryList, argStr_G1_ArryList)
                        For ctr2 As Integer = 0 To Retarr.Count - 1
                            argDA.Add(Retarr(ctr2))
                        Next
                        argStr_C1 = ""
                        argStr_H1 = ""
                        argStr_G1_ArryList.Clear()
                        argStr_S1_ArryList.Clear()
                        Retarr.Clear()
                    ElseIf astrBuff(0) = "H1" Then
                        Retarr = eKessaiCon_Sub1(argStr_C1, argStr_H1, argStr_S1_ArryList, argStr_G1_ArryList)
                        For ctr2 As Integer = 0 To Retarr.Count - 1
                            argDA.Add(Retarr(ctr2))
                        Next
                        argStr_H1 = ""
                        argStr_G1_ArryList.Clear()
                        argStr_S1_ArryList.Clear()
                        Retarr.Clear()
                    End If
                End If
                ' The current line is stored after the flush test, so the C1 or H1 that closed the
                ' old group opens the new one.
                If astrBuff(0) = "C1" Then
                    argStr_C1 = argStrBuff
                ElseIf astrBuff(0) = "H1" Then
                    argStr_H1 = argStrBuff
                ElseIf astrBuff(0) = "S1" Then
                    argStr_S1_ArryList.Add(argStrBuff)
                ElseIf astrBuff(0) = "G1" Then
                    argStr_G1_ArryList.Add(argStrBuff)
                End If
            Next
            ' The last group is flushed only if it is complete; an incomplete trailing group is
            ' dropped.
            If argStr_C1 <> "" And argStr_H1 <> "" And argStr_S1_ArryList.Count <> 0 And argStr_G1_ArryList.Count <> 0 Then
                Retarr = eKessaiCon_Sub1(argStr_C1, argStr_H1, argStr_S1_ArryList, argStr_G1_ArryList)
                For ctr2 As Integer = 0 To Retarr.Count - 1
                    argDA.Add(Retarr(ctr2))
                Next
            End If
            ' With no complete group argDA is empty and the table has no columns, which TxtImport
            ' takes as the signal to parse the file as plain text.
            dt = eKessaiCon_Sub2(argDA, argKugiri, argKakomi)
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function
    Private Shared Function eKessaiCon_Sub1(ByVal argStr_C1 As String, ByVal argStr_H1 As String, ByVal argStr_S1_ArryList As ArrayList, ByVal argStr_G1_ArryList As ArrayList) As ArrayList
        ' Joins with a literal comma, while eKessaiCon_Sub2 splits with the configured delimiter,
        ' so columns line up only when that delimiter is a comma. G1 fields come first, then S1,
        ' C1 and H1, and this order fixes the placeholder column numbers the mapping must use.
        ' Example: 2 G1 × 3 S1 gives 6 lines.
        Dim Retarr As New ArrayList
        Try
            For ctr1 As Integer = 0 To argStr_G1_ArryList.Count - 1
                For ctr2 As Integer = 0 To argStr_S1_ArryList.Count - 1
                    Retarr.Add(argStr_G1_ArryList(ctr1) & "," & argStr_S1_ArryList(ctr2) & "," & argStr_C1 & "," & argStr_H1)
                Next
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return Retarr
    End Function
    Private Shared Function eKessaiCon_Sub2(ByVal argDA As ArrayList, ByVal argKugiri As String, ByVal argKakomi As String) As DataTable
        ' Columns are named Midasi_Kari & 1..N from the first line's field count. A later line
        ' with more fields than that makes Rows.Add throw; fewer fields leave the remaining
        ' columns DBNull. No lines give a table with no columns.
        Dim dt As New DataTable
        Try
            Dim ctr As Integer
            Dim argStr() As String
            For ctr = 0 To argDA.Count - 1
                ' No tab check here, so an AMAZON tab switch never applies to these lines.
                argStr = StrSplit_Line(argDA(ctr), argKugiri, argKakomi, False)
                If ctr = 0 Then
                    For ctr2 As Integer = 1 To argStr.Length
                        dt.Columns.Add(BASE.Midasi_Kari & ReplaceNullValueAsString(ctr2, ""))
                    Next
                End If
                dt.Rows.Add(argStr)
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function

    '新システム
    Private Shared Function YUPA_STANDARD_ADD(ByVal argKind As String, ByVal argDT As DataTable) As DataTable
        ' For YUPA_STANDARD this builds a table with the same columns and imports every row in its
        ' current order, so the result is a copy; other kinds get the input table object itself.
        Dim dt As New DataTable
        dt = argDT.Clone
        If argKind <> YUPA_STANDARD Then
            Return argDT
        End If
        Try
            Dim ctr As Integer
            Dim drAdd As DataRow()
            ' An empty filter selects every row.
            drAdd = argDT.Select("")
            For ctr = 0 To drAdd.Count - 1
                dt.ImportRow(drAdd(ctr))
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function
    Private Shared Function YUPA_STANDARD_ADD2(ByVal argKind As String, ByVal argDT As DataTable) As DataTable
        ' Same copy for YUPA_STANDARD2 and YUPA_STANDARD3.
        Dim dt As New DataTable
        dt = argDT.Clone
        If argKind <> YUPA_STANDARD2 AndAlso argKind <> YUPA_STANDARD3 Then  'add 2014/04/06
            Return argDT
        End If
        Try
            Dim ctr As Integer
            Dim drAdd As DataRow()
            drAdd = argDT.Select("")
            For ctr = 0 To drAdd.Count - 1
                dt.ImportRow(drAdd(ctr))
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function
    'Amazon重複行削除
    Private Shared Function Amazon_RecRemove(ByVal argKind As String, ByVal argDT As DataTable) As DataTable
        ' Removes rows that repeat the previous row's AMAZON_KEY1 and AMAZON_KEY2 values and keeps
        ' the first of each run. Only adjacent repeats go: keys (A,1),(A,1),(B,1),(A,1) leave
        ' (A,1),(B,1),(A,1). The work is done on a copy. The original table is returned when the
        ' kind differs, a key column is missing or there are fewer than two rows.
        Dim dt As New DataTable
        dt = argDT.Copy
        If argKind <> AMAZON Then
            Return argDT
        End If
        Try
            Dim ctr As Integer
            Dim KeyStr1 As String = BASE.AMAZON_KEY1
            Dim KeyStr2 As String = BASE.AMAZON_KEY2
            If argDT.Columns.IndexOf(KeyStr1) = -1 _
            OrElse argDT.Columns.IndexOf(KeyStr2) = -1 Then
                Return argDT
            End If
            ' ctrMx follows the shrinking row count, and ctr advances only when nothing was
            ' removed, so each row of a run of equal rows is compared with the same kept row.
            Dim ctrMx As Integer = dt.Rows.Count
            If ctrMx < 2 Then
                Return argDT
            End If
            ctr = 1
            While ctr < ctrMx
                ' DBNull and Nothing compare as "", so an empty key equals a missing one.
                If ReplaceNullValueAsString(dt.Rows(ctr).Item(KeyStr1), "") = ReplaceNullValueAsString(dt.Rows(ctr - 1).Item(KeyStr1), "") _
                AndAlso ReplaceNullValueAsString(dt.Rows(ctr).Item(KeyStr2), "") = ReplaceNullValueAsString(dt.Rows(ctr - 1).Item(KeyStr2), "") Then
                    '重複行削除
                    dt.Rows.RemoveAt(ctr)
                    ctrMx = ctrMx - 1
                Else
                    ctr = ctr + 1
                End If
            End While
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function

    'ファイル形式設定取得
    Private Shared Function GetSettings() As Settings
        ' Deserializes the whole Settings object from YPRFC.xml. The file is opened with
        ' FileShare.ReadWrite so that another process holding it open for writing does not block
        ' the read. A malformed file makes Deserialize throw, and that reaches Main's general
        ' catch.
        Dim ser As New XmlSerializer(GetType(Settings))
        Dim fs As FileStream = Nothing
        Dim objReadSetting As Settings
        Try
            fs = New FileStream(My.Application.Info.DirectoryPath & "\" & XML_DI & SettingXML_Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            'ｼﾘｱﾗｲｽﾞ
            objReadSetting = DirectCast(ser.Deserialize(fs), Settings)
        Catch ex As Exception
            Throw ex
        Finally
            fs.Close()
        End Try
        Return objReadSetting
    End Function

    'ファイル区分設定取得
    Private Shared Function GetFileSetting(ByVal argKind As String) As String()
        ' Returns six strings, all starting as "": 0 MAPFILE, 1 COLCNT, 2 COLCNT_OLD, 3 KUGIRI, 4
        ' KAKOMI, 5 MIDASI. An absent child element leaves its slot "", which callers read as not
        ' configured (slot 0) or as zero through ReplaceNullValueAsLong (slots 1 and 2).
        Dim f(5) As String
        f(0) = ""
        f(1) = ""
        f(2) = ""
        f(3) = ""
        f(4) = ""
        f(5) = ""
        GetFileSetting = f
        Try
            Dim xDoc As New XmlDocument
            Dim xElement As XmlElement
            Dim oList As XmlNodeList
            Dim i As Integer
            ' The options file is loaded again on every call; FileKind_Henkan calls this up to
            ' five times per detection.
            xDoc.Load(My.Application.Info.DirectoryPath & "\" & XML_DI & SettingFileXML_Path)
            xElement = xDoc.DocumentElement
            ' GetElementsByTagName searches the whole document, so the first element named argKind
            ' at any depth is used; with no such element Item(0) is Nothing and the loop throws,
            ' which Main reports through its general catch.
            oList = xElement.GetElementsByTagName(argKind)
            ' Only direct children are read, matched by exact, case-sensitive name; a repeated
            ' child overwrites the earlier value.
            For i = 0 To oList.Item(0).ChildNodes.Count - 1
                If oList.Item(0).ChildNodes(i).Name = "MAPFILE" Then
                    f(0) = oList.Item(0).ChildNodes.Item(i).InnerText
                End If
                If oList.Item(0).ChildNodes(i).Name = "COLCNT" Then
                    f(1) = oList.Item(0).ChildNodes.Item(i).InnerText
                End If
                If oList.Item(0).ChildNodes(i).Name = "COLCNT_OLD" Then
                    f(2) = oList.Item(0).ChildNodes.Item(i).InnerText
                End If
                If oList.Item(0).ChildNodes(i).Name = "KUGIRI" Then
                    f(3) = oList.Item(0).ChildNodes.Item(i).InnerText
                End If
                If oList.Item(0).ChildNodes(i).Name = "KAKOMI" Then
                    f(4) = oList.Item(0).ChildNodes.Item(i).InnerText
                End If
                If oList.Item(0).ChildNodes(i).Name = "MIDASI" Then
                    f(5) = oList.Item(0).ChildNodes.Item(i).InnerText
                End If
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return f
    End Function

    'マッピング定義取得
    Private Shared Function GetMappings(ByVal argMappath As String) As XmlNodeList
        ' Returns every MAPPOS element in the given mapping file; a missing or malformed file
        ' throws.
        Try
            Dim xDoc As New XmlDocument
            Dim xElement As XmlElement
            xDoc.Load(argMappath)
            xElement = xDoc.DocumentElement
            GetMappings = xElement.GetElementsByTagName(MappingXML_Tag)
        Catch excExcept As Exception
            Throw excExcept
        End Try
    End Function

    'ﾌｧｲﾙ種別変換(変換元・変換先)
    Private Shared Function FileKind_Henkan(ByVal argKind As String, ByVal argColumns As Data.DataColumnCollection, ByVal argColCnt_New As Integer, ByVal argColCnt_Old As Integer) As String
        ' Decides which kind to convert from the parsed header: segColCnt is the column count and
        ' segColFirst the first column's name. Returns a kind name, YahooSiteiErr, or "" for no
        ' match. Counts pass through ReplaceNullValueAsLong, so a missing or non-numeric count
        ' becomes 0 and any column count passes a >= test against it; >= also lets a file carry
        ' extra trailing columns.
        Dim segColCnt As Integer, segColFirst As String
        Try
            segColCnt = argColumns.Count
            ' Item(0) needs at least one column, which Main checks before calling.
            segColFirst = argColumns.Item(0).ToString
            Select Case argKind
                ' Either convenience kind may be requested; the first column name alone picks
                ' which one, and the column count must then reach that kind's COLCNT_OLD.
                Case RAKUTEN_CONVENIENCE, RAKUTEN_CONVENIENCE_PAY

                    Dim f_r_c() As String
                    Dim f_r_cp() As String

                    f_r_c = GetFileSetting(RAKUTEN_CONVENIENCE)
                    f_r_cp = GetFileSetting(RAKUTEN_CONVENIENCE_PAY)

                    If segColFirst = BASE.RAKUTEN_CONVENIENCE_SIKIBETU Then
                        If segColCnt >= ReplaceNullValueAsLong(f_r_c(2), 0) Then
                            Return RAKUTEN_CONVENIENCE
                        Else
                            Return ""
                        End If
                    ElseIf segColFirst = BASE.RAKUTEN_CONVENIENCE_PAY_SIKIBETU Then
                        If segColCnt >= ReplaceNullValueAsLong(f_r_cp(2), 0) Then
                            Return RAKUTEN_CONVENIENCE_PAY
                        Else
                            Return ""
                        End If
                    Else
                        Return ""
                    End If

                ' Any kind of this group may be requested, and the first column name picks the
                ' member. A RAKUTEN_TSUJO_SIKIBETU first column falls back to RAKUTEN_OKURIJO when
                ' the count is below TSUJO's COLCNT_OLD but exactly equals OKURIJO's COLCNT: with
                ' 100 and 40 configured, a 40-column file is OKURIJO and a 60-column file is
                ' unknown.
                Case RAKUTEN_TSUJO, RAKUTEN_KYODO, RAKUTEN_AUCTION, RAKUTEN_OKURIJO, RAKUTEN_PAY

                    Dim f_r_t() As String
                    Dim f_r_k() As String
                    Dim f_r_a() As String
                    Dim f_r_o() As String
                    Dim f_r_py() As String

                    f_r_t = GetFileSetting(RAKUTEN_TSUJO)
                    f_r_k = GetFileSetting(RAKUTEN_KYODO)
                    f_r_a = GetFileSetting(RAKUTEN_AUCTION)
                    f_r_o = GetFileSetting(RAKUTEN_OKURIJO)
                    f_r_py = GetFileSetting(RAKUTEN_PAY)

                    If segColFirst = BASE.RAKUTEN_TSUJO_SIKIBETU Then
                        If segColCnt >= ReplaceNullValueAsLong(f_r_t(2), 0) Then
                            Return RAKUTEN_TSUJO
                        ElseIf segColCnt = ReplaceNullValueAsLong(f_r_o(1), 0) Then
                            Return RAKUTEN_OKURIJO
                        Else
                            Return ""
                        End If
                    ElseIf segColFirst = BASE.RAKUTEN_KYODO_SIKIBETU Then
                        If segColCnt >= ReplaceNullValueAsLong(f_r_k(2), 0) Then
                            Return RAKUTEN_KYODO
                        Else
                            Return ""
                        End If
                    ElseIf segColFirst = BASE.RAKUTEN_AUCTION_SIKIBETU Then
                        If segColCnt >= ReplaceNullValueAsLong(f_r_a(2), 0) Then
                            Return RAKUTEN_AUCTION
                        Else
                            Return ""
                        End If
                    ElseIf segColFirst = BASE.RAKUTEN_PAY_SIKIBETU Then
                        If segColCnt >= ReplaceNullValueAsLong(f_r_py(2), 0) Then
                            Return RAKUTEN_PAY
                        Else
                            Return ""
                        End If
                    Else
                        Return ""
                    End If
                ' These two kinds are told apart only by exact column count, testing EKESSAI's
                ' COLCNT first; if both are configured equal the file is always EKESSAI. When
                ' EKESSAI was requested, the count is that of the table TxtImport flattened.
                Case EKESSAI, EKESSAI_PCS
                    Dim f_e() As String
                    Dim f_ep() As String
                    f_e = GetFileSetting(EKESSAI)
                    f_ep = GetFileSetting(EKESSAI_PCS)
                    '項目数判定(ekessai)
                    If segColCnt = ReplaceNullValueAsLong(f_e(1), 0) Then
                        Return EKESSAI
                    ElseIf segColCnt = ReplaceNullValueAsLong(f_ep(1), 0) Then
                        Return EKESSAI_PCS
                    Else
                        Return ""   '新形式があれば "" をだす
                    End If
                ' The key is compared ignoring case; the key with too few columns yields the
                ' sentinel rather than "", so Main can report a short file separately.
                Case YAHOO
                    If segColCnt >= argColCnt_Old AndAlso segColFirst.ToLower.Equals(BASE.YAHOO_KEY.ToLower) Then
                        Return argKind
                    ElseIf segColFirst.ToLower.Equals(BASE.YAHOO_KEY.ToLower) Then
                        Return YahooSiteiErr
                    Else
                        Return ""
                    End If
                ' YAHOO_V2_8 has no column-count check; only the key in the first column matters.
                Case YAHOO_V2_8
                    If segColFirst.ToLower.Equals(BASE.YAHOO_V2_8_KEY.ToLower) Then
                        Return argKind
                    Else
                        Return ""
                    End If
                ' Needs both enough columns and AMAZON_KEY1, ignoring case, as the first column;
                ' Amazon_RecRemove later looks that key column up by name.
                Case AMAZON
                    If segColCnt >= argColCnt_Old AndAlso segColFirst.ToLower.Equals(BASE.AMAZON_KEY1.ToLower) Then
                        Return argKind
                    Else
                        Return ""
                    End If
                ' The kind's own COLCNT_OLD is read again here; it equals what Main passed in
                ' argColCnt_Old, since FileBase was loaded for this kind.
                Case ITTAI_MT
                    Dim f_e() As String
                    f_e = GetFileSetting(ITTAI_MT)
                    '項目数判定(一戸建支店)
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return ITTAI_MT
                    Else
                        Return ""   '新形式があれば "" をだす
                    End If
                Case YUPA_STANDARD
                    Dim f_e() As String
                    f_e = GetFileSetting(YUPA_STANDARD)
                    '項目数判定
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return YUPA_STANDARD
                    Else
                        Return ""   '新形式があれば "" をだす
                    End If
                Case YUPA_STANDARD2
                    Dim f_e() As String
                    f_e = GetFileSetting(YUPA_STANDARD2)
                    '項目数判定
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return YUPA_STANDARD2
                    Else
                        Return ""   '新形式があれば "" をだす
                    End If
                Case YUPA_STANDARD3
                    Dim f_e() As String
                    f_e = GetFileSetting(YUPA_STANDARD3)
                    '項目数判定
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return YUPA_STANDARD3
                    Else
                        Return ""   '新形式があれば "" をだす
                    End If

                ' Any other kind, BIDDERS included, is accepted as requested when it has at least
                ' COLCNT_OLD columns.
                Case Else
                    If segColCnt >= argColCnt_Old Then
                        Return argKind
                    Else
                        Return ""
                    End If
            End Select
        Catch excExcept As Exception
            ' Throw on its own rethrows with the original stack trace kept.
            Throw
        End Try
    End Function

    'ファイル種別変換(変換元・変換先)
    Private Shared Function FileKind_Henkan_Kobetsu(ByVal argKind As String, ByVal argColumns As Data.DataColumnCollection, ByVal argColCnt_New As Integer, ByVal argColCnt_Old As Integer, ByVal argPath As String, ByRef FromTxtDT As DataTable, ByVal FileBase() As String) As String
        ' Second detection pass for the YUPA kinds: re-reads the file as UTF-8 with
        ' TxtImport_Kobetsu and stores the new table in FromTxtDT, which is ByRef, so the caller's
        ' table is replaced even when the check fails. The count test is the same as in
        ' FileKind_Henkan, now applied to the re-read table.
        Dim segColCnt As Integer
        Dim retstr As String = ""
        Try
            segColCnt = argColumns.Count
            Select Case argKind
                Case YUPA_STANDARD
                    'ゆう新規
                    FromTxtDT = TxtImport_Kobetsu(argPath, argKind, FileBase)
                    segColCnt = FromTxtDT.Columns.Count
                    Dim f_e() As String
                    f_e = GetFileSetting(YUPA_STANDARD)
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return YUPA_STANDARD
                    Else
                        Return ""
                    End If
                Case YUPA_STANDARD2
                    'ゆう新規
                    FromTxtDT = TxtImport_Kobetsu(argPath, argKind, FileBase)
                    segColCnt = FromTxtDT.Columns.Count
                    Dim f_e() As String
                    f_e = GetFileSetting(YUPA_STANDARD2)
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return YUPA_STANDARD2
                    Else
                        Return ""
                    End If
                Case YUPA_STANDARD3
                    'ゆう新規
                    FromTxtDT = TxtImport_Kobetsu(argPath, argKind, FileBase)
                    segColCnt = FromTxtDT.Columns.Count
                    Dim f_e() As String
                    f_e = GetFileSetting(YUPA_STANDARD3)
                    If segColCnt >= ReplaceNullValueAsLong(f_e(2), 0) Then
                        Return YUPA_STANDARD3
                    Else
                        Return ""
                    End If
                ' Main calls this only for the three YUPA kinds; this branch uses the column count
                ' of the table passed in.
                Case Else
                    If segColCnt >= argColCnt_Old Then
                        Return argKind
                    Else
                        Return ""
                    End If
            End Select
        Catch excExcept As Exception
            Throw
        End Try
    End Function

    'ﾃｷｽﾄ→DT変換
    Private Shared Function TxtImport(ByVal argPath As String, ByVal argKind As String, ByVal FileBase() As String) As DataTable
        ' Parses the input with the kind's delimiter (slot 3), quote (slot 4) and header flag
        ' (slot 5). Only a requested EKESSAI goes through the record-type flattening first,
        ' reading raw lines. When no complete group exists, the file is parsed as plain delimited
        ' text instead. EKESSAI_PCS always takes the plain path.
        Dim txtImportDT As New DataTable
        Try
            Dim Kugiri As String = FileBase(3)
            Dim Kakomi As String = FileBase(4)
            Dim Midasi As String = FileBase(5)

            If argKind = EKESSAI Then
                Dim txtImportDA As ArrayList = TxtReadToDA(argPath)
                txtImportDT = eKessaiCon_Main(txtImportDA, Kugiri, Kakomi)
                If txtImportDT.Columns.Count = 0 Then
                    txtImportDT = TxtReadToDT(argPath, Kugiri, Kakomi, Midasi)
                End If
            Else
                txtImportDT = TxtReadToDT(argPath, Kugiri, Kakomi, Midasi)
            End If
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return txtImportDT
    End Function

    'ﾃｷｽﾄ→DT変換 Kobetsu追加
    Private Shared Function TxtImport_Kobetsu(ByVal argPath As String, ByVal argKind As String, ByVal FileBase() As String) As DataTable
        ' Same as TxtImport's plain path, but TxtReadToDT_Kobetsu always decodes UTF-8 with no
        ' detection.
        Dim txtImportDT As New DataTable
        Try
            Dim Kugiri As String = FileBase(3)
            Dim Kakomi As String = FileBase(4)
            Dim Midasi As String = FileBase(5)
            txtImportDT = TxtReadToDT_Kobetsu(argPath, Kugiri, Kakomi, Midasi)
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return txtImportDT
    End Function

    'ﾃｷｽﾄ→DT変換
    Private Shared Function TxtReadToDT(ByVal argPath As String, ByVal argKugiri As String, ByVal argKakomi As String, _
                                ByVal argMidasi As String) As DataTable
        ' Parses one delimited file into a table of string columns. With header flag "1" the first
        ' line names the columns and StrSplit_All parses the rest as one text, so quoted fields
        ' may span lines; otherwise each physical line is a row with placeholder column names. The
        ' encoding depends on m_Kind, the requested kind, not on the file passed in.
        TxtReadToDT = New DataTable
        Dim ctr As Integer
        ctr = 0
        Dim fs As FileStream = Nothing
        Try
            ' Opened with FileShare.ReadWrite so that a file still open in another program can be
            ' read.
            fs = New FileStream(argPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As StreamReader = Nothing
            'Amazon用処理
            If m_Kind = AMAZON Then
                Dim fs2 As New FileStream(argPath, FileMode.Open, FileAccess.Read)
                Dim bs As Byte()
                'ｶｳﾝﾄ避け
                ReDim bs(CInt(fs2.Length - 1))

                fs2.Read(bs, 0, fs2.Length)
                fs2.Close()
                GetCode(bs)

                If m_encode = True Then     'utf8の場合
                    sr = New StreamReader(fs, System.Text.Encoding.UTF8)
                Else
                    sr = New StreamReader(fs, System.Text.Encoding.GetEncoding("Shift_JIS"))
                End If
                m_encode = False
            Else
                ' Other kinds start with Encoding.Default, whose code page depends on the machine
                ' and runtime.
                sr = New StreamReader(fs, System.Text.Encoding.Default)
            End If


            ' add start 2014/04/06 -----------------------------------
            If m_Kind = YUPA_STANDARD2 OrElse m_Kind = YUPA_STANDARD3 Then
                ' YUPA_STANDARD2/3: the same byte vote runs on top of the default reader, and only
                ' a UTF-8 result replaces it. The default reader has read nothing yet, so swapping
                ' readers over the same stream loses no data.
                Dim fs2 As New FileStream(argPath, FileMode.Open, FileAccess.Read)
                Dim bs As Byte()
                'ｶｳﾝﾄ避け
                ReDim bs(CInt(fs2.Length - 1))

                fs2.Read(bs, 0, bs.Length)
                fs2.Close()
                GetCode(bs)
                If m_encode = True Then     'utf8の場合
                    sr = New StreamReader(fs, System.Text.Encoding.UTF8)
                    m_encode = False
                End If
            End If
            ' add end   2014/04/06 -----------------------------------


            Dim strArrayRead() As String
            ' Header mode. Commas and $ are stripped from header names because OutPutFile splits
            ' mapping entries on commas and reads $text$ as a literal, so such names could not be
            ' referenced. A repeated name becomes Midasi_Kari plus its 1-based position: a second
            ' "Tel" in position 4 becomes Midasi_Kari & "4".
            If argMidasi = "1" Then    '見出しあり
                ' The tab check lets an AMAZON header switch the divider to tab, and StrSplit_All
                ' keeps using tab through m_AmazonTabFlg.
                strArrayRead = StrSplit_Line(sr.ReadLine, argKugiri, argKakomi, True)
                For i As Integer = 0 To strArrayRead.Length - 1
                    If (TxtReadToDT.Columns.IndexOf(ReplaceNullValueAsString(Replace(Replace(strArrayRead(i), ",", ""), "$", ""), "")) = -1) Then
                        TxtReadToDT.Columns.Add(ReplaceNullValueAsString(Replace(Replace(strArrayRead(i), ",", ""), "$", ""), ""))
                    Else
                        TxtReadToDT.Columns.Add(BASE.Midasi_Kari & ReplaceNullValueAsString(i + 1, ""))
                    End If
                Next
                ' StrSplit_All returns a copy holding the rows; the table built above only
                ' supplies the columns.
                TxtReadToDT = StrSplit_All(sr.ReadToEnd, argKugiri, argKakomi, TxtReadToDT)
            Else        '見出し無し（仮見出し）
                ' No header: the first line fixes the column count, named Midasi_Kari & 1..N. A
                ' later line with more fields makes Rows.Add throw, while fewer fields leave
                ' DBNull. An empty file gives a table with no columns.
                Dim strErrAdd() As String
                Do While sr.Peek() <> -1
                    strErrAdd = StrSplit_Line(sr.ReadLine, argKugiri, argKakomi, True)
                    If ctr = 0 Then
                        For i As Integer = 1 To strErrAdd.Length
                            TxtReadToDT.Columns.Add(BASE.Midasi_Kari & ReplaceNullValueAsString(i, ""))
                        Next
                    End If
                    TxtReadToDT.Rows.Add(strErrAdd)
                    ctr = ctr + 1
                Loop
            End If
            sr.Close()
        Catch excExcept As Exception
            Throw excExcept
        Finally
            ' The FileStream is closed here even when parsing fails; the StreamReader is closed
            ' only on the success path.
            If Not fs Is Nothing Then fs.Close()
        End Try
        Return TxtReadToDT
    End Function

    'ﾃｷｽﾄ→DT変換 Kobetsu追加
    Private Shared Function TxtReadToDT_Kobetsu(ByVal argPath As String, ByVal argKugiri As String, ByVal argKakomi As String, _
                                ByVal argMidasi As String) As DataTable
        ' Same parsing as TxtReadToDT with UTF-8 fixed and no AMAZON or YUPA detection; the header
        ' and placeholder rules match, so the two passes over a YUPA file name their columns the
        ' same way.
        Dim TxtReadToDT As New DataTable
        Dim ctr As Integer
        ctr = 0
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(argPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As StreamReader = Nothing
            'Ｙーパック用処理
            sr = New StreamReader(fs, System.Text.Encoding.GetEncoding("UTF-8"))
            Dim strArrayRead() As String
            If argMidasi = "1" Then    '見出しあり
                strArrayRead = StrSplit_Line(sr.ReadLine, argKugiri, argKakomi, True)
                For i As Integer = 0 To strArrayRead.Length - 1
                    If (TxtReadToDT.Columns.IndexOf(ReplaceNullValueAsString(Replace(Replace(strArrayRead(i), ",", ""), "$", ""), "")) = -1) Then
                        TxtReadToDT.Columns.Add(ReplaceNullValueAsString(Replace(Replace(strArrayRead(i), ",", ""), "$", ""), ""))
                    Else
                        TxtReadToDT.Columns.Add(BASE.Midasi_Kari & ReplaceNullValueAsString(i + 1, ""))
                    End If
                Next
                TxtReadToDT = StrSplit_All(sr.ReadToEnd, argKugiri, argKakomi, TxtReadToDT)
            Else        '見出し無し（仮見出し）
                Dim strErrAdd() As String
                Do While sr.Peek() <> -1
                    strErrAdd = StrSplit_Line(sr.ReadLine, argKugiri, argKakomi, True)
                    If ctr = 0 Then
                        For i As Integer = 1 To strErrAdd.Length
                            TxtReadToDT.Columns.Add(BASE.Midasi_Kari & ReplaceNullValueAsString(i, ""))
                        Next
                    End If
                    TxtReadToDT.Rows.Add(strErrAdd)
                    ctr = ctr + 1
                Loop
            End If
            sr.Close()
        Catch excExcept As Exception
            Throw excExcept
        Finally
            If Not fs Is Nothing Then fs.Close()
        End Try
        Return TxtReadToDT
    End Function

    'ﾃｷｽﾄ→DT変換
    Private Shared Function TxtReadToDA(ByVal argPath As String) As ArrayList
        ' Returns each line as read with Encoding.Default, line breaks removed, for
        ' eKessaiCon_Main; no splitting or quote handling happens here.
        TxtReadToDA = New ArrayList
        Try
            Dim fs As New FileStream(argPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As New StreamReader(fs, System.Text.Encoding.Default)
            Do While sr.Peek() <> -1
                TxtReadToDA.Add(sr.ReadLine)
            Loop
            sr.Close()
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return TxtReadToDA
    End Function

    'Txt作成処理
    Private Shared Sub TxtMake(ByVal argPath As String)
        ' Leaves an empty file at argPath, deleting any existing one. OutPutFile opens in append
        ' mode, so this step is what makes the output start from nothing.
        Try
            '存在すれば削除
            If File.Exists(argPath) = True Then
                File.Delete(argPath)
            End If
            'Fileの存在確認後作成
            Dim sw = File.Create(argPath)
            'Close
            sw.Close()
        Catch excExcept As Exception
            Throw excExcept
        End Try

    End Sub

    'Txtオブジェクト削除
    Private Shared Sub TxtDelete(ByVal argPath As String)
        ' Cleanup called from Main's catch blocks; its own errors are swallowed so that the
        ' original error message is still returned.
        Try
            If File.Exists(argPath) = True Then
                File.Delete(argPath)
            End If
        Catch excExcept As Exception
            '例外処理は何もしない
        End Try
    End Sub

    'Txt出力処理
    Private Shared Sub OutPutFile(ByVal argKind As String, ByVal argDT As DataTable, ByVal argOutPath As String, ByVal argMapPath As String)
        ' Writes an optional header and then one line per row, in the order of the first MAPPOS
        ' element's children: a child's name is the header text, and its InnerText lists what to
        ' concatenate. Output is UTF-8 for AMAZON and Shift_JIS otherwise, appended to the file
        ' that TxtMake created.
        Dim sb As New System.Text.StringBuilder
        'Amazon用処理修正 2013/01/15(utf8 ⇒ sjis)
        Dim enc As System.Text.Encoding = Nothing
        If argKind = AMAZON Then
            enc = System.Text.Encoding.UTF8
        Else
            enc = System.Text.Encoding.GetEncoding("Shift_JIS")
        End If
        ' Created before the Try, so the Finally that closes it covers every exit inside the Try,
        ' Exit Sub included.
        Dim sw As New StreamWriter(argOutPath, True, enc)

        ' Per-row flags set while earlier mapping columns are written and passed to
        ' KobetsuHosei_Ato for the columns after them, so a flag affects only columns that come
        ' after its source column in the mapping. They are cleared after each row.
        Dim blnKyoDou_flg As Boolean = False       '200110 add
        Dim yuubin_flg As Boolean = False
        Dim rakuten_pay_flg As Boolean = False
        Try
            Dim xnlMapList As XmlNodeList
            Dim i As Integer
            Dim j As Integer
            Dim s As String
            Dim KoumokuKugiri As String
            Dim z As Integer
            Dim str As String
            Dim tmp() As String
            '正常処理判断
            xnlMapList = GetMappings(argMapPath)
            ' For YUPA_STANDARD2/3 the caller's YupaMidasi overrides the header setting on the
            ' Shared BASE object; the change lasts until the next Main reloads the settings.
            If argKind = YUPA_STANDARD2 OrElse argKind = YUPA_STANDARD3 Then
                BASE.ExportFile_MIDASI = m_Yupa
            End If
            ' Header line: each mapping child's element name is quoted and separated by StrAppend,
            ' and the last one ends the line.
            If BASE.ExportFile_MIDASI = "1" Then
                '見出し作り
                For i = 0 To xnlMapList(0).ChildNodes.Count - 1
                    If i < xnlMapList(0).ChildNodes.Count - 1 Then
                        sb = StrAppend(sb, xnlMapList(0).ChildNodes(i).Name, "0", "0")
                    Else
                        sb = StrAppend(sb, xnlMapList(0).ChildNodes(i).Name, "0", "1")
                    End If
                Next
                sw.Write(sb.ToString)
                sb = New Text.StringBuilder
            End If
            For j = 0 To argDT.Rows.Count - 1
                ' With the header option on for YUPA_STANDARD2/3 the table's first row is not
                ' written. When it is the only row the sub ends here, and the Finally still closes
                ' the file.
                If argKind = YUPA_STANDARD2 OrElse argKind = YUPA_STANDARD3 Then
                    If BASE.ExportFile_MIDASI = "1" Then
                        If j = 0 Then
                            j = j + 1
                            If j > argDT.Rows.Count - 1 Then Exit Sub
                        End If
                    End If
                End If
                KoumokuKugiri = "0" ' 初期化
                ' KoumokuKugiri switches to "1" only for the last mapping child, so exactly that
                ' column ends the line.
                For i = 0 To xnlMapList(0).ChildNodes.Count - 1
                    If i = xnlMapList(0).ChildNodes.Count - 1 Then
                        KoumokuKugiri = "1"
                    End If
                    ' InnerText is a comma list of parts joined with nothing between them: $text$
                    ' is literal text, and any other part names a table column whose null value
                    ' becomes "". A part naming no column is skipped without error. Example:
                    ' "$A-$,c1,c2" with c1 "12" and c2 "34" gives "A-1234".
                    s = xnlMapList(0).ChildNodes(i).InnerText
                    str = ""
                    If s <> "" Then
                        ' Split with no quote character and no tab check, so a literal cannot
                        ' contain a comma.
                        tmp = StrSplit_Line(s, ",", "", False)
                        For z = 0 To tmp.Count - 1
                            If Mid(tmp(z), 1, 1) = "$" AndAlso Mid(tmp(z), tmp(z).Length, 1) = "$" Then
                                str = str & Mid(tmp(z), 2, tmp(z).Length - 2)
                            ElseIf argDT.Columns.IndexOf(tmp(z)) <> -1 Then
                                str = str & ReplaceNullValueAsString(argDT.Rows(j).Item(tmp(z)), "")
                            End If
                        Next
                    End If
                    '条件によって個別処理を行う Mail 20121112
                    ''''額面変換等・個別補正 ************************************
                    If argKind = RAKUTEN_CONVENIENCE OrElse argKind = RAKUTEN_CONVENIENCE_PAY Then
                        If xnlMapList(0).ChildNodes(i).Name = "お客様指定配送種類" Then
                            If str.IndexOf("コンビニ") <> -1 Then   '楽天コンビニ
                                blnKyoDou_flg = True
                            ElseIf str.IndexOf("郵便局") <> -1 Then   '楽天郵便局
                                yuubin_flg = True
                            End If
                        End If
                    End If
                    ' For RAKUTEN_PAY and RAKUTEN_CONVENIENCE_PAY a "1" anywhere in this value
                    ' sets rakuten_pay_flg. It is set before KobetsuHosei_Ato runs for this same
                    ' column, so that column already sees it as rakuten_okihai_flg.
                    If argKind = RAKUTEN_PAY OrElse argKind = RAKUTEN_CONVENIENCE_PAY Then
                        If xnlMapList(0).ChildNodes(i).Name = "コンビニ等受取判別フラグ" Then    '「コンビニ等受取判別フラグ」で判定　20141208  
                            If str.IndexOf("1") <> -1 Then
                                rakuten_pay_flg = True
                            End If
                        End If
                    End If
                    ' Corrections receive the assembled value and the output column's element
                    ' name, so KobetsuHosei_Ato's rules key on output column names, not input
                    ' ones.
                    str = KobetsuHosei_Ato(argKind, xnlMapList(0).ChildNodes(i).Name, str, blnKyoDou_flg, yuubin_flg, rakuten_pay_flg) '個別補正（後）
                    ' StrAppend trims the value, quotes it and adds the delimiter or, for the last
                    ' column, a line break.
                    sb = StrAppend(sb, str, "0", KoumokuKugiri)
                Next
                sw.Write(sb.ToString)
                sb = New Text.StringBuilder
                blnKyoDou_flg = False
                yuubin_flg = False
                rakuten_pay_flg = False
            Next
        Catch excExcept As Exception
            Throw excExcept
        Finally
            sw.Close()
        End Try
    End Sub

    '額面変換等・個別補正（前）
    Private Shared Function KobetsuHosei_Mae(ByVal argKind As String, ByVal argDT As DataTable) As DataTable
        ' Row-level corrections on a copy of the table, before mapping. For the RAKUTEN_ kinds it
        ' normalises delivery method, placement, payment, cool type, date padding and time codes;
        ' for YAHOO it reformats the requested date and time; for AMAZON it trims the scheduled
        ' date to digits. Other kinds pass through unchanged. OutPutFile's mapping reads the
        ' values set here.
        Dim dt As New DataTable
        dt = argDT.Copy

        Dim field_str As String = ""
        ' These flags live outside the row loop: blnRakkyu and blnYuubinkyoku are set only for the
        ' convenience kinds and stay False otherwise, and blnOki is reassigned only when neither
        ' pickup flag is set, so on a pickup row it keeps the previous row's value.
        Dim blnRakkyu As Boolean = False
        Dim blnYuubinkyoku As Boolean = False

        '20141201 mod 局区分追加
        Dim blnOki As Boolean = False   '200110 add
        Try
            Dim ctr As Integer
            For ctr = 0 To dt.Rows.Count - 1
                '-------------------------------------------
                '   楽天
                '-------------------------------------------
                Select Case argKind
                    Case RAKUTEN_TSUJO, RAKUTEN_KYODO, RAKUTEN_AUCTION, RAKUTEN_OKURIJO, RAKUTEN_CONVENIENCE, RAKUTEN_PAY, RAKUTEN_CONVENIENCE_PAY

                        ' For the convenience kinds 配送方法 must exist, since it is read without a
                        ' column check. Its value is reduced to "コンビニ", "郵便局" or "", which sets
                        ' the pickup flags for the rest of this row.
                        If argKind = RAKUTEN_CONVENIENCE OrElse argKind = RAKUTEN_CONVENIENCE_PAY Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("配送方法"), "")
                            If field_str.IndexOf("コンビニ受取") <> -1 Then   '楽天コンビニ
                                dt.Rows(ctr).Item("配送方法") = "コンビニ"
                                blnRakkyu = True
                                blnYuubinkyoku = False
                            ElseIf field_str.IndexOf("郵便局受取") <> -1 Then   '楽天郵便局
                                dt.Rows(ctr).Item("配送方法") = "郵便局"
                                blnYuubinkyoku = True
                                blnRakkyu = False
                            Else
                                dt.Rows(ctr).Item("配送方法") = ""  '楽天配送方法からコンビニ、郵便局削除 20140911
                                blnRakkyu = False
                                blnYuubinkyoku = False
                            End If
                        End If

                        '楽天置き配
                        If blnRakkyu = False And blnYuubinkyoku = False Then
                            If dt.Columns.Contains("置き配フラグ") Then
                                field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("置き配フラグ"), "")
                                If field_str = "1" Or field_str = "01" Then
                                    blnOki = True
                                Else
                                    dt.Rows(ctr).Item("置き配フラグ") = ""
                                    blnOki = False
                                End If
                            Else
                                blnOki = False
                            End If
                        End If

                        ' Without the placement flag the placement location is blanked, so no
                        ' location is exported for such rows.
                        If blnOki = False Then
                            If dt.Columns.Contains("置き配場所") Then
                                dt.Rows(ctr).Item("置き配場所") = ""
                            End If
                        End If

                        '決済方法
                        If argDT.Columns.IndexOf("決済方法") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("決済方法"), "")
                            If blnRakkyu Then
                                dt.Rows(ctr).Item("決済方法") = "コンビニ"
                            ElseIf blnYuubinkyoku Then
                                dt.Rows(ctr).Item("決済方法") = "郵便局"
                            ElseIf field_str.IndexOf("代金引換") <> -1 OrElse field_str.IndexOf("代引") <> -1 OrElse field_str.IndexOf("コレクト") <> -1 Then
                                dt.Rows(ctr).Item("決済方法") = "代引"
                            Else
                                dt.Rows(ctr).Item("決済方法") = "元払"
                            End If
                        End If

                        '楽天支払い方法名
                        If argDT.Columns.IndexOf("支払方法名") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("支払方法名"), "")
                            If blnRakkyu Then
                                dt.Rows(ctr).Item("支払方法名") = "コンビニ"
                            ElseIf blnYuubinkyoku Then
                                dt.Rows(ctr).Item("支払方法名") = "郵便局"
                            ElseIf field_str.IndexOf("代金引換") <> -1 OrElse field_str.IndexOf("代引") <> -1 OrElse field_str.IndexOf("コレクト") <> -1 Then
                                dt.Rows(ctr).Item("支払方法名") = "代引"
                            Else
                                dt.Rows(ctr).Item("支払方法名") = "元払"
                            End If
                        End If

                        '配送区分
                        If argKind = RAKUTEN_OKURIJO Then
                            If argDT.Columns.IndexOf("配送区分") <> -1 Then
                                field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("配送区分"), "")
                                If field_str.IndexOf("冷蔵") <> -1 OrElse field_str.IndexOf("チルド") <> -1 Then
                                    dt.Rows(ctr).Item("配送区分") = "チルド"
                                ElseIf field_str.IndexOf("冷凍") <> -1 Then
                                    dt.Rows(ctr).Item("配送区分") = "冷凍"
                                Else
                                    dt.Rows(ctr).Item("配送区分") = ""
                                End If
                            End If
                        Else
                            If argDT.Columns.IndexOf("配送区分") <> -1 Then
                                field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("配送区分"), "")
                                If blnRakkyu Then
                                    dt.Rows(ctr).Item("配送区分") = ""
                                ElseIf blnYuubinkyoku Then
                                    dt.Rows(ctr).Item("配送区分") = ""
                                Else
                                    If field_str = "2" Then
                                        dt.Rows(ctr).Item("配送区分") = "チルド"
                                    ElseIf field_str = "3" Then
                                        dt.Rows(ctr).Item("配送区分") = "冷凍"
                                    Else
                                        dt.Rows(ctr).Item("配送区分") = ""
                                    End If
                                End If
                            End If
                        End If

                        'お届け日（月）小細工No2
                        If argDT.Columns.IndexOf("お届け日（月）") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("お届け日（月）"), "")
                            If field_str.Length = 1 Then
                                dt.Rows(ctr).Item("お届け日（月）") = "0" & field_str
                            End If
                        End If

                        'お届け日（日）小細工No2
                        If argDT.Columns.IndexOf("お届け日（日）") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("お届け日（日）"), "")
                            If field_str.Length = 1 Then
                                dt.Rows(ctr).Item("お届け日（日）") = "0" & field_str
                            End If
                        End If

                        'お届け時間 小細工No1
                        If argKind = RAKUTEN_OKURIJO Then
                            If argDT.Columns.IndexOf("お届け時間") <> -1 Then
                                field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("お届け時間"), "")

                                Dim str_num As String = GetNumFromStr(field_str)

                                If str_num = "" Then
                                    If field_str = "" OrElse field_str.IndexOf("なし") <> -1 Then
                                        dt.Rows(ctr).Item("お届け時間") = "00"
                                    ElseIf field_str.IndexOf("午前") = 0 Then
                                        dt.Rows(ctr).Item("お届け時間") = "51"
                                    Else
                                        dt.Rows(ctr).Item("お届け時間") = ""
                                    End If
                                Else
                                    ' Start hours not listed, such as 10, also give "".
                                    Select Case ReplaceNullValueAsLong(str_num, 0)
                                        Case 8, 9
                                            dt.Rows(ctr).Item("お届け時間") = "51"
                                        Case 12
                                            dt.Rows(ctr).Item("お届け時間") = "52"
                                        Case 14
                                            dt.Rows(ctr).Item("お届け時間") = "53"
                                        Case 16
                                            dt.Rows(ctr).Item("お届け時間") = "54"
                                        Case 18
                                            dt.Rows(ctr).Item("お届け時間") = "55"
                                        Case 19, 20             '20090709 20→19、20（２０時から１９時）
                                            dt.Rows(ctr).Item("お届け時間") = "57"
                                        Case Else
                                            dt.Rows(ctr).Item("お届け時間") = ""
                                    End Select
                                End If
                            End If

                        End If

                        ' Any column whose name contains RAKUTEN_MUKOU and whose value equals it
                        ' exactly becomes "0".
                        For ctr_c As Integer = 0 To dt.Columns.Count - 1
                            If dt.Columns(ctr_c).ColumnName.IndexOf(BASE.RAKUTEN_MUKOU) <> -1 Then
                                field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item(ctr_c), "")
                                If field_str = BASE.RAKUTEN_MUKOU Then
                                    dt.Rows(ctr).Item(ctr_c) = "0"
                                End If
                            End If
                        Next
                    Case YAHOO
                        '-------------------------------------------
                        '   ヤ－ホーマーケット
                        '-------------------------------------------
                        '届け日指定
                        If argDT.Columns.IndexOf("Shipping Req Date") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("Shipping Req Date"), "")
                            field_str = field_str.Replace("お届け日指定なし", "")
                            field_str = field_str.Replace("指定なし", "")
                            dt.Rows(ctr).Item("Shipping Req Date") = GetDAYFromStr(field_str)
                        End If

                        'お届け時間
                        If argDT.Columns.IndexOf("Shipping Req Time") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("Shipping Req Time"), "")
                            field_str = StrConv(field_str, VbStrConv.Wide).Trim()
                            field_str = field_str.Replace("：００", "")
                            field_str = field_str.Replace("ペリカンお届け時間帯", "")
                            field_str = field_str.Replace("ペリカン便お届け時間帯", "")
                            field_str = field_str.Replace("（", "")
                            field_str = field_str.Replace("）", "")
                            field_str = field_str.Replace("時間指定なし", "")          '20090709
                            field_str = field_str.Replace("時", "")                    '新システム
                            Select Case field_str
                                Case ""
                                    dt.Rows(ctr).Item("Shipping Req Time") = "00"
                                Case "指定なし"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "00"
                                Case "午前中"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "51"
                                Case "８～１２"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "51"
                                Case "１２～１６"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "52"
                                Case "１２～１４"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "52"
                                Case "１４～１６"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "53"
                                Case "１６～１９"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "54"
                                Case "１６～１８"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "54"
                                Case "１８～２０"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "55"
                                Case "１８～２１"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "55"
                                Case "１９～２２"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "56"
                                Case "２０～２１"
                                    dt.Rows(ctr).Item("Shipping Req Time") = "56"
                                Case Else
                                    dt.Rows(ctr).Item("Shipping Req Time") = ""
                            End Select
                        End If
                    ' No row corrections for these kinds; KobetsuHosei_Ato handles their values
                    ' per column where needed.
                    Case YAHOO_V2_8
                    Case BIDDERS
                    Case EKESSAI, EKESSAI_PCS
                    Case AMAZON
                        'scheduled-delivery-start-date
                        If argDT.Columns.IndexOf("scheduled-delivery-start-date") <> -1 Then
                            field_str = ReplaceNullValueAsString(dt.Rows(ctr).Item("scheduled-delivery-start-date"), "")
                            Dim scheduled_str As String = GetNumFromStrAll(field_str)
                            dt.Rows(ctr).Item("scheduled-delivery-start-date") = Mid(scheduled_str, 1, 8)
                        End If
                    Case YUPA_STANDARD
                    Case YUPA_STANDARD2
                    Case YUPA_STANDARD3
                End Select
            Next

        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function

    '額面変換等・個別補正（後）
    Private Shared Function KobetsuHosei_Ato(ByVal argKind As String, ByVal argCol As String, ByVal argStr As String, ByVal blnrakuten_convenience As Boolean, ByVal Kyokumado As Boolean, ByVal rakuten_okihai_flg As Boolean) As String
        ' Final correction of one output value, chosen by kind and output column name; argStr is
        ' returned unchanged when no rule applies. The flags come from OutPutFile: the "コンビニ"
        ' pickup flag, the "郵便局" pickup flag (Kyokumado) and the placement flag. For the YUPA
        ' kinds it reads and writes the Shared row codes, so the mapping must place the columns
        ' that set codes before the columns that depend on them.
        Dim strBuff As String = argStr
        Dim str_num As String = ""
        Try
            Select Case argKind
                Case RAKUTEN_TSUJO, RAKUTEN_KYODO, RAKUTEN_AUCTION, RAKUTEN_OKURIJO, RAKUTEN_CONVENIENCE, RAKUTEN_PAY, RAKUTEN_CONVENIENCE_PAY
                    '問合せ伝票
                    If argCol = "お客様側管理番号" Then
                        ' Keeps the text after the first "-" (all of it when there is none) and
                        ' then at most its last 15 characters: "123-ABCDEFGHIJKLMNOPQ" gives
                        ' "CDEFGHIJKLMNOPQ".
                        str_num = Mid(argStr, argStr.IndexOf("-") + 2)
                        If str_num.Length > DENPYO_NO_LEN Then
                            strBuff = str_num.Substring(str_num.Length - DENPYO_NO_LEN, DENPYO_NO_LEN)
                        Else
                            strBuff = str_num
                        End If
                    End If
                    '発送予定日　配達希望日　抜き
                    If argCol = "発送予定日" OrElse argCol = "配達希望日" Then
                        ' Dashes are removed from these dates.
                        strBuff = ReplaceNullValueAsString(Replace(argStr, "-", ""), "")
                    End If
                    '損害要項額額面変換 add 19
                    If argCol = "損害要償額" OrElse argCol = "代引金額" OrElse argCol = "代引金額消費税" Then
                        ' The RAKUTEN_MUKOU value in any of these amount columns becomes "0".
                        If argStr = BASE.RAKUTEN_MUKOU Then
                            strBuff = 0
                        End If
                    End If
                    'コンビニ等受取判別フラグ
                    If argCol = "コンビニ等受取判別フラグ" Then
                        ' Baseline for every RAKUTEN_ kind: "6" with the placement flag, otherwise
                        ' "0". 通販業者コード is blanked without the flag and 店舗コード becomes "1" with it.
                        ' The convenience kinds may override all three below.
                        If rakuten_okihai_flg = True Then   '楽天置き配
                            strBuff = "6"
                        Else
                            strBuff = "0"
                        End If
                    End If
                    '通販業者コード
                    If argCol = "通販業者コード" Then
                        If rakuten_okihai_flg = False Then
                            strBuff = ""
                        End If
                    End If
                    '店舗コード
                    If argCol = "店舗コード" Then
                        If rakuten_okihai_flg = True Then
                            strBuff = "1"
                        End If
                    End If

                    ' The rest applies only to the convenience kinds and branches first on the
                    ' "コンビニ" flag, then on the "郵便局" flag.
                    If argKind = RAKUTEN_CONVENIENCE OrElse argKind = RAKUTEN_CONVENIENCE_PAY Then
                        'ローソンフラグが立っている場合
                        If argCol = "お届け先住所123" Then   '楽天コンビニ
                            ' Address: for a "コンビニ" pickup, the text before the first of three
                            ' fixed names that is found, checked in the order written; for a "郵便局"
                            ' pickup, the text before another fixed name. StrAppend trims what is
                            ' left.
                            If blnrakuten_convenience Then  '楽天コンビニ
                                If argStr.IndexOf("ローソン") <> -1 Then
                                    strBuff = Mid(argStr, 1, argStr.IndexOf("ローソン"))
                                ElseIf argStr.IndexOf("ミニストップ") <> -1 Then
                                    strBuff = Mid(argStr, 1, argStr.IndexOf("ミニストップ"))
                                ElseIf argStr.IndexOf("ファミリーマート") <> -1 Then
                                    strBuff = Mid(argStr, 1, argStr.IndexOf("ファミリーマート"))
                                Else
                                    strBuff = argStr
                                End If
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = Mid(argStr, 1, argStr.IndexOf("日本郵便"))
                                Else
                                    strBuff = argStr
                                End If
                            End If
                        End If
                        '記事１
                        If argCol = "記事1" Then
                            ' With one particular name present, 記事1 becomes "(0003" plus the text
                            ' after the last "-"; otherwise it is the text from "(00" on. "郵便局"
                            ' pickups get "(1001" plus the text after the last "-", and all other
                            ' rows get "".
                            If blnrakuten_convenience Then   '楽天コンビニ
                                If argStr.IndexOf("ファミリーマート") <> -1 Then
                                    strBuff = "(0003" & Mid(argStr, argStr.LastIndexOf("-") + 1)
                                ElseIf argStr.IndexOf("(00") <> -1 Then
                                    strBuff = Mid(argStr, argStr.IndexOf("(00") + 1)
                                Else
                                    strBuff = ""
                                End If
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = "(1001" & Mid(argStr, argStr.LastIndexOf("-") + 1)
                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If
                        'フリー項目1
                        If argCol = "フリー項目1" Then
                            ' フリー項目1 and フリー項目9 are kept only on pickup rows and blanked
                            ' otherwise.
                            If blnrakuten_convenience Then  '楽天コンビニ
                                strBuff = argStr
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = argStr

                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If
                        '代引金額
                        If argCol = "代引金額" Then
                            ' Pickup rows carry no collection amount, so the value becomes "0".
                            If blnrakuten_convenience Then  '楽天コンビニ
                                strBuff = 0
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = 0
                                Else
                                    strBuff = argStr
                                End If
                            End If
                        End If
                        'フリー項目9
                        If argCol = "フリー項目9" Then
                            If blnrakuten_convenience Then  '楽天コンビニ
                                strBuff = argStr
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = argStr
                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If
                        'コンビニ等受取判別フラグ  '楽天コンビニ
                        If argCol = "コンビニ等受取判別フラグ" Then
                            ' Overrides the baseline above: "2" for a "コンビニ" pickup, "4" for a
                            ' "郵便局" pickup, "6" for placement, "0" otherwise.
                            If blnrakuten_convenience Then  '楽天コンビニ
                                strBuff = "2"
                            ElseIf Kyokumado Then
                                strBuff = "4"
                            ElseIf rakuten_okihai_flg Then
                                strBuff = "6"
                            Else
                                strBuff = "0"
                            End If
                        End If

                        '通販業者コード
                        If argCol = "通販業者コード" Then
                            ' Both pickup types use "510001"; other rows are blanked unless
                            ' placement is set, as in the baseline.
                            If blnrakuten_convenience Then  '楽天コンビニ
                                strBuff = "510001"
                            ElseIf Kyokumado Then
                                strBuff = "510001"
                            Else
                                If rakuten_okihai_flg = False Then
                                    strBuff = ""
                                End If
                            End If
                        End If

                        'コンビニコード(要　追加項目)
                        If argCol = "コンビニコード" Then
                            ' With the particular name present the code is "0003". Otherwise it is
                            ' the text between the last "(" and the last "-", so "X (1234-567890)"
                            ' gives "1234", and a result that is not 4 characters after trimming
                            ' is dropped. "郵便局" pickups get "1001".
                            If blnrakuten_convenience Then  '楽天コンビニ
                                If argStr.IndexOf("ファミリーマート") <> -1 Then
                                    strBuff = "0003"
                                ElseIf argStr.IndexOf("(") <> -1 Then
                                    strBuff = Mid(argStr, argStr.LastIndexOf("(") + 2, argStr.LastIndexOf("-") - argStr.LastIndexOf("(") - 1)
                                Else
                                    strBuff = ""
                                End If

                                If strBuff.Trim.Length <> 4 Then
                                    strBuff = ""
                                End If
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = "1001"
                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If

                        'コンビニ名(要　追加項目)
                        If argCol = "コンビニ名" Then
                            ' Text before the first space for a "コンビニ" pickup, a fixed name for a
                            ' "郵便局" pickup, and "" otherwise.
                            If blnrakuten_convenience Then  '楽天コンビニ
                                If argStr.IndexOf(" ") <> -1 Then
                                    strBuff = Mid(argStr, 1, argStr.IndexOf(" "))
                                Else
                                    strBuff = ""
                                End If
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    strBuff = "日本郵便"
                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If
                        '店舗コード
                        If argCol = "店舗コード" Then
                            ' The text between the last "-" and the last ")": "X (1234-567890)"
                            ' gives "567890", kept only if it is 6 characters. "郵便局" pickups use
                            ' the same cut, and placement rows get "1".
                            If blnrakuten_convenience Then  '楽天コンビニ
                                If argStr.IndexOf(")") <> -1 Then
                                    strBuff = Mid(argStr, argStr.LastIndexOf("-") + 2, argStr.LastIndexOf(")") - argStr.LastIndexOf("-") - 1)
                                Else
                                    strBuff = ""
                                End If

                                If strBuff.Trim.Length <> 6 Then
                                    strBuff = ""
                                End If
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    If argStr.IndexOf(")") <> -1 Then
                                        strBuff = Mid(argStr, argStr.LastIndexOf("-") + 2, argStr.LastIndexOf(")") - argStr.LastIndexOf("-") - 1)
                                    Else
                                        strBuff = ""
                                    End If
                                    If strBuff.Trim.Length <> 6 Then
                                        strBuff = ""
                                    End If
                                ElseIf rakuten_okihai_flg Then  '楽天置き配
                                    strBuff = "1"
                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If

                        '店舗名
                        If argCol = "店舗名" Then
                            ' Takes from the first space up to the first "(": "ABC
                            ' DEF(1234-567890)" gives " DEF", and the trim in StrAppend leaves
                            ' "DEF".
                            If blnrakuten_convenience Then  '楽天コンビニ
                                If argStr.IndexOf(" ") <> -1 Then
                                    strBuff = Mid(argStr, argStr.IndexOf(" ") + 1, argStr.IndexOf("(") - argStr.IndexOf(" "))
                                Else
                                    strBuff = ""
                                End If
                            Else
                                If Kyokumado Then   '楽天ゆうパック
                                    If argStr.IndexOf(" ") <> -1 Then
                                        strBuff = Mid(argStr, argStr.IndexOf(" ") + 1, argStr.IndexOf("(") - argStr.IndexOf(" "))
                                    Else
                                        strBuff = ""
                                    End If
                                Else
                                    strBuff = ""
                                End If
                            End If
                        End If

                        '認証番号
                        If argCol = "認証番号" Then
                            ' For pickups the number is cut as for お客様側管理番号. Then the five
                            ' characters ending two before its end are read as a number,
                            ' multiplied by 67 and zero-padded to seven digits: a value ending
                            ' "1234567" gives "12345", 12345 × 67 = 827115, written "0827115". A
                            ' non-digit among the five, or an empty string that fails to convert,
                            ' gives "".
                            If blnrakuten_convenience Or Kyokumado Then   '楽天コンビニ
                                str_num = Mid(argStr, argStr.IndexOf("-") + 2)
                                If str_num.Length > DENPYO_NO_LEN Then
                                    strBuff = str_num.Substring(str_num.Length - DENPYO_NO_LEN, DENPYO_NO_LEN)
                                Else
                                    strBuff = str_num
                                End If

                                Try
                                    Dim ns_str As String = Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(strBuff, 7), 5)
                                    If System.Text.RegularExpressions.Regex.IsMatch(ns_str, "[^0-9]+") Then
                                        strBuff = ""
                                    Else
                                        Dim intNo As Decimal
                                        Dim intNo2 As Decimal

                                        intNo = Convert.ToDecimal(ns_str.Trim)
                                        intNo2 = intNo * 67

                                        If Convert.ToString(intNo2).Trim.Length < 7 Then    '178
                                            strBuff = Convert.ToString(intNo2).Trim.PadLeft(7, "0")
                                        Else
                                            strBuff = Convert.ToString(intNo2).Trim
                                        End If
                                    End If
                                Catch ex As Exception
                                    strBuff = ""
                                End Try
                            Else
                                strBuff = ""
                            End If
                        End If
                    End If
                Case YAHOO
                    ' "2" means "代引"; every other value becomes "元払".
                    If argCol = "お客様指定配送種類" Then
                        If argStr = "2" Then
                            strBuff = "代引"
                        Else
                            strBuff = "元払"
                        End If
                    End If
                Case YAHOO_V2_8
                    If argCol = "お客様指定配送種類" Then
                        ' Only "payment_d1" means "代引"; every other value becomes "元払".
                        If argStr = "payment_d1" Then
                            strBuff = "代引"
                        Else
                            strBuff = "元払"
                        End If
                    End If
                Case BIDDERS
                    ' Unlike the other kinds there is no "-" cut here, only the last 15
                    ' characters.
                    If argCol = "お客様側管理番号" Then
                        If argStr.Length > DENPYO_NO_LEN Then
                            strBuff = argStr.Substring(argStr.Length - DENPYO_NO_LEN)
                        Else
                            strBuff = argStr
                        End If
                    End If
                    If argCol = "お客様指定配送種類" Then
                        '020407 カラ白反対
                        If argStr.Trim.Length = 5 And argStr.Trim = "代金引換便" Then
                            strBuff = "代引"
                        Else
                            strBuff = "元払"
                        End If
                    End If
                    ' Postal code and address share one field. When the first space is at index 8,
                    ' the first 8 characters are the postal code: "123-4567 ADDR" gives
                    ' "123-4567", and the address column gets " ADDR", which is trimmed on output.
                    ' Otherwise the postal code is blank and the address keeps the whole value.
                    If argCol = "お届け先郵便番号" Then
                        If argStr.IndexOf(" ") = 8 Then
                            strBuff = argStr.Substring(0, 8)
                        Else
                            strBuff = ""
                        End If
                    End If
                    If argCol = "お届け先住所" Then
                        If argStr.IndexOf(" ") = 8 Then
                            strBuff = argStr.Substring(8)
                        Else
                            strBuff = argStr
                        End If
                    End If
                    If argCol = "お届け先配達予告メール使用区分" Then
                        ' Any non-blank value means the mail option is on ("1"); blank gives "0".
                        If argStr.Trim <> "" Then
                            strBuff = 1
                        Else
                            strBuff = 0
                        End If
                    End If
                    ' Same split as for the delivery postal code and address, applied to the
                    ' sender fields.
                    If argCol = "ご依頼主郵便番号" Then
                        If argStr.IndexOf(" ") = 8 Then
                            strBuff = argStr.Substring(0, 8)
                        Else
                            strBuff = ""
                        End If
                    End If
                    If argCol = "ご依頼主住所" Then
                        If argStr.IndexOf(" ") = 8 Then
                            strBuff = argStr.Substring(8)
                        Else
                            strBuff = argStr
                        End If
                    End If
                Case EKESSAI, EKESSAI_PCS
                    If argCol = "お客様指定配送種類" Then
                        ' Reads from byte position EKESSAI_MOTO_STARTPOS as many bytes as the
                        ' identifier has characters, counted as MidB counts them; a match with
                        ' EKESSAI_MOTO_SIKIBETU gives "元払", anything else "代引". A missing start
                        ' position defaults to -1, MidB then returns "", and only an empty
                        ' identifier would match.
                        Dim sikibetusStartpos As Integer = ReplaceNullValueAsLong(BASE.EKESSAI_MOTO_STARTPOS, -1)
                        Dim sikibetusMoji As String = ReplaceNullValueAsString(BASE.EKESSAI_MOTO_SIKIBETU, "")
                        '文字列取得バイト単位
                        Dim tmpSikibetusMoji As String = MidB(argStr, sikibetusStartpos, sikibetusMoji.Length)
                        If tmpSikibetusMoji = sikibetusMoji Then '20101007
                            strBuff = "元払"
                        Else
                            strBuff = "代引"
                        End If
                    End If
                    If argCol = "配達希望日" Then
                        Dim tmpHopeYMD As String
                        Dim SysYear As String
                        ' The first four bytes are MMDD. A January or February date seen in
                        ' November or December belongs to next year: in December "0105" becomes
                        ' next year's year followed by "0105". "0000" or blank means no date.
                        tmpHopeYMD = MidB(argStr, 1, 4)
                        SysYear = Now.ToString("yyyyMMddHHmmss")
                        '送られてくる日付形式が"0101"で来る場合は、"0430"等、すでに処理を行った日付形式または、実年月日で送られてくるため
                        '判定を行い、やってくる"0101"等の形式の場合については、月で判定を行う。
                        '更に、やってくる"0101"の月を見て1,2月以降の場合は、"翌年"として取り扱う必要がある。
                        If (MidB(tmpHopeYMD, 1, 2) = "01" Or MidB(tmpHopeYMD, 1, 2) = "02") AndAlso
                            (MidB(SysYear, 5, 2) = "11" Or MidB(SysYear, 5, 2) = "12") Then
                            SysYear = Now.AddYears(1).ToString("yyyyMMddHHmmss")
                        End If

                        If tmpHopeYMD = "0000" Or tmpHopeYMD.Trim = "" Then
                            strBuff = ""
                        Else
                            strBuff = MidB(SysYear, 1, 4) & tmpHopeYMD
                        End If
                    End If
                    If argCol = "配達希望時間帯" Then
                        'out
                        '51:AM8から12時まで
                        '52:12から16時まで
                        '53:14から16時
                        '54:16から18時まで
                        '55:18から20時まで
                        '56:19から21時
                        Dim tmpHopeTime As String
                        ' Bytes 5 and 6 of the value hold the input time code, which TimeZonHenkan
                        ' converts.
                        tmpHopeTime = MidB(argStr, 5, 2)
                        strBuff = TimeZonHenkan(tmpHopeTime)
                    End If
                Case AMAZON
                    If argCol = "お客様側管理番号" Then
                        ' Same cut as the RAKUTEN_ kinds: the text after the first "-", then at
                        ' most its last 15 characters.
                        str_num = Mid(argStr, argStr.IndexOf("-") + 2)
                        If str_num.Length > DENPYO_NO_LEN Then
                            strBuff = str_num.Substring(str_num.Length - DENPYO_NO_LEN, DENPYO_NO_LEN)
                        Else
                            strBuff = str_num
                        End If
                    End If
                    '   配送方法
                    If argCol = "お客様指定配送種類" Then
                        ' Only "COD" gives "代引".
                        If argStr = "COD" Then
                            strBuff = "代引"
                        Else
                            strBuff = "元払"
                        End If
                    End If
                Case YUPA_STANDARD
                    '予約確定識別コード③の設定
                    If argCol = "予約確定識別コード" Then
                        ' Only "DENYOYAKU" and "DENKAKUTEI" are kept, and anything else, blank
                        ' included, becomes "DENYOYAKU". The stored value decides 発送予定日 and 発送日
                        ' later in the row.
                        m_yoyaku_shikibetsu_cd = String.Empty
                        If argStr = "DENYOYAKU" Or argStr = "DENKAKUTEI" Then
                            m_yoyaku_shikibetsu_cd = argStr
                        Else
                            m_yoyaku_shikibetsu_cd = "DENYOYAKU"
                        End If
                        strBuff = m_yoyaku_shikibetsu_cd
                    End If
                    '結果データ仮想置き配判別④と指定箇所判別⑧の設定
                    If argCol = "コンビニ等受取判別フラグ" Then
                        ' Blank becomes "0", and the written value is dropped unless it is one
                        ' character after trimming. A "6" is written as "6" but stored as "0" with
                        ' m_shiteibasyo_flg set, so later columns treat the row as code "0" that
                        ' may keep its short codes.
                        m_cvs_hanbetsu_cd = String.Empty
                        If argStr = String.Empty Then
                            m_cvs_hanbetsu_cd = "0"
                        Else
                            m_cvs_hanbetsu_cd = argStr
                        End If
                        strBuff = m_cvs_hanbetsu_cd
                        If strBuff.Trim.Length <> 1 Then
                            strBuff = ""
                        End If
                        If m_cvs_hanbetsu_cd = "6" Then
                            m_shiteibasyo_flg = True
                            m_cvs_hanbetsu_cd = "0"
                        Else
                            m_shiteibasyo_flg = False
                        End If
                    End If


                    ' add start 2014/03/04 結果データ作成・テーブルＹ
                    ' 発送予定日
                    If argCol = "発送予定日" Then
                        ' 発送予定日 is written only for DENYOYAKU and 発送日 only for DENKAKUTEI, so each
                        ' row carries exactly one of them.
                        If m_yoyaku_shikibetsu_cd = "DENYOYAKU" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If

                    ' 発送日（＝予約時発送日）
                    If argCol = "発送日" Then
                        If m_yoyaku_shikibetsu_cd = "DENYOYAKU" Then
                            strBuff = ""
                        Else
                            strBuff = argStr
                        End If
                    End If

                    ' 複数個口数
                    If argCol = "複数個口数" Then
                        ' Any receipt code other than "0" ships as a single piece, "1".
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "1"
                        End If
                    End If

                    ' お届け先住所1
                    If argCol = "お届け先住所123" Then
                        ' Codes "1" and "2" cut the address before the first of the three fixed
                        ' names, as the convenience kinds do.
                        If m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Then
                            If argStr.IndexOf("ローソン") <> -1 Then
                                strBuff = Mid(argStr, 1, argStr.IndexOf("ローソン"))
                            ElseIf argStr.IndexOf("ミニストップ") <> -1 Then
                                strBuff = Mid(argStr, 1, argStr.IndexOf("ミニストップ"))
                            ElseIf argStr.IndexOf("ファミリーマート") <> -1 Then
                                strBuff = Mid(argStr, 1, argStr.IndexOf("ファミリーマート"))
                            Else
                                strBuff = argStr
                            End If
                        Else
                            strBuff = argStr
                        End If
                    End If

                    ' お届け先住所2 = OK

                    ' お届け先住所3 = OK

                    ' 代引金額
                    If argCol = "代引金額" Then
                        ' The amount and its tax are kept for codes "0", "1" and "3" and set to
                        ' "0" for all other codes.
                        If m_cvs_hanbetsu_cd = "0" Or m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "3" Then
                            strBuff = argStr
                        Else
                            strBuff = 0
                        End If

                    End If

                    ' 代引金額消費税
                    If argCol = "代引金額消費税" Then
                        If m_cvs_hanbetsu_cd = "0" Or m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "3" Then
                            strBuff = argStr
                        Else
                            strBuff = 0
                        End If

                    End If

                    ' 損害要償額
                    If argCol = "損害要償額" Then
                        ' Rows with code "0" keep these values; every other code blanks the amount
                        ' and the mail address and sets the mail flags to "0".
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If


                    ' 　お届け先配達予告メール使用区分  コンビニ 0/ セイノー 1  ※データ項目の「代引種別」と実際のフラグが反対になっております。　2013.06.19
                    If argCol = "お届け先配達予告メール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' 　ご依頼主お届け通知メール使用区分
                    If argCol = "ご依頼主お届け通知メール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' お届け先再配達予告メール使用区分
                    If argCol = "お届け先再配達予告メール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' ご依頼主メールアドレス
                    If argCol = "ご依頼主メールアドレス" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If


                    ' コンビニ業者コード
                    If argCol = "通販業者コード" Then
                        ' Byte lengths come from LpcLengthB after trimming. For code "0" the value
                        ' is kept only when m_shiteibasyo_flg is set and it is 2 bytes; for codes
                        ' "1" to "5" it must be 6 bytes; any other code keeps it unchecked.
                        ' コンビニコード below follows the same pattern with 2 and 4 bytes.
                        If m_cvs_hanbetsu_cd = "0" Then
                            If m_shiteibasyo_flg = True Then
                                strBuff = argStr
                                '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。

                                If LpcLengthB(strBuff.Trim) <> 2 Then
                                    strBuff = ""
                                End If
                                '' mod end
                            Else
                                strBuff = ""
                            End If
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Or m_cvs_hanbetsu_cd = "3" Or m_cvs_hanbetsu_cd = "4" Or m_cvs_hanbetsu_cd = "5" Then
                            strBuff = argStr
                            '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。

                            If LpcLengthB(strBuff.Trim) <> 6 Then
                                strBuff = ""
                            End If
                            '' mod end
                        Else
                            strBuff = argStr
                        End If
                    End If

                    ' コンビニコード　　⑧
                    If argCol = "コンビニコード" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            If m_shiteibasyo_flg = True Then
                                strBuff = argStr
                                '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                                If LpcLengthB(strBuff.Trim) <> 2 Then
                                    strBuff = ""
                                End If
                                '' mod end
                            Else
                                strBuff = ""
                            End If
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Or m_cvs_hanbetsu_cd = "3" Or m_cvs_hanbetsu_cd = "4" Or m_cvs_hanbetsu_cd = "5" Then
                            strBuff = argStr
                            '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                            If LpcLengthB(strBuff.Trim) <> 4 Then
                                strBuff = ""
                            End If
                            '' mod end
                        Else
                            strBuff = argStr
                        End If
                    End If
                    ' コンビニ名　　　　　　　⑨
                    If argCol = "コンビニ名" Then
                        ' Code "0" rows carry no store name.
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        Else
                            strBuff = argStr
                        End If
                    End If

                    ' 店舗コード　　　　　　　⑩
                    If argCol = "店舗コード" Then
                        ' 1 byte is allowed for a "6" row (code "0" with the flag); 6 bytes are
                        ' required only for codes "1", "2" and "5", while "3" and "4" keep the
                        ' value unchecked.
                        If m_cvs_hanbetsu_cd = "0" Then
                            If m_shiteibasyo_flg = True Then
                                strBuff = argStr
                                '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                                If LpcLengthB(strBuff.Trim) <> 1 Then
                                    strBuff = ""
                                End If
                                '' mod end
                            Else
                                strBuff = ""
                            End If
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Or m_cvs_hanbetsu_cd = "5" Then
                            strBuff = argStr
                            '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                            If LpcLengthB(strBuff.Trim) <> 6 Then
                                strBuff = ""
                            End If
                            '' mod end
                        Else
                            strBuff = argStr
                        End If
                    End If
                    ' 店舗名
                    If argCol = "店舗名" Then
                        ' Blank for code "0"; codes "1" and "2" append "店" to a non-blank name;
                        ' other codes keep it as it is.
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Then
                            If argStr.Trim <> "" Then
                                strBuff = argStr & "店"
                            Else
                                strBuff = argStr
                            End If
                        Else
                            strBuff = argStr
                        End If
                    End If
                    ' 　認証番号 = OK
                    If argCol = "認証番号" Then
                        ' The authentication number is blank for code "0" and passed through
                        ' otherwise.
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        Else
                            strBuff = argStr
                        End If

                    End If
                Case YUPA_STANDARD2, YUPA_STANDARD3
                    ' Both branches keep argStr; the value is saved in m_kanri_cd for the later
                    ' コンビニ等受取認証番号 column.
                    If argCol = "お客様側管理番号" Then
                        ' add start 2014/02/21 ------------------------------------------------------
                        m_kanri_cd = String.Empty
                        If argStr = String.Empty Then
                            strBuff = argStr
                        Else
                            strBuff = argStr
                        End If
                        m_kanri_cd = strBuff
                        ' add  end  2014/02/21 ------------------------------------------------------
                    End If
                    '予約確定識別コード③の設定
                    If argCol = "予約確定識別コード" Then
                        ' Same DENYOYAKU and DENKAKUTEI rule as YUPA_STANDARD, which the date
                        ' columns below read.
                        m_yoyaku_shikibetsu_cd = String.Empty
                        If argStr = "DENYOYAKU" Or argStr = "DENKAKUTEI" Then
                            m_yoyaku_shikibetsu_cd = argStr
                        Else
                            m_yoyaku_shikibetsu_cd = "DENYOYAKU"
                        End If
                        strBuff = m_yoyaku_shikibetsu_cd
                    End If
                    '結果データ仮想置き配判別④と指定箇所判別⑧の設定
                    If argCol = "コンビニ等受取判別フラグ" Then
                        ' Same receipt-code handling as YUPA_STANDARD; the rules below use this
                        ' kind's column names.
                        m_cvs_hanbetsu_cd = String.Empty
                        If argStr = String.Empty Then
                            m_cvs_hanbetsu_cd = "0"
                        Else
                            m_cvs_hanbetsu_cd = argStr
                        End If
                        strBuff = m_cvs_hanbetsu_cd
                        If strBuff.Trim.Length <> 1 Then
                            strBuff = ""
                        End If
                        If m_cvs_hanbetsu_cd = "6" Then
                            m_shiteibasyo_flg = True
                            m_cvs_hanbetsu_cd = "0"
                        Else
                            m_shiteibasyo_flg = False
                        End If

                    End If

                    ' add start 2014/03/04 結果データ作成・テーブルＹ
                    ' 発送予定日
                    If argCol = "発送予定日" Then
                        If m_yoyaku_shikibetsu_cd = "DENYOYAKU" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If

                    ' 発送日（＝予約時発送日）
                    If argCol = "発送日" Then
                        If m_yoyaku_shikibetsu_cd = "DENYOYAKU" Then
                            strBuff = ""
                        Else
                            strBuff = argStr
                        End If
                    End If
                    ' add end   2014/03/04 結果データ作成・テーブルＹ

                    ' 保冷種別
                    If argCol = "保冷種別" Then
                        ' The cool type is kept for code "0" and forced to "0" for pickups.
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' お届け先住所
                    If argCol = "お届け先住所" Or argCol = "お届け先住所2" Or argCol = "お届け先住所3" Then
                        ' All three address columns are cut before the first fixed name for codes
                        ' "1" and "2".
                        If m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Then
                            If argStr.IndexOf("ローソン") <> -1 Then
                                strBuff = Mid(argStr, 1, argStr.IndexOf("ローソン"))
                            ElseIf argStr.IndexOf("ミニストップ") <> -1 Then
                                strBuff = Mid(argStr, 1, argStr.IndexOf("ミニストップ"))
                            ElseIf argStr.IndexOf("ファミリーマート") <> -1 Then
                                strBuff = Mid(argStr, 1, argStr.IndexOf("ファミリーマート"))
                            Else
                                strBuff = argStr
                            End If
                        Else
                            strBuff = argStr
                        End If
                    End If

                    'お届け先局留め区分 追加 2017 05/08
                    If argCol = "お届け先局留め区分" Then
                        ' The local-hold columns keep their values only for code "0"; pickups get
                        ' "0" or "".
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    '成人確認-判別項目
                    If argCol = "お届け先局留め郵便局名" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If

                    '成人確認-年齢確認区分
                    If argCol = "お届け先局留め郵便番号" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If

                    ' お届け先局留めメール使用区分
                    If argCol = "お届け先局留めメール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' おいとどけ＿お届け先配達予告メール使用区分
                    If argCol = "お届け先配達予告メール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' おいとどけ＿お届け先再配達予告メール使用区分
                    If argCol = "お届け先再配達予告メール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' おいとどけ＿ご依頼主メールアドレス
                    If argCol = "ご依頼主メールアドレス" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If

                    ' おいとどけ＿ご依頼主お届け通知メール使用区分
                    If argCol = "ご依頼主お届け通知メール使用区分" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "0"
                        End If
                    End If

                    ' 損害要償額
                    If argCol = "損害要償額" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = ""
                        End If
                    End If

                    '複数個口数
                    If argCol = "複数個口数" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = argStr
                        Else
                            strBuff = "1"
                        End If
                    End If

                    '代引金額
                    If argCol = "代引金額" Then
                        If m_cvs_hanbetsu_cd = "0" Or m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "3" Then
                            strBuff = argStr
                        Else
                            strBuff = 0
                        End If
                    End If

                    '代引金額消費税
                    If argCol = "代引消費税金額" Then
                        ' This kind's tax column is named 代引消費税金額, unlike YUPA_STANDARD's 代引金額消費税.
                        If m_cvs_hanbetsu_cd = "0" Or m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "3" Then
                            strBuff = argStr
                        Else
                            strBuff = 0
                        End If
                    End If

                    ' コンビニ業者コード
                    If argCol = "コンビニ等受取通販業者コード" Then
                        ' The raw input, not the checked output, is saved in m_cvs_gyosya_cd, so a
                        ' value blanked here can still trigger the number rule in コンビニ等受取認証番号.
                        m_cvs_gyosya_cd = String.Empty
                        If m_cvs_hanbetsu_cd = "0" Then
                            If m_shiteibasyo_flg = True Then
                                strBuff = argStr
                                '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。

                                If LpcLengthB(strBuff.Trim) <> 2 Then
                                    strBuff = ""
                                End If
                                '' mod end
                            Else
                                strBuff = ""
                            End If
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Or m_cvs_hanbetsu_cd = "3" Or m_cvs_hanbetsu_cd = "4" Or m_cvs_hanbetsu_cd = "5" Then
                            strBuff = argStr
                            '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。

                            If LpcLengthB(strBuff.Trim) <> 6 Then
                                strBuff = ""
                            End If
                            '' mod end
                        Else
                            strBuff = argStr
                        End If
                        m_cvs_gyosya_cd = argStr
                    End If
                    ' コンビニコード　　⑧
                    If argCol = "コンビニ等受取コンビニコード" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            If m_shiteibasyo_flg = True Then
                                strBuff = argStr
                                '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                                If LpcLengthB(strBuff.Trim) <> 2 Then
                                    strBuff = ""
                                End If
                                '' mod end
                            Else
                                strBuff = ""
                            End If
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Or m_cvs_hanbetsu_cd = "3" Or m_cvs_hanbetsu_cd = "4" Or m_cvs_hanbetsu_cd = "5" Then
                            strBuff = argStr
                            '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                            If LpcLengthB(strBuff.Trim) <> 4 Then
                                strBuff = ""
                            End If
                            '' mod end
                        Else
                            strBuff = argStr
                        End If
                    End If
                    ' コンビニ名　　　　　　　⑨
                    If argCol = "コンビニ等受取コンビニ名" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        Else
                            strBuff = argStr
                        End If
                        ' The store name as written is also kept in the Shared field.
                        m_cvs_nm = strBuff
                    End If

                    ' 店舗コード　　　　　　　⑩
                    If argCol = "コンビニ等受取店舗コード" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            If m_shiteibasyo_flg = True Then
                                strBuff = argStr
                                '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                                If LpcLengthB(strBuff.Trim) <> 1 Then
                                    strBuff = ""
                                End If
                                '' mod end
                            Else
                                strBuff = ""
                            End If
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Or m_cvs_hanbetsu_cd = "5" Then
                            strBuff = argStr
                            '' mod start 20150106　結果データ消費税フラグ指定場所（値”1”）が来ているときだけデータを編集するする処理に変更する。
                            If LpcLengthB(strBuff.Trim) <> 6 Then
                                strBuff = ""
                            End If
                            '' mod end
                        Else
                            strBuff = argStr
                        End If
                        ' The store code as written is also kept in the Shared field.
                        m_tempo_cd = strBuff
                    End If
                    ' 店舗名
                    If argCol = "コンビニ等受取店舗名" Then
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        ElseIf m_cvs_hanbetsu_cd = "1" Or m_cvs_hanbetsu_cd = "2" Then
                            If argStr.Trim <> "" Then
                                strBuff = argStr & "店"
                            Else
                                strBuff = argStr
                            End If
                        Else
                            strBuff = argStr
                        End If
                    End If
                    '　認証番号  ⑪
                    If argCol = "コンビニ等受取認証番号" Then
                        ' For codes other than "0", when the saved 通販業者コード value is "510001" the
                        ' number is derived from m_kanri_cd as for the convenience kinds (five
                        ' characters ending two before the end, × 67, padded to seven digits);
                        ' otherwise argStr is kept.
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        Else
                            If m_cvs_gyosya_cd = "510001" Then
                                Try
                                    Dim ns_str As String = Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(m_kanri_cd, 7), 5)
                                    If System.Text.RegularExpressions.Regex.IsMatch(ns_str, "[^0-9]+") Then
                                        strBuff = ""
                                    Else
                                        Dim intNo As Decimal
                                        Dim intNo2 As Decimal
                                        intNo = Convert.ToDecimal(ns_str.Trim)
                                        intNo2 = intNo * 67

                                        If Convert.ToString(intNo2).Trim.Length < 7 Then    '134
                                            strBuff = Convert.ToString(intNo2).Trim.PadLeft(7, "0")
                                        Else                                                '1500693
                                            strBuff = Convert.ToString(intNo2).Trim
                                        End If
                                    End If
                                Catch ex As Exception
                                    strBuff = ""
                                End Try
                            Else
                                strBuff = argStr
                            End If
                        End If
                    End If

                    ' コンビニ受取備考1
                    ' コンビニ受取備考2
                    If argCol = "コンビニ受取備考1" Or argCol = "コンビニ受取備考2" Then
                        ' The notes are blank for code "0" and kept for pickups.
                        If m_cvs_hanbetsu_cd = "0" Then
                            strBuff = ""
                        Else
                            strBuff = argStr
                        End If
                    End If
            End Select
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return strBuff
    End Function

    'eKessaiの並び替え
    Private Shared Function eKessai_Sort(ByVal argKind As String, ByVal argDT As DataTable) As DataTable
        ' Reorders EKESSAI and EKESSAI_PCS rows by one placeholder column, Midasi_Kari & the
        ' configured key; when that column is absent the table is returned as is. The columns are
        ' strings, so the order is textual and "10" sorts before "9".
        Dim dt As New DataTable
        dt = argDT.Clone
        Dim SortStr As String
        If argKind <> EKESSAI AndAlso argKind <> EKESSAI_PCS Then
            Return argDT
        End If
        Try
            If argKind = EKESSAI Then
                SortStr = BASE.Midasi_Kari & BASE.EKESSAI_SORT_KEY
            Else
                SortStr = BASE.Midasi_Kari & BASE.EKESSAI_PCS_SORT_KEY
            End If
            If argDT.Columns.IndexOf(SortStr) = -1 Then
                Return argDT
            End If
            Dim ctr As Integer
            Dim drAdd As DataRow()
            ' An empty filter with a sort string returns all rows in that order, and ImportRow
            ' copies them into the empty clone.
            drAdd = argDT.Select("", SortStr)
            For ctr = 0 To drAdd.Count - 1
                dt.ImportRow(drAdd(ctr))
            Next
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function

    '時間帯コード変換
    Private Shared Function TimeZonHenkan(ByVal argStr As String) As String
        ' Maps input codes 60 and 62 to 66 onto 51 to 56 in that order; any other string, "61"
        ' included, passes through unchanged.
        Dim retstr As String = ""
        Select Case argStr
            Case "60"
                retstr = "51"
            Case "62"
                retstr = "52"
            Case "63"
                retstr = "53"
            Case "64"
                retstr = "54"
            Case "65"
                retstr = "55"
            Case "66"
                retstr = "56"
            Case Else
                retstr = argStr
        End Select
        Return retstr
    End Function

    '------------
    '  共通
    '------------
    'ﾃｷｽﾄ区切り関数(１行)
    Private Shared Function StrSplit_Line(ByVal l_strLine As String, ByVal l_strDivider As String, ByVal l_strSiege As String, ByVal l_blTabCheckFlg As Boolean) As String()
        ' Splits one line into fields on l_strDivider, treating l_strSiege as a quote only when it
        ' opens a field. A quoted field ends at quote+divider, so it may contain the divider: with
        ' quote " and divider , the line "a,b",c gives a,b and c. An empty line gives one empty
        ' field. Positions are 1-based, as InStr and Mid use them.
        Dim l_iResultMax As Integer = -1 '区切りで作成した項目数
        Dim l_iPosPre As Integer = 0  '区切り文字の位置
        Dim l_blDelimFlg As Boolean = False '検索で取得するデリミタのフラグ
        Dim l_blEndFlg As Boolean = False
        'Amazonタブ区切り判定 add 2013/12/26
        If l_blTabCheckFlg = True Then
            If m_Kind = AMAZON Then
                If l_strLine.Substring(8, 1) = vbTab Then
                    l_strDivider = vbTab
                    m_AmazonTabFlg = True
                End If
            End If
        End If

        Dim retstr(0) As String
        Do While l_blEndFlg = False
            l_blDelimFlg = False
            '前回分の次から検索
            Dim l_iPosFrom As Integer = l_iPosPre + 1
            If l_strSiege = String.Empty Then   'ｶｯｺが無い場合
                l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strDivider)
            ElseIf Mid(l_strLine, l_iPosFrom, 1) = l_strSiege Then    'ｶｯｺ付属の場合
                l_iPosFrom = l_iPosFrom + 1
                l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strSiege & l_strDivider)
                l_blDelimFlg = True
            Else                                                    'カンマ付属の場合
                l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strDivider)
            End If
            l_iResultMax = l_iResultMax + 1 '項目Max数
            'メモリ領域を確保する
            ReDim Preserve retstr(l_iResultMax)
            ' No divider left, so the rest is the last field; a quoted last field drops its final
            ' character, the closing quote.
            If l_iPosPre = 0 Then   '検索に失敗した場合一番最後の項目情報を取得
                If l_blDelimFlg = True Then
                    retstr(l_iResultMax) = Mid(l_strLine, l_iPosFrom, Len(l_strLine) - l_iPosFrom)
                Else
                    retstr(l_iResultMax) = Mid(l_strLine, l_iPosFrom)
                End If
                l_blEndFlg = True  '配列作成終了フラグ
            Else
                retstr(l_iResultMax) = Mid(l_strLine, l_iPosFrom, l_iPosPre - l_iPosFrom)
                If l_blDelimFlg = True Then
                    l_iPosPre = l_iPosPre + 1
                End If
            End If
        Loop
        Return retstr
    End Function

    '2018/03/29 add str
    Public Shared Function GetCode(ByVal bytes As Byte()) As System.Text.Encoding

        ' Guesses a byte buffer's encoding in stages: control bytes, pure ASCII, JIS escape
        ' sequences, then a vote that counts byte pairs or triples fitting Shift_JIS, EUC-JP and
        ' UTF-8. The strictly largest count wins, and a tie returns Nothing. The only side effect
        ' is setting m_encode when UTF-8 wins, which is all TxtReadToDT uses. Example: E3 81 82
        ' scores sjis 2, euc 0, utf8 3, so UTF-8 wins.
        Dim c1, c2, c3, c4 As Byte
        Dim size As Integer = bytes.Length
        Dim i As Integer

        '一つでもSJISやEUC-JPに使われないバイトがあればUTF-8ではないと判断する
        Dim existsNotUTF8 As Boolean = False
        For i = 0 To size - 1
            c1 = bytes(i)
            ' A byte 0 to 6, 7F or FF leads to Nothing after the scan; a zero byte followed by a
            ' byte up to 7F returns UTF-16 at once.
            If c1 <= 6 OrElse c1 = &H7F OrElse c1 = &HFF Then
                'SJISでもEUC-JPでも使われていないコードを見つけた時
                existsNotUTF8 = True
                If c1 = 0 AndAlso i < size - 1 AndAlso bytes(i + 1) <= &H7F Then
                    '次の文字とペアでUnicodeの可能性がある時
                    Return System.Text.Encoding.Unicode
                End If
            End If
        Next

        If existsNotUTF8 Then
            'UTF-8ではないことがわかった時
            Return Nothing
        End If


        '-------------ASCII--------------
        'ASCIIかどうかを調べる
        Dim canBeASCII As Boolean = True
        For i = 0 To size - 1
            c1 = bytes(i)
            'ASCII以外を見つけた時
            'ESC ( B	ASCII	ISO/JIS	ISO 646 IRV	G0
            'ESC ( J	JIS X 0201 ローマ字	ISO/JIS	ISO 646 に規定される 日本国オプション	G0
            'ESC ( I	JIS X 0201 片仮名	ISO/JIS		G0
            If c1 = &H1B OrElse &H80 <= c1 Then
                canBeASCII = False
                Exit For
            End If
        Next
        ' No ESC byte and no byte at or above 80 means ASCII; an empty buffer also ends here.
        If canBeASCII Then
            'ASCIIがわかった時
            Return System.Text.Encoding.ASCII
        End If

        '-------------JIS---------------
        '次に、JISかどうかを調べる
        For i = 0 To size - 3
            c1 = bytes(i)
            c2 = bytes(i + 1)
            c3 = bytes(i + 2)
            ' Any of the listed ESC sequences means ISO-2022-JP, code page 50220.
            If c1 = &H1B Then
                If c2 = &H24 AndAlso c3 = &H40 Then 'ESC $ @ ・・・JIS X 0208-1978
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf c2 = &H24 AndAlso c3 = &H42 Then ' ESC $ B ・・・JIS X 0208-1983
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
                If c2 = &H28 Then 'ESC ( に続く文字が B または J なら ISO/JIS-ROMAN
                    'ESC ( B	ASCII	ISO/JIS	ISO 646 IRV	G0
                    'ESC ( J	JIS X 0201 ローマ字	ISO/JIS	ISO 646 に規定される 日本国オプション	G0
                    If c3 = &H42 OrElse c3 = &H4A Then
                        Return System.Text.Encoding.GetEncoding(50220)
                    End If
                End If
                If c2 = &H28 AndAlso c3 = &H49 Then 'ESC ( に続く文字が I なら JIS X 0201 片仮名
                    'ESC ( I	JIS X 0201 片仮名	ISO/JIS		G0
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
                If i < size - 3 Then 'さらに調べる
                    c4 = bytes(i + 3)
                    If c2 = &H24 AndAlso c3 = &H28 AndAlso c4 = &H44 Then
                        'ESC $ ( D	JIS X 0212	ISO/JIS		G0
                        Return System.Text.Encoding.GetEncoding(50220)
                    ElseIf i < size - 5 _
                        AndAlso c2 = &H26 AndAlso c3 = &H40 AndAlso c4 = &H1B _
                        AndAlso bytes(i + 4) = &H24 AndAlso bytes(i + 5) = &H42 Then
                        'ESC &  @ ESC  $ B ・・・JIS X 0208-1990
                        Return System.Text.Encoding.GetEncoding(50220)
                    End If
                End If
            End If
        Next
        '-------------EUC, SJIS, UTF-8----------
        'バイナリデータの中に見つかったJIS水準によるコードをカウントする変数を
        'すべて0に初期化する
        Dim sjis As Integer = 0
        Dim euc As Integer = 0
        Dim utf8 As Integer = 0

        'SJISか調べる
        For i = 0 To size - 2
            c1 = bytes(i)
            c2 = bytes(i + 1)

            ' Each counting loop moves i past the bytes it matched, so overlapping matches are not
            ' counted twice; a lone lead byte at the end is not counted.
            If (&H81 <= c1 AndAlso c1 <= &H9F) OrElse (&HE0 <= c1 AndAlso c1 <= &HFC) Then
                '2バイトめがSJIS(1)の範囲内か調べる
                If (&H40 <= c2 AndAlso c2 <= &H7E) OrElse (&H80 <= c2 AndAlso c2 <= &HFC) Then
                    sjis += 2
                    i += 1
                End If
            End If
        Next

        'EUCか調べる
        For i = 0 To size - 2
            c1 = bytes(i)
            c2 = bytes(i + 1)
            If (&HA1 <= c1 AndAlso c1 <= &HFE AndAlso (&HA1 <= c2 AndAlso c2 <= &HFE)) _
                OrElse (c1 = &H8E AndAlso &HA1 <= c2 AndAlso c2 <= &HDF) Then
                'EUC漢字 EUC非漢字(半角カナ)
                euc += 2
                i += 1
            ElseIf i < size - 2 Then
                c3 = bytes(i + 2)
                If c1 = &H8F AndAlso &HA1 <= c2 AndAlso c2 <= &HFE AndAlso (&HA1 <= c3 AndAlso c3 <= &HFE) Then
                    'EUC補助漢字
                    euc += 3
                    i += 2
                End If
            End If
        Next

        'UTF-8を調べる
        For i = 0 To size - 2
            c1 = bytes(i)
            c2 = bytes(i + 1)

            If &HC0 <= c1 AndAlso c1 <= &HDF AndAlso (&H80 <= c2 AndAlso c2 <= &HBF) Then

                utf8 += 2
                i += 1
            ElseIf i < size - 2 Then
                c3 = bytes(i + 2)
                If &HE0 <= c1 AndAlso c1 <= &HEF AndAlso (&H80 <= c2 AndAlso c2 <= &HBF) AndAlso (&H80 <= c3 AndAlso c3 <= &HBF) Then
                    utf8 += 3
                    i += 2
                End If
            End If
        Next

        ' Debug.WriteLine is compiled only into debug builds.
        Debug.WriteLine(String.Format("sjis = {0}, euc = {1}, utf8 = {2}", sjis, euc, utf8))

        '最も多いコードで判断する
        If euc > sjis AndAlso euc > utf8 Then
            ' 51932 is EUC-JP and 932 is Shift_JIS; these results leave m_encode unchanged.
            Return System.Text.Encoding.GetEncoding(51932)
        ElseIf sjis > euc AndAlso sjis > utf8 Then
            Return System.Text.Encoding.GetEncoding(932)
        ElseIf utf8 > euc AndAlso utf8 > sjis Then
            m_encode = True     'utf8の場合
            Return System.Text.Encoding.UTF8
        End If

        'どれとも判断できなかった時
        Return Nothing
    End Function
    '2018/03/29 add end


    'ﾃｷｽﾄ区切り関数(全文)
    Private Shared Function StrSplit_All(ByVal l_strLine As String, ByVal l_strDivider As String, ByVal l_strSiege As String, ByVal argDT As DataTable) As DataTable
        ' Parses the whole body text into rows with argDT's columns, ending a record when the last
        ' column's field reaches a line feed, not when a line ends. So a quoted field may hold
        ' line breaks, which become spaces. Extra fields fold into the last column ("a,b,c,d" in 3
        ' columns gives "c,d" last), and a short line borrows fields from the next one: "a,b" then
        ' "c,d,e" gives a, "b c", "d,e".
        Dim dt As DataTable
        dt = argDT.Copy
        Dim dr As DataRow = dt.NewRow

        Dim l_iResultCol As Integer = dt.Columns.Count - 1  '区切りで作成した項目数
        Dim l_iPosPre As Integer = 0  '区切り文字の位置
        Dim l_blDelimFlg As Boolean = False '検索で取得するデリミタのフラグ
        Dim l_blEndFlg As Boolean = False
        Dim l_iResultMax As Integer = 0
        Dim DelFlg As Boolean = False

        Try
            ' CRLF and lone CR become LF, so only one record end has to be searched for.
            l_strLine = ReplaceNullValueAsString(Replace(Replace(l_strLine, vbNewLine, vbLf), vbCr, vbLf), "")
            'Amazonのエンコード用
            If m_Kind = AMAZON Then
                If m_AmazonTabFlg = True Then
                    l_strDivider = vbTab
                End If
            End If

            Do While l_blEndFlg = False
                l_blDelimFlg = False
                DelFlg = False
                Dim l_iPosFrom As Integer = l_iPosPre + 1
                If l_strSiege = String.Empty Then   'ｶｯｺが無い場合
                    ' The last column runs to the line feed, so it takes in any further dividers.
                    If l_iResultMax = l_iResultCol Then '最後の項目
                        l_iPosPre = InStr(l_iPosFrom, l_strLine, vbLf)
                    ElseIf l_iResultMax = 0 Then '最初の項目
                        ' First column: the nearer of line feed and divider decides. A line feed
                        ' first, or no divider left, means the line has one field, and DelFlg then
                        ' drops the row in progress and restarts at the next line, which is how
                        ' blank lines are skipped. Both missing means the end of the text.
                        Dim l_iPosPre_A = InStr(l_iPosFrom, l_strLine, vbLf)
                        Dim l_iPosPre_B = InStr(l_iPosFrom, l_strLine, l_strDivider)
                        If l_iPosPre_A = l_iPosPre_B Then
                            l_iPosPre = 0
                        ElseIf l_iPosPre_A = 0 Then
                            l_iPosPre = l_iPosPre_B
                        ElseIf l_iPosPre_B = 0 Then
                            l_iPosPre = l_iPosPre_A
                            DelFlg = True
                        ElseIf l_iPosPre_A < l_iPosPre_B Then
                            l_iPosPre = l_iPosPre_A
                            DelFlg = True
                        Else
                            l_iPosPre = l_iPosPre_B
                        End If
                    Else
                        l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strDivider)
                    End If

                ElseIf Mid(l_strLine, l_iPosFrom, 1) = l_strSiege Then    'ｶｯｺ付属の場合
                    ' Quoted field: the same three cases, searching for quote+line feed and
                    ' quote+divider so that dividers and line feeds inside the quotes are kept.
                    l_iPosFrom = l_iPosFrom + 1
                    If l_iResultMax = l_iResultCol Then
                        l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strSiege & vbLf)
                    ElseIf l_iResultMax = 0 Then
                        Dim l_iPosPre_A = InStr(l_iPosFrom, l_strLine, l_strSiege & vbLf)
                        Dim l_iPosPre_B = InStr(l_iPosFrom, l_strLine, l_strSiege & l_strDivider)
                        If l_iPosPre_A = l_iPosPre_B Then
                            l_iPosPre = 0
                        ElseIf l_iPosPre_A = 0 Then
                            l_iPosPre = l_iPosPre_B
                        ElseIf l_iPosPre_B = 0 Then
                            l_iPosPre = l_iPosPre_A
                            DelFlg = True
                        ElseIf l_iPosPre_A < l_iPosPre_B Then
                            l_iPosPre = l_iPosPre_A
                            DelFlg = True
                        Else
                            l_iPosPre = l_iPosPre_B
                        End If
                    Else
                        l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strSiege & l_strDivider)
                    End If
                    l_blDelimFlg = True
                Else                                                    'カラム付属の場合
                    If l_iResultMax = l_iResultCol Then
                        l_iPosPre = InStr(l_iPosFrom, l_strLine, vbLf)
                    ElseIf l_iResultMax = 0 Then
                        Dim l_iPosPre_A = InStr(l_iPosFrom, l_strLine, vbLf)
                        Dim l_iPosPre_B = InStr(l_iPosFrom, l_strLine, l_strDivider)
                        If l_iPosPre_A = l_iPosPre_B Then
                            l_iPosPre = 0
                        ElseIf l_iPosPre_A = 0 Then
                            l_iPosPre = l_iPosPre_B
                        ElseIf l_iPosPre_B = 0 Then
                            l_iPosPre = l_iPosPre_A
                            DelFlg = True
                        ElseIf l_iPosPre_A < l_iPosPre_B Then
                            l_iPosPre = l_iPosPre_A
                            DelFlg = True
                        Else
                            l_iPosPre = l_iPosPre_B
                        End If
                    Else
                        l_iPosPre = InStr(l_iPosFrom, l_strLine, l_strDivider)
                    End If
                End If

                ' End of text: a quoted field drops its final character, the closing quote.
                If l_iPosPre = 0 Then   '検索に失敗した場合一番最後の項目情報を取得
                    If l_blDelimFlg = True Then
                        dr.Item(l_iResultMax) = Mid(l_strLine, l_iPosFrom, Len(l_strLine) - l_iPosFrom)
                    Else
                        dr.Item(l_iResultMax) = Mid(l_strLine, l_iPosFrom)
                    End If
                    l_blEndFlg = True  '配列作成終了フラグ
                Else
                    dr.Item(l_iResultMax) = Mid(l_strLine, l_iPosFrom, l_iPosPre - l_iPosFrom)
                    If l_blDelimFlg = True Then
                        l_iPosPre = l_iPosPre + 1
                    End If
                End If

                ' Line feeds inside a field, from quoted multi-line values or borrowed fields,
                ' become spaces.
                dr.Item(l_iResultMax) = ReplaceNullValueAsString(Replace(dr.Item(l_iResultMax), vbLf, " "), "")

                ' A full row is added. At the end of the text a partial row with at least two
                ' fields is also added, with the missing columns left DBNull; a trailing line feed
                ' after the last record adds nothing.
                If l_iResultMax = l_iResultCol Then
                    dt.Rows.Add(dr)
                    l_iResultMax = 0
                    dr = dt.NewRow
                ElseIf DelFlg Then  '2012/04/17 ※一番最初の項目に欠損があり項目数が減った場合は、その次行を1項目目とする。
                    l_iResultMax = 0
                    dr = dt.NewRow
                Else
                    If l_blEndFlg = True AndAlso l_iResultMax > 0 Then
                        dt.Rows.Add(dr)
                    End If
                    l_iResultMax = l_iResultMax + 1
                End If

            Loop

        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return dt
    End Function

    'テキスト処理 ｛当処理は特殊になることが多々あるので機能個別に作る｝
    Private Shared Function MidB(ByVal strText As String, ByVal iStart As Integer, ByVal iByteSize As Integer) As String
        ' Mid by bytes: characters with code up to 128, U+FF61 to FF9F and U+F8F0 to F8F3 count as
        ' one byte, and all others as two. Returns up to iByteSize bytes from byte iStart
        ' (1-based); iByteSize 0 or less means no limit, and iStart 0 or less returns "". A
        ' two-byte character cut by the start or by the limit becomes a space: for "AあB", MidB(s,
        ' 2, 2) gives "あ" and MidB(s, 3, 2) gives " B".
        Dim intChar As Integer
        Dim strKei As Integer
        Dim strTmp As String
        Dim ctr As Integer
        Dim intByteCount As Integer
        Dim strBuff As String = String.Empty
        ctr = 0
        intByteCount = 0
        If (iStart <= 0) Then
            Return strBuff
        End If
        Try
            For i As Integer = 0 To strText.Length - 1
                ' ctr is the byte position of the current character; a two-byte character adds one
                ' more at the end of the loop.
                ctr = ctr + 1
                strTmp = strText.Substring(i, 1)
                intChar = AscW(strTmp)
                If (intChar >= 0 And intChar <= 128) Or intChar = 63728 Or
                             (intChar >= 65377 And intChar <= 65439) Or
                             (intChar >= 63729 And intChar <= 63731) Then
                    strKei = 0
                Else
                    strKei = 1
                End If
                If strKei = 1 And ctr + 1 = iStart Then
                    strBuff = strBuff & " "
                    intByteCount = intByteCount + 1
                    If iByteSize > 0 And intByteCount >= iByteSize Then Exit For
                ElseIf ctr >= iStart Then
                    If strKei = 0 Then
                        strBuff = strBuff & strTmp
                        intByteCount = intByteCount + 1
                    Else
                        If iByteSize > 0 And intByteCount + 2 > iByteSize Then
                            strBuff = strBuff & " "
                            Exit For
                        Else
                            strBuff = strBuff & strTmp
                            intByteCount = intByteCount + 2
                        End If
                    End If
                    If iByteSize > 0 And intByteCount >= iByteSize Then Exit For
                End If
                If strKei = 1 Then ctr = ctr + 1
            Next
            Return strBuff
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '各々の文字列を埋め込む時の処理
    Private Shared Function StrAppend(ByVal argStr As System.Text.StringBuilder, ByVal argStr_Add As String, _
                                        ByVal argObjKbn As String, ByVal argEndKbn As String)
        ' Appends one field to argStr and returns that same builder: KAKOMI, the trimmed value,
        ' KAKOMI, then KUGIRI, or a line break when argEndKbn is not "0". With KAKOMI " and KUGIRI
        ' , the value " ab " becomes "ab",. A non-"0" argObjKbn writes the value as a whole number
        ' (0 when it does not convert); the callers here all pass "0".
        Dim sb_tmp As New System.Text.StringBuilder
        Dim strValue As String = ""
        Dim strValueNumber As String = ""
        Try
            sb_tmp = argStr
            If argObjKbn = "0" Then
                strValue = ReplaceNullValueAsString(argStr_Add, "").Trim
            Else
                strValueNumber = ReplaceNullValueAsLong(argStr_Add, 0)
                strValue = ReplaceNullValueAsString(strValueNumber, "").Trim
            End If
            sb_tmp.Append(BASE.ExportFile_KAKOMI)
            sb_tmp.Append(strValue)
            sb_tmp.Append(BASE.ExportFile_KAKOMI)
            If argEndKbn = "0" Then
                sb_tmp.Append(BASE.ExportFile_KUGIRI)
            Else
                sb_tmp.Append(vbNewLine)
            End If
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return sb_tmp
    End Function

    '数値を取る際の共通関数
    Private Shared Function GetNumFromStr(ByVal argStr As String) As String
        ' Returns the leading run of ASCII digits after full-width characters are narrowed and the
        ' value is trimmed: "１４時" gives "14", and a value with no leading digit gives "".
        Dim retstr As String = ""
        Dim strBuff As String = ""
        Try
            If ReplaceNullValueAsString(argStr, "") <> "" Then
                strBuff = StrConv(argStr, VbStrConv.Narrow).Trim
                Dim ctr As Integer = 0
                Dim ctr_str As Integer
                For ctr_str = 1 To strBuff.Length
                    If Mid(strBuff, ctr_str, 1) < "0" Then
                        Exit For
                    ElseIf Mid(strBuff, ctr_str, 1) > "9" Then
                        Exit For
                    Else
                        ctr = ctr + 1
                    End If
                Next
                If ctr > 0 Then
                    retstr = strBuff.Substring(0, ctr)
                End If
            End If
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return retstr
    End Function

    '数値を取る際の共通関数（全取得）
    Private Shared Function GetNumFromStrAll(ByVal argStr As String) As String
        ' Collects every ASCII digit after narrowing and drops everything else.
        Dim retstr As String = ""
        Dim strBuff As String = ""
        Try
            If ReplaceNullValueAsString(argStr, "") <> "" Then
                strBuff = StrConv(argStr, VbStrConv.Narrow).Trim
                Dim ctr_str As Integer
                For ctr_str = 1 To strBuff.Length
                    If Mid(strBuff, ctr_str, 1) >= "0" AndAlso Mid(strBuff, ctr_str, 1) <= "9" Then
                        retstr = retstr & Mid(strBuff, ctr_str, 1)
                    End If
                Next
            End If
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return retstr
    End Function


    '日付を取る際の共通関数
    Private Shared Function GetDAYFromStr(ByVal argStr As String) As String
        ' Needs 年, 月 and 日 all present. It reads the number before each one after narrowing and
        ' returns the year as it is, with month and day padded to two digits: "1年2月3日" gives
        ' "10203". A non-numeric part makes CInt throw, and that is rethrown to the caller.
        Dim retstr As String = ""
        Dim strBuff As String = ""
        Try
            If ReplaceNullValueAsString(argStr, "") <> "" Then
                If argStr.IndexOf("年") <> -1 AndAlso argStr.IndexOf("月") <> -1 AndAlso argStr.IndexOf("日") <> -1 Then
                    Dim ctr_D As Integer
                    Dim ctr_M As Integer
                    Dim ctr_Y As Integer
                    strBuff = StrConv(argStr, VbStrConv.Narrow).Trim
                    ctr_Y = CInt(Mid(strBuff, 1, strBuff.IndexOf("年")))
                    strBuff = Mid(strBuff, strBuff.IndexOf("年") + 2)
                    ctr_M = CInt(Mid(strBuff, 1, strBuff.IndexOf("月")))
                    strBuff = Mid(strBuff, strBuff.IndexOf("月") + 2)
                    ctr_D = CInt(Mid(strBuff, 1, strBuff.IndexOf("日")))
                    strBuff = Mid(strBuff, strBuff.IndexOf("日") + 2)
                    retstr = ctr_Y.ToString & ctr_M.ToString("00") & ctr_D.ToString("00")
                End If
            End If
        Catch excExcept As Exception
            Throw excExcept
        End Try
        Return retstr
    End Function
    '   テキストをナルチェック
    Private Shared Function ReplaceNullValueAsString(ByVal databaseValue As Object, ByVal replaceString As String) As String
        ' DBNull or Nothing give replaceString. Anything else goes through Convert.ToString and is
        ' cut at its first NUL character, so "ab" & NUL & "cd" gives "ab". A conversion error
        ' gives "" rather than replaceString.
        Dim checkStr As String = ""

        Try
            If Convert.IsDBNull(databaseValue) = True Or databaseValue Is Nothing Then
                checkStr = replaceString
            Else
                '小さな小細工　バグ0002
                Dim aStr1 As String = String.Empty
                aStr1 = Convert.ToString(databaseValue)
                If aStr1.Length > 0 And aStr1.IndexOf(ControlChars.NullChar) <> -1 Then
                    aStr1 = aStr1.Substring(0, aStr1.IndexOf(ControlChars.NullChar))
                End If
                checkStr = aStr1
            End If
        Catch ex As Exception
            checkStr = ""   '2019/04/27
        End Try

        Return checkStr
    End Function
    '   数をナルチェック
    Private Shared Function ReplaceNullValueAsLong(ByVal databaseValue As Object, ByVal replaceValue As Long) As Long
        ' DBNull, Nothing or an empty string give replaceValue; anything else goes through
        ' Convert.ToInt64. A failure gives 0, not replaceValue, so "12a" yields 0 even when the
        ' replacement is -1.
        Dim checkValue As Long = 0
        Try
            If Convert.IsDBNull(databaseValue) = True Or databaseValue Is Nothing Then
                checkValue = replaceValue
            Else
                If databaseValue.ToString = "" Then
                    checkValue = replaceValue
                Else
                    checkValue = Convert.ToInt64(databaseValue)
                End If
            End If
        Catch ex As Exception
            checkValue = 0  '2019/04/27
        End Try


        Return checkValue
    End Function

    'バイト数調査
    Public Shared Function LpcLengthB(ByVal argExpression As String) As Integer

        ' A SqlString built from a String takes the current culture's locale, and
        ' GetNonUnicodeBytes encodes with that locale's ANSI code page, so the byte lengths the
        ' YUPA rules test depend on the culture of the machine.
        Dim s As New SqlTypes.SqlString(argExpression)

        ' 日本語（CP932）エンコーディングは文字が 1 ～ 2 バイトになる
        Dim bs As Byte() = s.GetNonUnicodeBytes()
        Return bs.Length

    End Function

End Class
