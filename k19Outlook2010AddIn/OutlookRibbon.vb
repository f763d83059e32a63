' Builds the add-in's Outlook ribbon and answers the ribbon callbacks that drive translation,
' dictionary, speech, style and touch-watch commands. GetCustomUI assembles the ribbon XML from
' embedded resource fragments, picking fragments by ribbon ID, engine-pair count and whether two
' external ProgIDs are found. Ribbon_Load must run before any command that calls
' InvalidateControl, because it stores the IRibbonUI those calls use. Most callbacks pass their
' work to the shared add-in object, while this class caches engine availability in IsEngineEnable
' and the watch state in m_watch. Selecting an engine pair, source or target goes through
' ChangeEnginePair, which refreshes the controls whose enabled state depends on that cache.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Office = Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

<System.Runtime.InteropServices.ComVisible(True)> _
Partial Public Class OutlookRibbon
    Implements Office.IRibbonExtensibility


#Region "コマンドリボンXMLファイルの解決文字列"

    ''' <summary>
    ''' Placeholder tokens in the base ribbon XML; GetCustomUI replaces each one with a fragment or
    ''' an empty string, so no token is left in the returned XML.
    ''' </summary>
    Private Const fXmlReplaseEnginePair As String = "###SELECT_ENGINE_PAIR###"
    Private Const fXmlReplaseSearchTrans As String = "###SEARCH_TRANS###"
    Private Const fXmlReplaseLVSpeech As String = "###LV_SPEECH###"

#End Region

#Region "コマンドリボンXMLファイル名定数"

    ''' <summary>
    ''' Manifest resource names, matched case-insensitively by GetResourceText; the "2" variants are
    ''' used for ribbon IDs other than mail compose, mail read and RSS.
    ''' </summary>
    Private Const fOutlookXMLBaseFile As String = "k19Outlook2010AddIn.OutlookRibbon.xml"
    Private Const fOutlookXMLBaseFile2 As String = "k19Outlook2010AddIn.OutlookRibbon2.xml"
    Private Const fOutlookXMLBIFile As String = "k19Outlook2010AddIn.OutlookEngine_BI.xml"
    Private Const fOutlookXMLMLFile As String = "k19Outlook2010AddIn.OutlookEngine_ML.xml"
    Private Const fOutlookXMLSTFile As String = "k19Outlook2010AddIn.OutlookSearchTrans.xml"
    Private Const fOutlookXMLSTFile2 As String = "k19Outlook2010AddIn.OutlookSearchTrans2.xml"
    Private Const fOutlookXMLLSFile As String = "k19Outlook2010AddIn.OutlookLVSpeech.xml"
    Private Const fOutlookXMLLSFile2 As String = "k19Outlook2010AddIn.OutlookLVSpeech2.xml"

#End Region

#Region "プログラムID定数"

    ''' <summary>
    ''' Whether a lookup for each ProgID returns something decides if the search-translation and
    ''' speech fragments are put into the ribbon.
    ''' </summary>
    Private Const kProgID_SearchTranslator As String = "K19SearchTranslator.Application"
    Private Const kProgID_LVSpeech As String = "K19Agent.LVSpeech"

#End Region

