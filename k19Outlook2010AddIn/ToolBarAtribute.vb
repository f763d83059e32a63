Imports Office = Microsoft.Office.Core

''' <summary>
''' The Outlook 2007 toolbar's controls, by index: 0 engine pair, 1 source, 2 target, 3 style,
''' 4 overwrite, 5 insert, 6 translation assistant, 7 dictionary, 8 search translation, 9 speech,
''' 10 style manager, 11 help.
''' </summary>
Public Class ToolBarAtribute

    ''' <summary>
    ''' Each of the six arrays holds twelve entries in the summary's order, so index i of every
    ''' array describes the same control, and adding or moving a control means changing all six
    ''' alike; here indices 0–3 are dropdowns and 4–11 buttons.
    ''' </summary>
    Public ControlTypes() As Office.MsoControlType = { _
        Office.MsoControlType.msoControlDropdown, Office.MsoControlType.msoControlDropdown, _
        Office.MsoControlType.msoControlDropdown, Office.MsoControlType.msoControlDropdown, _
        Office.MsoControlType.msoControlButton, Office.MsoControlType.msoControlButton, _
        Office.MsoControlType.msoControlButton, Office.MsoControlType.msoControlButton, _
        Office.MsoControlType.msoControlButton, Office.MsoControlType.msoControlButton, _
        Office.MsoControlType.msoControlButton, Office.MsoControlType.msoControlButton}

    ''' <summary>
    ''' Each key is the matching parameter string with a "K19_" prefix.
    ''' </summary>
    Public ControlKeys() As String = { _
        "K19_Engine", "K19_Source", "K19_Target", "K19_Style", _
        "K19_TransOver", "K19_TransInsert", "K19_SendToTA", "K19_DictionaryViewer", _
        "K19_SearchTranslation", "K19_AddinSpeech", "K19_StyleManager", "K19_AddinHelp"}

    ''' <summary>
    ''' Captions are in Japanese, matched by index.
    ''' </summary>
    Public ControlCaptions() As String = { _
        "翻訳エンジン", "翻訳元", "翻訳先", "翻訳スタイル", _
        "上書き翻訳", "挿入翻訳", "翻訳アシスタント", "辞書引き", _
        "検索翻訳", "読み上げ", "スタイルマネージャー", "ヘルプ"}

    ''' <summary>
    ''' The array is Integer because it mixes MsoComboStyle values for the four dropdowns with
    ''' MsoButtonStyle values for the buttons; only overwrite and insert show a caption beside the
    ''' icon.
    ''' </summary>
    Public ControlStyles() As Integer = { _
        Office.MsoComboStyle.msoComboNormal, Office.MsoComboStyle.msoComboNormal, _
        Office.MsoComboStyle.msoComboNormal, Office.MsoComboStyle.msoComboNormal, _
        Office.MsoButtonStyle.msoButtonIconAndCaption, Office.MsoButtonStyle.msoButtonIconAndCaption, _
        Office.MsoButtonStyle.msoButtonIcon, Office.MsoButtonStyle.msoButtonIcon, _
        Office.MsoButtonStyle.msoButtonIcon, Office.MsoButtonStyle.msoButtonIcon, _
        Office.MsoButtonStyle.msoButtonIcon, Office.MsoButtonStyle.msoButtonIcon}

    ''' <summary>
    ''' Parameters equal the keys without their prefix.
    ''' </summary>
    Public ControlParams() As String = { _
        "Engine", "Source", "Target", "Style", _
        "TransOver", "TransInsert", "SendToTA", "DictionaryViewer", _
        "SearchTranslation", "AddinSpeech", "StyleManager", "AddinHelp"}

    ''' <summary>
    ''' True begins a new group at overwrite, translation assistant, style manager and help.
    ''' </summary>
    Public ControlBeginGroups() As Boolean = { _
        False, False, False, False, _
        True, False, True, False, _
        False, False, True, True}

End Class
