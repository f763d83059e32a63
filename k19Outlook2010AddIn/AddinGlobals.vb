Imports Office = Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' What ThisAddIn shares across the add-in: the library and engine objects, the ribbon, the Outlook
''' 2007 toolbar, the state of a running selection translation, help locations and messages.
''' </summary>
Public Module AddinGlobals

    Public Const AddinName As String = "コリャ英和！一発翻訳 2016 for Outlook 2010/2013"

    Public Const ERROR_NO_SELITEM As String = "翻訳するアイテムを選択してください。"
    Public Const ERROR_NOT_ITEMS As String = "複数のアイテムを同時に翻訳することはできません。"
    Public Const ERROR_NOT_TRANS_ITEM As String = "メッセージ,RSS,投稿,予定,連絡先,仕事,メモ以外は翻訳できません。"
    Public Const ERROR_NO_TEXT As String = "翻訳するテキストを選択してください。"

    ' Word's line break (vertical tab).
    Public Const lvxCodeCR As Integer = 11
    ' Word's paragraph mark.
    Public Const lvxCodeCRLF As Integer = 13

    ' Subkeys under the library's engine status key: the ribbon's choices and the toolbar's.
    Public Const fRegistrySubkey As String = "Outlook2010"
    Public Const fRegistrySubkey_InToolbar As String = "Outlook2007"

    Public Const fToolBarName As String = "K19 Translation"

    ' Help file under the product's install folder, and its topics.
    Public Const fHtmlHelpFile As String = "\k19OutlookAddin.chm"
    Public Const fHelpContents_item As String = "translate_item.htm"
    Public Const fHelpContents_top As String = "index.htm"

    Public AddinLib As AddinCommonLibrary.CommonLibrary
    Public AddinLib_InToolbar As AddinCommonLibrary.CommonLibrary
    Public fXlateHelper As LVXHELPERLib.XlateHelper
    Public fVBAHelper As LVXHELPERLib.VBAHelper
    Public ribbon As OutlookRibbon

    Public g_CommandBars As Office.CommandBars
    Public g_CommandBar As Office.CommandBar
    Public IsEngineEnable As Boolean

    Public fAppBase As Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    ' The block of the selection being gathered for translation.
    Public m_myTransRange As Word.Range
    Public m_lTransCount As Long
    Public m_strSource As String
    Public m_bInsert As Boolean
    Public m_wdSelection As Word.Selection
    Public m_strSrcFont As String
    Public m_strDstFont As String

End Module