#Region "コマンドID定数"

    ''' <summary>
    ''' Control IDs compared with control.Id and passed to InvalidateControl, so they must match the
    ''' IDs in the ribbon XML resources; the pair, source, target and style prefixes get a two-digit
    ''' index appended.
    ''' </summary>
    Private Const fEngiePairItemID As String = "K19_Engie"
    Private Const fEngieSourceItemID As String = "K19_Source"
    Private Const fEngieTargetItemID As String = "K19_Target"
    Private Const fEngieStyleItemID As String = "K19_Style"
    Private Const fSelectStyleItemID As String = "K19_SelectStyle"
    Private Const fTranslation1OverwriteItemID As String = "K19_Translation1Overwrite"
    Private Const fTranslationInsertItemID As String = "K19_TranslationInsert"
    Private Const fSendToTAItemID As String = "K19_SendToTA"
    Private Const fDictionaryViewerItemID As String = "K19_DictionaryViewer"
    Private Const fSearchTranslationItemID As String = "K19_SearchTranslation"
    Private Const fStyleManagerItemID As String = "K19_StyleManager"
    Private Const fTouchTransID As String = "K19_TouchTrans"
    Private Const fTouchDictID As String = "K19_TouchDict"
#End Region

#Region "エラーメッセージ文言定数"

    ''' <summary>
    ''' Message box texts; the three selection messages of each group are passed as a set to
    ''' GetSelectedText_InToolbar.
    ''' </summary>
    Private Const ERROR_NO_SELITEM As String = "翻訳するアイテムを選択してください。"
    Private Const ERROR_NO_SELTEXT As String = "翻訳するテキストを選択してください。"
    Private Const ERROR_NOT_ITEMS As String = "複数のアイテムを同時に翻訳することはできません。"
    Private Const ERROR_NOT_TRANS_ITEM As String = "メッセージ,RSS,投稿,予定,連絡先,仕事,メモ以外は翻訳できません。"

    Private Const ERROR_NOT_TRANS_TEXT As String = "テキスト形式かリッチテキスト形式以外のテキストは翻訳できません。"
    Private Const ERROR_TRANSLATION As String = "翻訳に失敗しました。"
    Private Const ERROR_EXECUTE_ As String = "の起動に失敗しました。"
    Private Const ERROR_SHOW_ As String = "の表示に失敗しました。"

    Private Const ERROR_NO_SELITEM_SP As String = "読み上げるアイテムを選択してください。"
    Private Const ERROR_NOT_SPEECH_TEXT As String = "テキスト形式かリッチテキスト形式以外のテキストは読み上げできません。"
    Private Const ERROR_NOT_SPEECH_ITEMS As String = "複数のアイテムを同時に読み上げることはできません。"

#End Region

#Region "アドイン名称"

    ''' <summary>
    ''' Used as the title of every message box shown by this class.
    ''' </summary>
    Private Const AddinName As String = "コリャ英和！一発翻訳 2016 for Outlook 2010/2013"

#End Region

