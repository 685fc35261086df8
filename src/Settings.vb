''' <summary>
''' The values of YPRFC.xml, which BusClass.GetSettings reads with XmlSerializer. Every value is
''' text, and one missing from the file stays Nothing.
''' </summary>
Public Class Settings
    ''' <summary>
    ''' XmlSerializer matches each public read-write property to the element of the same name, so
    ''' renaming a property here changes which element of YPRFC.xml it is read from.
    ''' </summary>
    Public Property ErrMsg000 As String
    Public Property ErrMsg002 As String
    Public Property ErrMsg003 As String
    Public Property ErrMsg004 As String
    Public Property ErrMsg005 As String
    Public Property ErrMsg999 As String
    ''' <summary>
    ''' XmlSerializer fills only public read-write properties through the default parameterless
    ''' constructor, so a property made read-only here would keep its initial value and never be
    ''' filled from YPRFC.xml.
    ''' </summary>
    Public Property ExportFile_NM As String
    Public Property ExportFile_TM As String
    Public Property ExportFile_EX As String
    Public Property ExportFile_KAKOMI As String
    Public Property ExportFile_KUGIRI As String
    Public Property ExportFile_MIDASI As String
    Public Property Midasi_Kari As String
    Public Property Midasi_Yahoo As String
    Public Property Midasi_Yahoo_V2_8 As String
    Public Property YAHOO_KEY As String
    Public Property YAHOO_V2_8_KEY As String
    Public Property AMAZON_KEY1 As String
    Public Property AMAZON_KEY2 As String
    Public Property RAKUTEN_TSUJO_SIKIBETU As String
    Public Property RAKUTEN_KYODO_SIKIBETU As String
    Public Property RAKUTEN_AUCTION_SIKIBETU As String
    Public Property RAKUTEN_PAY_SIKIBETU As String
    Public Property RAKUTEN_CONVENIENCE_SIKIBETU As String
    Public Property RAKUTEN_CONVENIENCE_PAY_SIKIBETU As String
    Public Property RAKUTEN_MUKOU As String
    Public Property EKESSAI_MOTO_STARTPOS As String
    Public Property EKESSAI_MOTO_SIKIBETU As String
    Public Property EKESSAI_SORT_KEY As String
    Public Property EKESSAI_PCS_SORT_KEY As String
End Class