#Region "メンバー変数"

    ''' <summary>
    ''' Set by Ribbon_Load; stays Nothing until Office calls it, and every InvalidateControl call
    ''' depends on it.
    ''' </summary>
    Private ribbon As Office.IRibbonUI
    ''' <summary>
    ''' Cached engine availability, returned by the button and translation enable callbacks and
    ''' refreshed only by ChangeEnginePair.
    ''' </summary>
    Private IsEngineEnable As Boolean
    Private NewWindow As Boolean
    ''' <summary>
    ''' True while a touch watch mode is on; passed to SetWatch together with TSelectedindex.
    ''' </summary>
    Private m_watch As Boolean = False
    Private m_watchCommand As WATCHCOMMAND = WATCHCOMMAND.TRANSLATE
    Private flgChkSample As Boolean

#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' Settings, engines and styles are initialized in this order before availability is read, so
    ''' the first ribbon query sees a loaded engine state.
    ''' </summary>
    Public Sub New(ByRef Addin As ThisAddIn)
        Me.fThisAddin = Addin
        fThisAddin.LoadSettings()
        fThisAddin.InitializeEngines()
        fThisAddin.InitializeStyles()
        IsEngineEnable = fThisAddin.IsEngineAvailable
    End Sub

#End Region

#Region "IRibbonExtensibility メンバー"

    ''' <summary>
    ''' Returns the ribbon XML for the requested ribbon ID by filling the base template's three
    ''' placeholders in turn.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Office.IRibbonExtensibility.GetCustomUI
        Dim xmlBase As String
        Dim xmlBI As String
        Dim xmlML As String
        Dim xmlST As String
        Dim xmlLS As String
        Dim xml As String
        'リボンでの呼び出し 
        xml = String.Empty
        ' Mail compose, mail read and RSS windows use the first base, search and speech files;
        ' every other ribbon ID takes the Else branch with the "2" files, while the engine
        ' fragments are shared.
        If ribbonID = "Microsoft.Outlook.Mail.Compose" Or ribbonID = "Microsoft.Outlook.Mail.Read" Or ribbonID = "Microsoft.Outlook.RSS" Then
            xmlBase = GetResourceText(fOutlookXMLBaseFile)
            xmlBI = GetResourceText(fOutlookXMLBIFile)
            xmlML = GetResourceText(fOutlookXMLMLFile)
            xmlST = GetResourceText(fOutlookXMLSTFile)
            xmlLS = GetResourceText(fOutlookXMLLSFile)
            ' More than two engine pairs selects the ML fragment and two or fewer the BI one; a
            ' count of 3 gives ML, a count of 2 gives BI.
            If fThisAddin.GetEnginePairCount > 2 Then
                xml = xmlBase.Replace(fXmlReplaseEnginePair, xmlML)
            Else
                xml = xmlBase.Replace(fXmlReplaseEnginePair, xmlBI)
            End If
            ' With no ProgID found the placeholder is replaced by an empty string, so that group
            ' is left out of the ribbon.
            If Not DalleTia.Interfaces.ProgIdLookup.Find(kProgID_SearchTranslator) Is Nothing Then
                xml = xml.Replace(fXmlReplaseSearchTrans, xmlST)
            Else
                xml = xml.Replace(fXmlReplaseSearchTrans, "")
            End If
            If Not DalleTia.Interfaces.ProgIdLookup.Find(kProgID_LVSpeech) Is Nothing Then
                xml = xml.Replace(fXmlReplaseLVSpeech, xmlLS)
            Else
                xml = xml.Replace(fXmlReplaseLVSpeech, "")
            End If
        Else
            xmlBase = GetResourceText(fOutlookXMLBaseFile2)
            xmlBI = GetResourceText(fOutlookXMLBIFile)
            xmlML = GetResourceText(fOutlookXMLMLFile)
            xmlST = GetResourceText(fOutlookXMLSTFile2)
            xmlLS = GetResourceText(fOutlookXMLLSFile2)
            If fThisAddin.GetEnginePairCount > 2 Then
                xml = xmlBase.Replace(fXmlReplaseEnginePair, xmlML)
            Else
                xml = xmlBase.Replace(fXmlReplaseEnginePair, xmlBI)
            End If
            If Not DalleTia.Interfaces.ProgIdLookup.Find(kProgID_SearchTranslator) Is Nothing Then
                xml = xml.Replace(fXmlReplaseSearchTrans, xmlST)
            Else
                xml = xml.Replace(fXmlReplaseSearchTrans, "")
            End If
            If Not DalleTia.Interfaces.ProgIdLookup.Find(kProgID_LVSpeech) Is Nothing Then
                xml = xml.Replace(fXmlReplaseLVSpeech, xmlLS)
            Else
                xml = xml.Replace(fXmlReplaseLVSpeech, "")
            End If
        End If

        Return xml
    End Function

#End Region

#Region "リボンコールバック メソッド"

    ''' <summary>
    ''' Office calls this on ribbon load; the stored reference is needed before any invalidation.
    ''' </summary>
    Public Sub Ribbon_Load(ByVal ribbonUI As Office.IRibbonUI)
        Me.ribbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Loads ribbon images by name through PictureConverter.
    ''' </summary>
    Public Function getImages(ByVal imageName As String) As stdole.IPictureDisp
        Return PictureConverter.ResourcePictureDisp(imageName)
    End Function
#Region "エンジン/辞書関連"
    Public Function GetSelectEngineCount(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetEnginePairCount
    End Function

    Public Function GetSelectedEnginePair(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEnginePair
    End Function

    ''' <summary>
    ''' Builds item IDs by appending the index formatted with at least two digits: index 3 gives
    ''' "K19_Engie03", index 12 gives "K19_Engie12" and index 123 gives "K19_Engie123".
    ''' </summary>
    Public Function GetSelectEngineItemID(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fEngiePairItemID + index.ToString("d2")
    End Function

    Public Function GetSelectEngineItemLabel(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEnginePairName(index)
    End Function

    Public Function GetSelectEngineEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return True
    End Function

    Public Function GetSelectSourceCount(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetEngineSourceCount
    End Function

    Public Function GetSelectedEngineSource(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEngineSource
    End Function

    Public Function GetSelectSourceItemID(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fEngieSourceItemID + index.ToString("d2")
    End Function

    Public Function GetSelectSourceItemLabel(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEngineSourceName(index)
    End Function

    Public Function GetEngineSourceEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return True
    End Function

    Public Function GetSelectTargetCount(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetEngineTargetCount
    End Function

    Public Function GetSelectedEngineTarget(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEngineTarget
    End Function

    Public Function GetSelectTargetItemID(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fEngieTargetItemID + index.ToString("d2")
    End Function

    Public Function GetSelectTargetItemLabel(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEngineTargetName(index)
    End Function

    Public Function GetEngineTargetEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Styles are initialized again each time Office asks for the count, so the list is rebuilt
    ''' after an engine change has invalidated it.
    ''' </summary>
    Public Function GetEngineStyleCount(ByVal control As Office.IRibbonControl) As Integer
        fThisAddin.InitializeStyles()
        Return fThisAddin.GetEngineStyleCount
    End Function

    Public Function GetSelectedEngineStyle(ByVal control As Office.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEngineStyle
    End Function

    Public Function GetEngineStyleItemID(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fEngieStyleItemID + index.ToString("d2")
    End Function

    Public Function GetEngineStyleItemLabel(ByVal control As Office.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEngineStyleName(index)
    End Function

    ''' <summary>
    ''' The style dropdown is disabled when the current engine has no styles.
    ''' </summary>
    Public Function GetEngineStyleEnabled(ByVal control As Office.IRibbonControl) As Boolean
        If fThisAddin.GetEngineStyleCount = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function GetTranslationOverwriteEnabled() As Boolean
        On Error Resume Next
        Dim app As Microsoft.Office.Interop.Word.Application
        ' The active inspector's Word editor is checked. Errors from these interop calls are
        ' suppressed, and one in the test below resumes into its Then branch, which disables.
        app = CType(fThisAddin.Application.ActiveInspector.WordEditor.Application, Word.Application)
        Dim doc As Microsoft.Office.Interop.Word.Document
        doc = app.ActiveDocument
        If doc.ProtectionType <> Word.WdProtectionType.wdNoProtection Then
            Return False
        Else
            Return IsEngineEnable
        End If
    End Function

    ''' <summary>
    ''' Works like GetTranslationOverwriteEnabled: with no usable Word editor or document, the error
    ''' resumes into the Then branch and the command counts as disabled.
    ''' </summary>
    Public Function GetTranslationInsertEnabled() As Boolean
        On Error Resume Next
        Dim app As Microsoft.Office.Interop.Word.Application
        app = CType(fThisAddin.Application.ActiveInspector.WordEditor.Application, Word.Application)
        Dim doc As Microsoft.Office.Interop.Word.Document
        doc = app.ActiveDocument
        If doc.ProtectionType <> Word.WdProtectionType.wdNoProtection Then
            Return False
        Else
            Return IsEngineEnable
        End If
    End Function

    ''' <summary>
    ''' Returns False silently when there is no explorer; with an explorer, it reports an empty or
    ''' unreadable selection to the user and returns False.
    ''' </summary>
    Private Function IsExplorerOpen_InToolbar() As Boolean
        Dim currExplorer As Microsoft.Office.Interop.Outlook.Explorer
        Dim selItem As Microsoft.Office.Interop.Outlook.Selection
        currExplorer = fThisAddin.Application.ActiveExplorer
        If currExplorer Is Nothing Then Return False
        IsExplorerOpen_InToolbar = True

        ' Errors from reading the selection are suppressed, so a failing Selection call leads to
        ' the message and False instead of an exception.
        On Error Resume Next
        selItem = fThisAddin.Application.ActiveExplorer.Selection
        If selItem Is Nothing Or selItem.Count = 0 Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            IsExplorerOpen_InToolbar = False
        Else

        End If

    End Function

    ''' <summary>
    ''' True only when Outlook has an active explorer.
    ''' </summary>
    Private Function IsDocumentOpen_InToolbar() As Boolean
        Dim currExplorer As Microsoft.Office.Interop.Outlook.Explorer
        currExplorer = fThisAddin.Application.ActiveExplorer
        If currExplorer Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Accepts six item classes (mail, appointment, contact, task, note, post); any other class,
    ''' such as a meeting request, returns False.
    ''' </summary>
    Private Function IsTranslateItem_InToolbar(ByVal nType As Long) As Boolean
        If nType = Microsoft.Office.Interop.Outlook.OlObjectClass.olMail Or _
            nType = Microsoft.Office.Interop.Outlook.OlObjectClass.olAppointment Or _
            nType = Microsoft.Office.Interop.Outlook.OlObjectClass.olContact Or _
            nType = Microsoft.Office.Interop.Outlook.OlObjectClass.olTask Or _
            nType = Microsoft.Office.Interop.Outlook.OlObjectClass.olNote Or _
            nType = Microsoft.Office.Interop.Outlook.OlObjectClass.olPost Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the text to send for the single selected explorer item, or "" after showing the
    ''' matching caller-supplied message; callers test Length &gt; 0 to know whether to proceed.
    ''' </summary>
    Private Function GetSelectedText_InToolbar(ByVal noItem As String, ByVal manyItems As String, ByVal notItems As String) As String
        On Error Resume Next
        GetSelectedText_InToolbar = ""
        Dim selItem As Microsoft.Office.Interop.Outlook.Selection
        selItem = fThisAddin.Application.ActiveExplorer.Selection
        If selItem Is Nothing Or selItem.Count = 0 Then
            MsgBox(noItem, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        ' The checks run in order: no selection, then more than one item, then an item class
        ' outside IsTranslateItem_InToolbar.
        If selItem.Count > 1 Then
            MsgBox(manyItems, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        If (Not IsTranslateItem_InToolbar(selItem.Item(1).Class)) Then
            MsgBox(notItems, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        Dim mItem As Object
        mItem = selItem.Item(1)


        ' The item's inspector gives access to its Word editor so the selected text can be read.
        Dim myInspector As Microsoft.Office.Interop.Outlook.Inspector
        myInspector = mItem.GetInspector
        Dim app As Microsoft.Office.Interop.Word.Application
        app = CType(myInspector.WordEditor.Application, Word.Application)

        ' With no selection text, or a collapsed selection, the whole item body is returned; Start
        ' 10 and End 10 returns the body, while Start 10 and End 25 returns the 15 selected
        ' characters.
        If app.Selection.Text Is Nothing Then
            GetSelectedText_InToolbar = selItem.Item(1).Body
            Exit Function
        Else
            If app.Selection.Start = app.Selection.End Then
                GetSelectedText_InToolbar = selItem.Item(1).Body
            Else
                GetSelectedText_InToolbar = app.Selection.Text
            End If
            Exit Function
        End If

    End Function

    Public Function GetButtonEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return IsEngineEnable
    End Function

    ''' <summary>
    ''' Speech buttons follow the add-in's agent-speech flag rather than engine availability.
    ''' </summary>
    Public Function GetAddinSpeechEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.IsAgentSpeech
    End Function

    ''' <summary>
    ''' Pair, source and target changes all go through ChangeEnginePair so that dependent controls
    ''' are refreshed.
    ''' </summary>
    Public Sub OnSelectEngine(ByVal control As Office.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEnginePairIndex(index)
        ChangeEnginePair()
    End Sub

    Public Sub OnSelectSource(ByVal control As Office.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEngineSourceIndex(index)
        ChangeEnginePair()
    End Sub

    Public Sub OnSelectTarget(ByVal control As Office.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEngineTargetIndex(index)
        ChangeEnginePair()
    End Sub

    ''' <summary>
    ''' A style change only stores the index; it does not affect engine availability, so no
    ''' invalidation is needed.
    ''' </summary>
    Public Sub OnSelectStyle(ByVal control As Office.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEngineStyleIndex(index)
    End Sub

#End Region

#Region "常駐ボタン関連"
    ''' <summary>
    ''' TSelectedindex 0 enables both touch buttons, 1 enables only the touch-translation button, 2
    ''' only the touch-dictionary button, and any other value disables both.
    ''' </summary>
    Public Function Watch_getEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Watch_getEnabled = False
        Select Case fThisAddin.TSelectedindex
            Case 0
                Watch_getEnabled = True
            Case 1
                If control.Id = fTouchTransID Then Watch_getEnabled = True
            Case 2
                If control.Id = fTouchDictID Then Watch_getEnabled = True
        End Select
    End Function

    ''' <summary>
    ''' Pressing a toggle turns the other mode's form off and hides it; releasing either one clears
    ''' both form flags and resets the index to 0.
    ''' </summary>
    Public Sub OnWatch(ByVal control As Office.IRibbonControl, ByVal pressed As Boolean)
        Try
            If pressed Then
                m_watch = True
                Select Case control.Id
                    Case fTouchTransID
                        fThisAddin.TSelectedindex = 1
                        m_watchCommand = WATCHCOMMAND.TRANSLATE
                        fThisAddin.TouchLookupFormOpend = False
                        fThisAddin.TouchTranslationFormOpend = True
                        fThisAddin.HideTouchLookupForm()
                    Case fTouchDictID
                        fThisAddin.TSelectedindex = 2
                        m_watchCommand = WATCHCOMMAND.LOOKUP
                        fThisAddin.TouchLookupFormOpend = True
                        fThisAddin.TouchTranslationFormOpend = False
                        fThisAddin.HideTouchTranslationForm()
                    ' An unknown control ID still sets m_watch to True but leaves the index at 0.
                    Case Else
                        fThisAddin.TSelectedindex = 0
                End Select
            Else
                m_watch = False
                fThisAddin.TouchLookupFormOpend = False
                fThisAddin.TouchTranslationFormOpend = False
                fThisAddin.TSelectedindex = 0
            End If
            ' Both toggles are invalidated because the state of each one depends on the shared
            ' TSelectedindex and form flags.
            ribbon.InvalidateControl(fTouchDictID)
            ribbon.InvalidateControl(fTouchTransID)
            fThisAddin.SetWatch(m_watch, fThisAddin.TSelectedindex, "OUTLOOK")
        Catch ex As FileNotFoundException
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pressed state comes from the add-in's form flag, which OnWatch keeps in step with the
    ''' toggle.
    ''' </summary>
    Public Function TouchTrans_getPressed(ByVal control As Office.IRibbonControl) As Boolean
        TouchTrans_getPressed = fThisAddin.TouchTranslationFormOpend
    End Function

    Public Function TouchDict_getPressed(ByVal control As Office.IRibbonControl) As Boolean
        TouchDict_getPressed = fThisAddin.TouchLookupFormOpend
    End Function

    ''' <summary>
    ''' Toggles touch translation: if a translate watch form exists, watching is turned off with
    ''' index 0, otherwise it is turned on with index 1.
    ''' </summary>
    Public Sub OnTouchTrans(ByVal control As Office.IRibbonControl)
        Try
            If fThisAddin.ExistWatchForm(WATCHCOMMAND.TRANSLATE) Then
                m_watch = False
                fThisAddin.TSelectedindex = 0
            Else
                m_watch = True
                fThisAddin.TSelectedindex = 1
            End If
            ribbon.InvalidateControl(fTouchDictID)
            ribbon.InvalidateControl(fTouchTransID)
            fThisAddin.SetWatch(m_watch, fThisAddin.TSelectedindex, "OUTLOOK")
        Catch ex As FileNotFoundException
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same toggle as OnTouchDict's translation counterpart, but checks the lookup form and uses
    ''' index 2.
    ''' </summary>
    Public Sub OnTouchDict(ByVal control As Office.IRibbonControl)
        Try
            If fThisAddin.ExistWatchForm(WATCHCOMMAND.LOOKUP) Then
                m_watch = False
                fThisAddin.TSelectedindex = 0
            Else
                m_watch = True
                fThisAddin.TSelectedindex = 2
            End If
            ribbon.InvalidateControl(fTouchDictID)
            ribbon.InvalidateControl(fTouchTransID)
            fThisAddin.SetWatch(m_watch, fThisAddin.TSelectedindex, "OUTLOOK")
        Catch ex As FileNotFoundException
            Console.WriteLine(ex.Message)
        End Try
    End Sub
#End Region
#End Region

#Region "コマンド コールバック メソッド"

#Region "翻訳/辞書関連"
    ''' <summary>
    ''' Overwrites the translation in the open document when it is editable and an engine is
    ''' available; otherwise it opens the translation viewer with argument 1, where the insert path
    ''' passes 0.
    ''' </summary>
    Public Sub OnTranslationOverwrite(ByVal control As Office.IRibbonControl)
        If GetTranslationOverwriteEnabled() Then
            fThisAddin.TranslationOverwrite()
        Else
            fThisAddin.LaunchTranslationViewer2(1)
        End If
    End Sub

    ''' <summary>
    ''' Explorer variant: translates the selected items, passing False here and True for the insert
    ''' variant.
    ''' </summary>
    Public Sub OnTranslationOverwrite2(ByVal control As Office.IRibbonControl)
        If Not IsExplorerOpen_InToolbar() Then Exit Sub
        fThisAddin.TranslateSelItems(fThisAddin.Application.ActiveExplorer.Selection, False)
    End Sub

    Public Sub OnTranslationInsert(ByVal control As Office.IRibbonControl)
        If GetTranslationInsertEnabled() Then
            fThisAddin.TranslationInsert()
        Else
            fThisAddin.LaunchTranslationViewer2(0)
        End If
    End Sub

    Public Sub OnTranslationInsert2(ByVal control As Office.IRibbonControl)
        If Not IsExplorerOpen_InToolbar() Then Exit Sub
        fThisAddin.TranslateSelItems(fThisAddin.Application.ActiveExplorer.Selection, True)
    End Sub

    Public Sub OnSendToTA(ByVal control As Office.IRibbonControl)
        fThisAddin.SendToTA()
    End Sub

    ''' <summary>
    ''' Sends the selected text, or the whole body when nothing is selected, only when
    ''' GetSelectedText_InToolbar returned non-empty text.
    ''' </summary>
    Public Sub OnSendToTA2(ByVal control As Office.IRibbonControl)
        Dim selText As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM, ERROR_NOT_ITEMS, ERROR_NOT_TRANS_ITEM)
        If selText.Length > 0 Then fThisAddin.SendToTA2(selText)
    End Sub

    Public Sub OnTranslationViewer(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchTranslationViewer()
    End Sub

    Public Sub OnDictionaryViewer(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchDictionaryViewer()
    End Sub

    Public Sub OnDictionaryViewer2(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchDictionaryViewer2()
    End Sub

    Public Sub OnSearchTranslation(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchSearchTranslation()
    End Sub

    Public Sub OnSearchTranslation2(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchSearchTranslation2()
    End Sub

#End Region

#Region "読み上げ関連"
    Public Sub OnAddinSpeech(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchAddinSpeech()
    End Sub

    ''' <summary>
    ''' Reuses the selection helper with the speech messages; the text-format message fills the
    ''' item-type slot.
    ''' </summary>
    Public Sub OnAddinSpeech2(ByVal control As Office.IRibbonControl)
        Dim selText As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM_SP, ERROR_NOT_SPEECH_ITEMS, ERROR_NOT_SPEECH_TEXT)
        If selText.Length > 0 Then fThisAddin.LaunchAddinSpeech2(selText)
    End Sub
#End Region

#Region "スタイル関連"
    Public Sub OnStyleManager(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchStyleManager()
    End Sub
#End Region

#Region "フォント関連"
    Public Sub OnFontPrefsEditor(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchFontPrefsEditor()
    End Sub
#End Region

#Region "ヘルプ表示"
    Public Sub OnAddinHelp(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchHtmlHelp()
    End Sub

    Public Sub OnAddinHelp2(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchHtmlHelp2()
    End Sub

#End Region
#End Region

#Region "無効化処理"
    ''' <summary>
    ''' The style dropdown is always invalidated because the style list depends on the chosen pair.
    ''' </summary>
    Private Sub ChangeEnginePair()
        ribbon.InvalidateControl(fSelectStyleItemID)
        Dim bAvailable As Boolean = fThisAddin.IsEngineAvailable
        ' The engine-dependent buttons are invalidated only when availability actually flips, and
        ' the cache is updated so their enable callbacks return the new value.
        If IsEngineEnable <> bAvailable Then
            ribbon.InvalidateControl(fTranslation1OverwriteItemID)
            ribbon.InvalidateControl(fTranslationInsertItemID)
            ribbon.InvalidateControl(fSendToTAItemID)
            ribbon.InvalidateControl(fDictionaryViewerItemID)
            ribbon.InvalidateControl(fSearchTranslationItemID)
            ribbon.InvalidateControl(fStyleManagerItemID)
            IsEngineEnable = bAvailable
        End If
    End Sub

#End Region

#Region "ヘルパー関数"

    ''' <summary>
    ''' Scans the manifest resource names for a case-insensitive match and returns the whole stream
    ''' as text; returns Nothing when no name matches.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim resourceNames As String() = asm.GetManifestResourceNames()
        Dim i As Integer
        For i = 0 To resourceNames.Length - 1
            If [String].Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As StreamReader = New StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next i
        Return Nothing
    End Function
#End Region

End Class
