' Adds machine-translation commands to Outlook: it translates text typed in an open item in place,
' translates selected items into new copies, and opens the translation library's viewers and tools
' for selected text. Most engine, style and window work is handed to two library instances.
' AddinLib serves the public methods. AddinLib_InToolbar serves a CommandBar toolbar that is built
' only when the host's major version is 12. In-place translation walks the Word editor's selection
' one character at a time, gathering runs of text into blocks held in shared m_ fields. Each block
' is translated and typed back when a control character ends it.
Option Explicit On
Imports System.Windows.Forms   ' Add Windows Forms namespace.
Imports Word = Microsoft.Office.Interop.Word
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports VBA = Microsoft.Vbe.Interop
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Tools.Common
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class ThisAddIn
    Private WithEvents CloseItem As Outlook.Explorer
    ''' <summary>
    ''' Set at startup when the host's major version is 12. It decides whether the toolbar is built,
    ''' and whether SetWatch pauses and restarts the timer.
    ''' </summary>
    Dim Is2007 As Boolean = False
    ''' <summary>
    ''' True only while a toolbar button handler is running. TranslateItem and TranslateSelItems
    ''' check it to choose AddinLib_InToolbar over AddinLib for translating, cancel checks and the
    ''' viewer.
    ''' </summary>
    Dim Is2007toolbar As Boolean = False
    Dim IsWIN10 As Boolean = False
    ''' <summary>
    ''' Replaced at startup for version 12 with a one-second timer that runs MyClock. Nothing here
    ''' starts it except SetWatch, and MyClock stops it.
    ''' </summary>
    Private timer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' This field and the two flags below are reset by MyClock once no inspector window remains
    ''' open.
    ''' </summary>
    Friend TSelectedindex As Integer = 0
    Friend TouchLookupFormOpend As Boolean = False
    Friend TouchTranslationFormOpend As Boolean = False
    ' Define global engine CommandBarComboBox.
    Dim WithEvents g_ComboEngine As Office.CommandBarComboBox
    ' Define global source CommandBarComboBox.
    Dim WithEvents g_ComboSource As Office.CommandBarComboBox
    ' Define global target CommandBarComboBox.
    Dim WithEvents g_ComboTarget As Office.CommandBarComboBox
    ' Define global style CommandBarComboBox.
    Dim WithEvents g_ComboStyle As Office.CommandBarComboBox
    ' Define button.
    Dim WithEvents g_BtnTransOver As Office.CommandBarButton
    Dim WithEvents g_BtnTransInsert As Office.CommandBarButton
    Dim WithEvents g_BtnSendToTA As Office.CommandBarButton
    Dim WithEvents g_BtnDictViewer As Office.CommandBarButton
    Dim WithEvents g_BtnSrchTrans As Office.CommandBarButton
    Dim WithEvents g_BtnAgentSpeech As Office.CommandBarButton
    Dim WithEvents g_BtnStyleManager As Office.CommandBarButton
    Dim WithEvents g_BtnAddinHelp As Office.CommandBarButton

#Region "Common"
    ' Add-in Startup event.
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        ' On a Windows major version of 10 or higher, IsWIN10 is set, and SetWatch and MyClock
        ' pass it to SetTouch.
        Dim osVers As System.OperatingSystem = System.Environment.OSVersion
        If osVers.Version.Major >= 10 Then IsWIN10 = True
        Dim app As Outlook.Application = Globals.ThisAddIn.Application
        ' Only the part before the first dot is parsed; a version string such as 12.0.1 gives
        ' parts "12", "0", "1", so nVerNo is 12.
        Dim versionParts() As String = app.Version.Split(New [Char]() {"."c})
        Dim nVerNo As Integer
        nVerNo = Integer.Parse(versionParts(0))
        If nVerNo = 12 Then
            Is2007 = True
            ' The tick handler is attached and the interval set here, but the timer is left
            ' disabled until SetWatch turns it on.
            timer = New System.Windows.Forms.Timer()
            AddHandler timer.Tick, AddressOf MyClock
            timer.Interval = 1000
            AddToolbar()
        End If
    End Sub

    ' Add-in Shutdown event.
    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        ' Saves the status of AddinLib, not of the toolbar's library instance, before the toolbar
        ' is removed.
        AddinLib.SaveEngineStatus(fRegistrySubkey)
        ' g_CommandBar is set only when AddToolbar ran, so on other versions there is nothing to
        ' delete.
        If Not g_CommandBar Is Nothing Then
            g_CommandBar.Delete()
        End If
    End Sub

#End Region

#Region "Add toolbar"
    ' Add toolbar.
    Private Sub AddToolbar()

        ' initialize library.
        If AddinLib_InToolbar Is Nothing Then
            ' Created once and kept apart from AddinLib; every toolbar combo and button below
            ' reads or writes this instance.
            AddinLib_InToolbar = New AddinCommonLibrary.CommonLibrary
        End If
        ' Saved status is loaded before engines and styles are initialized. IsEngineEnable, read
        ' afterwards, sets the starting enabled state of the translation buttons.
        AddinLib_InToolbar.LoadEngineStatus(fRegistrySubkey_InToolbar)
        InitializeEngines_InToolbar()
        InitializeStyles_InToolbar()
        IsEngineEnable = AddinLib_InToolbar.EngineAvailable

        ' add new toolbar.
        Dim onecBar As Office.CommandBar
        Dim onecBarControl As Office.CommandBarControl
        Dim Index As Integer

        ' Supplies parallel arrays indexed by control slot: 0 engine pair, 1 source, 2 target, 3
        ' style, then 4 to 7 and 9 to 11 for the buttons added below.
        Dim atr As New ToolBarAtribute
        ' GetCommandBars.
        g_CommandBars = Application.ActiveExplorer().CommandBars

        ' Delete toolbar button or toolbar.
        For Each onecBar In g_CommandBars
            ' A toolbar left over with the same name is reused after all its controls are deleted,
            ' so the controls added below never appear twice.
            If onecBar.Name = fToolBarName Then
                ' This toolbar button found. 
                g_CommandBar = onecBar
                For Each onecBarControl In g_CommandBar.Controls
                    onecBarControl.Delete()
                Next onecBarControl
            End If
        Next onecBar

        ' not found. add toolbar.
        If g_CommandBar Is Nothing Then
            ' The last argument True adds the toolbar as temporary, and Shutdown also deletes it.
            g_CommandBar = g_CommandBars.Add(fToolBarName, Office.MsoBarPosition.msoBarTop, , True)
        End If

        Dim nFontSize As Integer

        ' Add toolbar button.
        If fVBAHelper.GetIsVistaEaro Then
            ' Divisor for combo widths: with 2, a 120 width becomes 60 and 140 becomes 70, while
            ' DropDownWidth stays at full size.
            nFontSize = 2
        Else
            nFontSize = 1
        End If

        ' Add engine CommandBarComboBox.
        If GetEnginePairCount_InToolbar() > 2 Then
            ' source
            g_ComboSource = CType(g_CommandBar.Controls.Add(atr.ControlTypes(1), , atr.ControlKeys(1), , True), Office.CommandBarComboBox)
            ' With more than two engine pairs, the user picks the source and target languages in
            ' separate combos instead of one pair list. The third argument passes the control key
            ' as its Parameter, and the final True makes the control temporary.
            With g_ComboSource
                .Caption = atr.ControlCaptions(1)
                .Tag = atr.ControlKeys(1)
                .Style = atr.ControlStyles(1)
                .Parameter = atr.ControlParams(1)
                .BeginGroup = atr.ControlBeginGroups(1)
                .Width = 120 / nFontSize
                .DropDownWidth = 120
            End With
            ' target
            g_ComboTarget = CType(g_CommandBar.Controls.Add(atr.ControlTypes(2), , atr.ControlKeys(2), , True), Office.CommandBarComboBox)
            With g_ComboTarget
                .Caption = atr.ControlCaptions(2)
                .Tag = atr.ControlKeys(2)
                .Style = atr.ControlStyles(2)
                .Parameter = atr.ControlParams(2)
                .BeginGroup = atr.ControlBeginGroups(2)
                .Width = 120 / nFontSize
                .DropDownWidth = 120
            End With

        Else
            ' engine
            g_ComboEngine = CType(g_CommandBar.Controls.Add(atr.ControlTypes(0), , atr.ControlKeys(0), , True), Office.CommandBarComboBox)
            ' Used when there are two engine pairs or fewer; g_ComboSource and g_ComboTarget then
            ' stay Nothing, so their Change handlers never run.
            With g_ComboEngine
                .Caption = atr.ControlCaptions(0)
                .Tag = atr.ControlKeys(0)
                .Style = atr.ControlStyles(0)
                .Parameter = atr.ControlParams(0)
                .BeginGroup = atr.ControlBeginGroups(0)
                .Width = 140 / nFontSize
                .DropDownWidth = 140
            End With
        End If

        ' Add style CommandBarComboBox.
        g_ComboStyle = CType(g_CommandBar.Controls.Add(atr.ControlTypes(3), , atr.ControlKeys(3), , True), Office.CommandBarComboBox)
        ' The style combo is always created; SetStyleList_InToolbar later shows or hides it,
        ' depending on whether any styles exist.
        With g_ComboStyle
            ' style
            .Caption = atr.ControlCaptions(3)
            .Tag = atr.ControlKeys(3)
            .Style = atr.ControlStyles(3)
            .Parameter = atr.ControlParams(3)
            .BeginGroup = atr.ControlBeginGroups(3)
            .Width = 140 / nFontSize
            .DropDownWidth = 140
        End With

        ' Add Button.
        ' Overtype
        g_BtnTransOver = CType(g_CommandBar.Controls.Add(atr.ControlTypes(4), , atr.ControlKeys(4), , True), Office.CommandBarButton)
        With g_BtnTransOver
            .Caption = atr.ControlCaptions(4)
            .Tag = atr.ControlKeys(4)
            .Style = atr.ControlStyles(4)
            .Parameter = atr.ControlParams(4)
            .BeginGroup = atr.ControlBeginGroups(4)
            .Picture = PictureConverter.ResourcePictureDisp("TransOver")
            ' This button and the three after it, plus the style manager button, share
            ' IsEngineEnable. ChangeEnginePair_InToolbar flips all five together when availability
            ' changes.
            .Enabled = IsEngineEnable
        End With

        ' InsertMode
        g_BtnTransInsert = CType(g_CommandBar.Controls.Add(atr.ControlTypes(5), , atr.ControlKeys(5), , True), Office.CommandBarButton)
        With g_BtnTransInsert
            .Caption = atr.ControlCaptions(5)
            .Tag = atr.ControlKeys(5)
            .Style = atr.ControlStyles(5)
            .Parameter = atr.ControlParams(5)
            .BeginGroup = atr.ControlBeginGroups(5)
            .Picture = PictureConverter.ResourcePictureDisp("TransInsert")
            .Enabled = IsEngineEnable
        End With

        ' SendToTA
        g_BtnSendToTA = CType(g_CommandBar.Controls.Add(atr.ControlTypes(6), , atr.ControlKeys(6), , True), Office.CommandBarButton)
        With g_BtnSendToTA
            .Caption = atr.ControlCaptions(6)
            .Tag = atr.ControlKeys(6)
            .Style = atr.ControlStyles(6)
            .Parameter = atr.ControlParams(6)
            .BeginGroup = atr.ControlBeginGroups(6)
            .Picture = PictureConverter.ResourcePictureDisp("SendToTA")
            .Enabled = IsEngineEnable
        End With

        ' DictionaryViewer
        g_BtnDictViewer = CType(g_CommandBar.Controls.Add(atr.ControlTypes(7), , atr.ControlKeys(7), , True), Office.CommandBarButton)
        With g_BtnDictViewer
            .Caption = atr.ControlCaptions(7)
            .Tag = atr.ControlKeys(7)
            .Style = atr.ControlStyles(7)
            .Parameter = atr.ControlParams(7)
            .BeginGroup = atr.ControlBeginGroups(7)
            .Picture = PictureConverter.ResourcePictureDisp("DictionaryViewer")
            .Enabled = IsEngineEnable
        End With

        ' AgentSpeech
        g_BtnAgentSpeech = CType(g_CommandBar.Controls.Add(atr.ControlTypes(9), , atr.ControlKeys(9), , True), Office.CommandBarButton)
        With g_BtnAgentSpeech
            .Caption = atr.ControlCaptions(9)
            .Tag = atr.ControlKeys(9)
            .Style = atr.ControlStyles(9)
            .Parameter = atr.ControlParams(9)
            .BeginGroup = atr.ControlBeginGroups(9)
            .Picture = PictureConverter.ResourcePictureDisp("AddinSpeech")
            ' Follows the library's speech setting rather than engine availability, and
            ' ChangeEnginePair_InToolbar never changes it.
            .Enabled = IsAgentSpeech_InToolbar
        End With

        ' StyleManager
        g_BtnStyleManager = CType(g_CommandBar.Controls.Add(atr.ControlTypes(10), , atr.ControlKeys(10), , True), Office.CommandBarButton)
        With g_BtnStyleManager
            .Caption = atr.ControlCaptions(10)
            .Tag = atr.ControlKeys(10)
            .Style = atr.ControlStyles(10)
            .Parameter = atr.ControlParams(10)
            .BeginGroup = atr.ControlBeginGroups(10)
            .Picture = PictureConverter.ResourcePictureDisp("StyleManager")
            .Enabled = IsEngineEnable
        End With

        ' AddinHelp
        g_BtnAddinHelp = CType(g_CommandBar.Controls.Add(atr.ControlTypes(11), , atr.ControlKeys(11), , True), Office.CommandBarButton)
        With g_BtnAddinHelp
            .Caption = atr.ControlCaptions(11)
            .Tag = atr.ControlKeys(11)
            .Style = atr.ControlStyles(11)
            .Parameter = atr.ControlParams(11)
            .BeginGroup = atr.ControlBeginGroups(11)
            ' No Enabled value is set, so help stays at the control's default state whatever the
            ' engine status.
            .Picture = PictureConverter.ResourcePictureDisp("AddinHelp")
        End With

        ' set new toolbar property.
        g_CommandBar.Visible = True
        ' Lets the toolbar float or dock at the top or bottom, but never on a vertical edge.
        g_CommandBar.Protection = Office.MsoBarProtection.msoBarNoVerticalDock

        ' Add engine comboitems.
        Dim Enginepaircount As Integer = GetEnginePairCount_InToolbar()
        ' The same count test as above decides which combos were created, so the items go to the
        ' combos that exist.
        If Enginepaircount > 2 Then
            ' Add engines source items.
            For Index = 1 To GetEngineSourceCount_InToolbar()
                ' Combo item positions are 1-based while the library indexes are 0-based: library
                ' source 0 becomes item 1, with the suffix string appended to the name.
                g_ComboSource.AddItem(GetEngineSourceName_InToolbar(Index - 1) & "から", Index)
            Next

            ' Add engines target items.
            For Index = 1 To GetEngineTargetCount_InToolbar()
                g_ComboTarget.AddItem(GetEngineTargetName_InToolbar(Index - 1) & "へ", Index)
            Next

            ' select last engine.
            g_ComboSource.ListIndex = GetSelectedEngineSource_InToolbar() + 1
            g_ComboTarget.ListIndex = GetSelectedEngineTarget_InToolbar() + 1
        Else
            ' Add engines enginepair items.
            g_ComboEngine.AddItem(GetEnginePairName_InToolbar(0), 1)
            If Enginepaircount > 1 Then
                g_ComboEngine.AddItem(GetEnginePairName_InToolbar(1), 2)
            End If
            ' select last enginepair.
            g_ComboEngine.ListIndex = GetSelectedEnginePair_InToolbar() + 1
        End If

        ' Add engine styles items.
        SetStyleList_InToolbar()

        ' select last item.
        g_ComboStyle.ListIndex = GetSelectedEngineStyle_InToolbar() + 1

    End Sub

    'Check if current explorer is open.
    Private Function IsDocumentOpen() As Boolean
        ' Reports only whether an explorer window exists; it does not look at the selection.
        If Application.ActiveExplorer() Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    'Check if current explorer is open.
    Private Function IsExplorerOpen_InToolbar() As Boolean
        If Application.ActiveExplorer() Is Nothing Then
            Return False
        Else
            Dim bIsValid As Boolean = True

            On Error Resume Next

            ' With no explorer, the result is False without a message; with an explorer but
            ' nothing selected, the user is told before False is returned.
            If Application.ActiveExplorer.Selection Is Nothing Or Application.ActiveExplorer.Selection.Count = 0 Then
                MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
                bIsValid = False
            End If

            Return bIsValid

        End If
    End Function

    'Check if current explorer is open.
    Private Function IsDocumentOpen_InToolbar() As Boolean
        If Application.ActiveExplorer() Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsTranslateItem(nType As Long) As Boolean

        ' Accepts five item classes: mail, appointment, contact, task and note.
        If nType = Outlook.OlObjectClass.olMail Or _
            nType = Outlook.OlObjectClass.olAppointment Or _
            nType = Outlook.OlObjectClass.olContact Or _
            nType = Outlook.OlObjectClass.olTask Or _
            nType = Outlook.OlObjectClass.olNote Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function IsTranslateItem_InToolbar(nType As Long) As Boolean

        ' The same list as IsTranslateItem plus post items. This is the check the toolbar paths
        ' and TranslateSelItems use.
        If nType = Outlook.OlObjectClass.olMail Or _
            nType = Outlook.OlObjectClass.olAppointment Or _
            nType = Outlook.OlObjectClass.olContact Or _
            nType = Outlook.OlObjectClass.olTask Or _
            nType = Outlook.OlObjectClass.olNote Or _
            nType = Outlook.OlObjectClass.olPost Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function GetSelectedText_Dictionary() As String

        On Error Resume Next

        Dim strSelText As String = ""

        Dim myInspector As Outlook.Inspector
        Dim Mail As Object
        Dim myWordApp As Word.Application

        Dim mySel As Outlook.Selection
        ' Unlike GetSelectedText, this reads text highlighted inside the Word editor of the item
        ' chosen in the explorer, not the active inspector.
        mySel = Application.ActiveExplorer.Selection

        ' Several selected items give an empty result with no message; callers then skip launching
        ' anything.
        If mySel.Count > 1 Then
            strSelText = ""
            Return strSelText
        End If

        If IsTranslateItem_InToolbar(mySel.Item(1).Class) = False Then
            strSelText = ""
            Return strSelText
        End If

        Mail = mySel.Item(1)
        ' The item's inspector is fetched so its Word editor, and so its current text selection,
        ' can be read.
        myInspector = Mail.GetInspector

        myWordApp = myInspector.WordEditor.Application

        If myWordApp.Selection.Text Is Nothing Then
            strSelText = ""
            Return strSelText
        End If

        ' A collapsed selection (Start equal to End) is only a caret, so it counts as no text.
        If myWordApp.Selection.Start = myWordApp.Selection.End Then
            strSelText = ""
        Else
            strSelText = myWordApp.Selection.Text
        End If

        Return strSelText

    End Function

    Private Function GetSelectedText() As String

        On Error Resume Next

        Dim strSelText As String = ""

        ' Reads the active inspector. Under On Error Resume Next, a failure leaves the empty
        ' result.
        If Application.ActiveInspector.WordEditor.Application.ActiveDocument Is Nothing Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return strSelText
        End If

        Dim MyNewApp As Word.Application
        MyNewApp = Application.ActiveInspector.WordEditor.Application

        ' An empty selection is reported to the user here, so callers only need to pass the result
        ' on.
        If MyNewApp.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return strSelText
        End If

        strSelText = MyNewApp.Selection.Text

        Return strSelText

    End Function

    ''' <summary>
    ''' The caller passes the three messages for no selection, several items and an unsupported item
    ''' type. On success the whole item body is returned, not a highlighted part.
    ''' </summary>
    Private Function GetSelectedText_InToolbar(noItem As String, manyItems As String, notItems As String) As String

        On Error Resume Next

        Dim strSelText As String = ""

        ' check safety.
        Dim mySel As Outlook.Selection
        mySel = Application.ActiveExplorer.Selection

        If mySel Is Nothing Or mySel.Count = 0 Then
            MsgBox(noItem, MsgBoxStyle.Information, AddinName)
            Return strSelText
        End If

        If mySel.Count > 1 Then
            MsgBox(manyItems, MsgBoxStyle.Information, AddinName)
            Return strSelText
        End If

        If IsTranslateItem_InToolbar(mySel.Item(1).Class) = False Then
            MsgBox(notItems, MsgBoxStyle.Information, AddinName)
            Return strSelText
        End If

        ' Body is read through late binding on the selected item, so the same line works for every
        ' class accepted above.
        strSelText = mySel.Item(1).Body

        Return strSelText

    End Function

#End Region

#Region "Call AddinLib Common Library"
    ' Call AddinLib.LoadEngineStatus.
    Public Sub LoadSettings()
        ' From here on, each wrapper forwards to AddinLib, or to AddinLib_InToolbar for the
        ' _InToolbar names, with 0-based library indexes.
        AddinLib.LoadEngineStatus(fRegistrySubkey)
    End Sub

    ' Call AddinLib.InitializeEngines.
    Public Function InitializeEngines() As Boolean
        Return AddinLib.InitializeEngines(False)
    End Function

    ' Call AddinLib.InitializeStyles.
    Public Function InitializeStyles() As Boolean
        Return AddinLib.InitializeStyles
    End Function

    ' Call AddinLib.EngineAvailable.
    Public Function IsEngineAvailable() As Boolean
        Return AddinLib.EngineAvailable
    End Function

    ' Call AddinLib.AgentSpeechEnabled.
    Public Function IsAgentSpeech() As Boolean
        Return AddinLib.AgentSpeechEnabled
    End Function

    ' Call AddinLib.InitializeEngines.
    Public Function InitializeEngines_InToolbar() As Boolean
        Return AddinLib_InToolbar.InitializeEngines(False)
    End Function

    ' Call AddinLib.InitializeStyles.
    Public Function InitializeStyles_InToolbar() As Boolean
        Return AddinLib_InToolbar.InitializeStyles
    End Function

    ' Call AddinLib.AgentSpeechEnabled.
    Public Function IsAgentSpeech_InToolbar() As Boolean
        Return AddinLib_InToolbar.AgentSpeechEnabled
    End Function

    ' Call AddinLib.GetEnginePairCount.
    Public Function GetEnginePairCount() As Integer
        Return AddinLib.EnginePairCount
    End Function

    ' Call AddinLib.GetEnginePairName.
    Public Function GetEnginePairName(ByVal index As Integer) As String
        Return AddinLib.GetEnginePairName(index)
    End Function

    ' Call AddinLib.GetSelectedEnginePair.
    Public Function GetSelectedEnginePair() As Integer
        Return AddinLib.SelectedEnginePair
    End Function

    ' Call AddinLib.SetEnginePairIndex.
    Public Sub SetEnginePairIndex(ByVal selectedIndex As Integer)
        ' The non-toolbar setter calls SetEnginePairIndexOutlook, while
        ' SetEnginePairIndex_InToolbar below calls SetEnginePairIndex.
        AddinLib.SetEnginePairIndexOutlook(selectedIndex)
    End Sub

    ' Call AddinLib.GetEngineSourceCount.
    Public Function GetEngineSourceCount() As Integer
        Return AddinLib.EngineSourceCount
    End Function

    ' Call AddinLib.GetEngineSourceName.
    Public Function GetEngineSourceName(ByVal index As Integer) As String
        Return AddinLib.GetEngineSourceName(index)
    End Function

    ' Call AddinLib.GetSelectedEngineSource.
    Public Function GetSelectedEngineSource() As Integer
        Return AddinLib.SelectedEngineSource
    End Function

    ' Call AddinLib.SetEngineSourceIndex.
    Public Sub SetEngineSourceIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineSourceIndex(selectedIndex)
    End Sub

    ' Call AddinLib.GetEngineTargetCount.
    Public Function GetEngineTargetCount() As Integer
        Return AddinLib.EngineTargetCount
    End Function

    ' Call AddinLib.GetEngineTargetName.
    Public Function GetEngineTargetName(ByVal index As Integer) As String
        Return AddinLib.GetEngineTargetName(index)
    End Function

    ' Call AddinLib.GetSelectedEngineTarget.
    Public Function GetSelectedEngineTarget() As Integer
        Return AddinLib.SelectedEngineTarget
    End Function

    ' Call AddinLib.SetEngineTargetIndex.
    Public Sub SetEngineTargetIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineTargetIndex(selectedIndex)
    End Sub


    ' Call AddinLib.GetEnginePairCount_InToolbar.
    Public Function GetEnginePairCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EnginePairCount
    End Function
    ' Call AddinLib.GetEnginePairName_InToolbar.
    Public Function GetEnginePairName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEnginePairName(index)
    End Function

    ' Call AddinLib.GetSelectedEnginePair_InToolbar.
    Public Function GetSelectedEnginePair_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEnginePair
    End Function

    ' Call AddinLib.SetEnginePairIndex_InToolbar.
    Public Sub SetEnginePairIndex_InToolbar(ByVal selectedIndex As Integer)
        ' Called by g_ComboEngine_Change with the combo position already shifted down to a 0-based
        ' index.
        AddinLib_InToolbar.SetEnginePairIndex(selectedIndex)
    End Sub

    ' Call AddinLib.GetEngineSourceCount_InToolbar.
    Public Function GetEngineSourceCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EngineSourceCount
    End Function

    ' Call AddinLib.GetEngineSourceName_InToolbar.
    Public Function GetEngineSourceName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEngineSourceName(index)
    End Function

    ' Call AddinLib.GetSelectedEngineSource_InToolbar.
    Public Function GetSelectedEngineSource_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEngineSource
    End Function

    ' Call AddinLib.SetEngineSourceIndex_InToolbar.
    Public Sub SetEngineSourceIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEngineSourceIndex(selectedIndex)
    End Sub

    ' Call AddinLib.GetEngineTargetCount_InToolbar.
    Public Function GetEngineTargetCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EngineTargetCount
    End Function

    ' Call AddinLib.GetEngineTargetName_InToolbar.
    Public Function GetEngineTargetName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEngineTargetName(index)
    End Function

    ' Call AddinLib.GetSelectedEngineTarget_InToolbar.
    Public Function GetSelectedEngineTarget_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEngineTarget
    End Function

    ' Call AddinLib.SetEngineTargetIndex_InToolbar.
    Public Sub SetEngineTargetIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEngineTargetIndex(selectedIndex)
    End Sub

#Region "Private: Change Engine pair"
    ' Change engine pair (EnginePairIndex_InToolbar).
    Private Sub ChangeEnginePair_InToolbar()
        ' The style list is rebuilt for the newly set pair first, which also resets the style
        ' combo to its first item.
        SetStyleList_InToolbar()

        ' process enable button.
        Dim enabled As Boolean = AddinLib_InToolbar.EngineAvailable
        ' Buttons are touched only when availability changes: if engines stay available across a
        ' pair change, nothing is rewritten.
        If IsEngineEnable <> enabled Then
            g_BtnTransOver.Enabled = enabled
            g_BtnTransInsert.Enabled = enabled
            g_BtnSendToTA.Enabled = enabled
            g_BtnDictViewer.Enabled = enabled
            g_BtnStyleManager.Enabled = enabled

            IsEngineEnable = enabled
        End If
    End Sub
#End Region


    ' Call AddinLib.GetEngineStyleCount.
    Public Function GetEngineStyleCount() As Integer
        Return AddinLib.EngineStyleCount
    End Function

    ' Call AddinLib.GetEngineStyleName.
    Public Function GetEngineStyleName(ByVal index As Integer) As String
        Return AddinLib.GetEngineStyleName(index)
    End Function

    ' Call AddinLib.GetSelectedEngineStyle.
    Public Function GetSelectedEngineStyle() As Integer
        Return AddinLib.SelectedEngineStyle
    End Function

    ' Call AddinLib.SetEngineStyleIndex.
    Public Sub SetEngineStyleIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineStyleIndex(selectedIndex)
    End Sub

    ' Add style items.
    Private Sub SetStyleList_InToolbar()

        ' Styles are re-initialized before counting, so the list matches the library's current
        ' engine selection.
        InitializeStyles_InToolbar()

        ' clear combo box elements.
        g_ComboStyle.Clear()

        ' Add styles items.
        Dim Index As Integer
        Dim nCount As Integer
        nCount = GetEngineStyleCount_InToolbar()
        For Index = 1 To nCount
            g_ComboStyle.AddItem(GetEngineStyleName_InToolbar(Index - 1), Index)
        Next

        ' Without styles the combo is hidden; otherwise the first style (position 1, library index
        ' 0) is selected.
        If nCount > 0 Then
            g_ComboStyle.Visible = True
            g_ComboStyle.ListIndex = 1
        Else
            g_ComboStyle.Visible = False
        End If
    End Sub

    ' Call AddinLib.GetEngineStyleCount.
    Public Function GetEngineStyleCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EngineStyleCount
    End Function

    ' Call AddinLib.GetEngineStyleName.
    Public Function GetEngineStyleName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEngineStyleName(index)
    End Function

    ' Call AddinLib.GetSelectedEngineStyle.
    Public Function GetSelectedEngineStyle_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEngineStyle
    End Function

    ' Call AddinLib.SetEngineStyleIndex.
    Public Sub SetEngineStyleIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEngineStyleIndex(selectedIndex)
    End Sub
#End Region

#Region "Translate a document Private"
    ' Initialize the translation blocks
    ' Private: InitTransBlock
    Private Sub InitTransBlock()

        ' A Nothing range with an empty source string marks an empty block; EntryTransBlock and
        ' TermTransBlock both rely on this starting state.
        m_myTransRange = Nothing
        m_lTransCount = 0
        m_strSource = ""

    End Sub

    ' Finalize the translation blocks.
    ' Private: TermTransBlock
    Private Function TermTransBlock() As Long

        Dim lRet As Long

        ' A block that has a range counts as one block; the count only decides whether
        ' NormalTranslate runs.
        If m_myTransRange Is Nothing Then
        Else
            m_lTransCount = 1
        End If

        ' A block with no text returns success without calling the engine, so runs of bare control
        ' characters cost nothing.
        If (m_lTransCount = 0) Or (m_strSource = "") Then
            lRet = 1
        ElseIf (m_lTransCount = 1) Then
            lRet = NormalTranslate()
        End If

        Return lRet

    End Function

    Private Function NormalTranslate() As Long

        On Error GoTo ErrorManage

        ' Translation
        Dim strDstLine As String
        ' The whole gathered block is translated in one synchronous call.
        strDstLine = AddinLib.SyncTranslate(m_strSource)
        ' For targets that are not double-byte, a trailing space keeps the translation from
        ' running into the text that follows.
        If AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineTarget) = False Then
            strDstLine = strDstLine & " "
        End If

        ' Selecting the block makes m_wdSelection, the Word Selection captured by
        ' TranslationInpector, cover exactly this block.
        m_myTransRange.Select()

        Dim myChar As Word.Range
        Dim strDefaultFontName As String

        AddinLib.GetSharedFontName(m_strSrcFont, m_strDstFont)

        strDefaultFontName = m_wdSelection.Font.Name
        ' If the library supplies no destination font, the selection's current font is used, so
        ' the font switch below has no visible effect.
        If m_strDstFont = "" Then
            m_strDstFont = strDefaultFontName
        End If

        For Each myChar In m_wdSelection.Characters
            ' The size of the first printable character is copied to the selection, so typed text
            ' matches it. A negative Asc value comes from a double-byte character and counts as
            ' printable.
            If Asc(myChar.Text) >= 32 Or Asc(myChar.Text) < 0 Then
                m_wdSelection.Font.Size = myChar.Font.Size
                Exit For
            End If
        Next

        If m_bInsert = True Then
            ' Insert mode.
            m_wdSelection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(vbVerticalTab & strDstLine)
            m_wdSelection.Font.Name = strDefaultFontName
        Else
            ' Overwrite mode types the translation over the selected block. The font name is
            ' switched only around TypeText, so only the typed text takes the destination font.
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(strDstLine)
            m_wdSelection.Font.Name = strDefaultFontName
        End If

        Return 1

        ' Error catch.
ErrorManage:

        ' On any error the translation is still typed, without the font changes, and the result is
        ' still 1.
        If m_bInsert = True Then
            ' Insert mode.
            m_wdSelection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.TypeText(vbVerticalTab & strDstLine)
        Else
            m_wdSelection.TypeText(strDstLine)
        End If

        Return 1

    End Function

    Private Function EntryTransBlock(ByVal myChar As Word.Range) As Long

        ' Lets Windows messages run for each character so the cancel dialog can react. This needs
        ' fAppBase, which TranslationOverwrite and TranslationInsert create.
        fAppBase.DoEvents()

        Dim bAdd As Boolean
        Dim bClose As Boolean
        Dim strAdd As String
        Dim lRet As Long = 1

        ' Printable characters extend the block; for sources that are not double-byte, a
        ' full-width space becomes an ASCII space and a curly apostrophe becomes a straight one.
        If Asc(myChar.Text) >= 32 Or Asc(myChar.Text) < 0 Then
            bClose = False
            bAdd = True
            If AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) = False Then
                If myChar.Text = "　" Then
                    strAdd = " "
                ElseIf myChar.Text = "’" Then
                    strAdd = "'"
                Else
                    strAdd = myChar.Text
                End If
            Else
                strAdd = myChar.Text
            End If
        ElseIf Asc(myChar.Text) = 9 Then
            bClose = False
            bAdd = True
            strAdd = " "
        ElseIf Asc(myChar.Text) = lvxCodeCR Then
            bClose = False
            bAdd = True
            If AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) = False Then
                strAdd = vbCrLf
            Else
                strAdd = ""
            End If
        Else
            ' Any other control character ends the current block: the block is translated, the
            ' state is reset, and the character itself is left out of both blocks.
            lRet = TermTransBlock()
            InitTransBlock()
            Return lRet
        End If

        If bAdd = True Then
            ' The first character's range starts the block and later characters move its end, so
            ' the range spans everything gathered, tabs and line ends included.
            If m_myTransRange Is Nothing Then
                m_myTransRange = myChar
            Else
                m_myTransRange.End = myChar.End
            End If
        End If

        m_strSource = m_strSource & strAdd

        Return lRet

    End Function

    Private Function TranslateSentences(ByVal SelectRange As Word.Range) As Long

        On Error GoTo ErrorManage

        Dim myChar As Word.Range
        Dim lRet As Long = 1

        Dim myParagraph As Word.Range
        ' The range is consumed from its start, one character per pass, until nothing is left or
        ' the stop test hits.
        myParagraph = SelectRange

        InitTransBlock()

        ' For a range holding "ab" followed by a final lvxCodeCRLF character, a and b are entered
        ' and the loop leaves before that last character.
        While myParagraph.Start < myParagraph.End
            ' A cancel from the dialog stops the walk at once with -1; a block still being
            ' gathered is then never translated.
            If AddinLib.IsCancel() Then Return -1
            myChar = myParagraph.Characters(1)
            If (Asc(myChar.Text) = lvxCodeCRLF) And (myParagraph.Start = myParagraph.End - 1) Then
                Exit While
            Else
                myParagraph.MoveStart(Word.WdUnits.wdCharacter, 1)
            End If
            lRet = EntryTransBlock(myChar)
            ' A zero or negative result from a closed block stops the walk, and the final
            ' TermTransBlock is skipped.
            If lRet <= 0 Then
                Exit While
            End If
        End While

        ' Whatever text is left when the walk ends is translated here as the last block.
        If lRet > 0 Then lRet = TermTransBlock()

        Return lRet

        ' Error catch.
ErrorManage:

        ' Any runtime error inside the walk turns into -2.
        Return -2

    End Function

    Private Function TranslationInpector(ByVal bInsert As Boolean) As Boolean

        On Error Resume Next

        Dim TransStatus As Long
        Dim myWordApp As Word.Application
        Dim mySelRange As Word.Range

        ' The result stays False only for an empty selection; once the walk has run it becomes
        ' True.
        TranslationInpector = False
        m_bInsert = bInsert

        myWordApp = Application.ActiveInspector.WordEditor.Application

        If myWordApp.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return TranslationInpector
        End If

        ' Saved into the shared field that NormalTranslate selects blocks in and types into.
        m_wdSelection = myWordApp.Selection

        ' Kept so the caret can be put back at the start of the original selection after
        ' translation.
        mySelRange = myWordApp.Selection.Range

        AddinLib.ShowCancelDialog()

        ' Only ordinary text selections are walked; other selection kinds still show and hide the
        ' cancel dialog but translate nothing.
        If myWordApp.Selection.Type = Word.WdSelectionType.wdSelectionNormal Then
            Dim myTextRange As Word.Range
            myTextRange = myWordApp.Selection.Range
            TransStatus = TranslateSentences(myTextRange)
        End If

        AddinLib.HideCancelDialog()

        ' Collapse with no argument moves to the range start, so the caret ends up where the
        ' selection began.
        mySelRange.Collapse()
        mySelRange.Select()

        TranslationInpector = True

    End Function

#End Region

#Region "Translate a document Public"

    ' Translate an item into a new copy or the translation viewer.
    Public Sub TranslateItem(ByVal itemSource As Object, ByVal bBoth As Boolean)

        On Error GoTo ErrorResume

        ' get text.
        Dim strRtn As String = ""
        ' Starts with the whole body; for items other than notes, a non-empty editor selection
        ' replaces it below.
        Dim strTempBody As String = itemSource.Body
        Dim bIsSelect As Boolean = False

        ' nLaunch is 0 when source and translation are both wanted, and 1 for translation only; it
        ' is passed only to the viewer.
        Dim nLaunch As Integer = 0
        If bBoth = False Then
            nLaunch = 1
        End If

        Dim myInspector As Outlook.Inspector
        Dim Mail As Object
        Dim myWordApp As Word.Application

        ' Notes skip the editor lookup and always take the copy path with their whole body.
        If itemSource.Class <> Outlook.OlObjectClass.olNote Then
            Mail = itemSource
            myInspector = Mail.GetInspector
            myWordApp = myInspector.WordEditor.Application
            If myWordApp.Selection Is Nothing Then
                strTempBody = itemSource.Body
            Else
                If myWordApp.Selection.Text Is Nothing Then
                    strTempBody = itemSource.Body
                Else
                    ' A caret with no highlighted text falls back to the full body, and the item
                    ' is then copied rather than sent to the viewer.
                    If myWordApp.Selection.Start = myWordApp.Selection.End Then
                        strTempBody = itemSource.Body
                    Else
                        strTempBody = myWordApp.Selection.Text
                        bIsSelect = True
                    End If
                End If
            End If
        End If

        If strTempBody <> "" Then
            ' Is2007toolbar picks the library instance; when the text is empty, no translation or
            ' cancel check happens and strRtn stays empty.
            If Is2007toolbar = True Then
                strRtn = AddinLib_InToolbar.SyncTranslate(strTempBody)
            Else
                strRtn = AddinLib.SyncTranslate(strTempBody)
            End If
            ' A cancel raised during translation leaves before any viewer opens or copy is made.
            If Is2007toolbar Then
                If AddinLib_InToolbar.IsCancel() Then
                    Exit Sub
                End If
            Else
                If AddinLib.IsCancel() Then
                    Exit Sub
                End If
            End If
        End If

        ' Highlighted text goes to the translation viewer together with nLaunch, and no copy of
        ' the item is made.
        If bIsSelect = True Then
            If Is2007toolbar = True Then
                AddinLib_InToolbar.LaunchTranslationViewer2(strTempBody, nLaunch)
            Else
                AddinLib.LaunchTranslationViewer2(strTempBody, nLaunch)
            End If
        Else
            Dim newItem As Object
            ' The translation goes into a copy, so the original item keeps its text.
            newItem = itemSource.Copy
            Dim nToPos As Integer
            If itemSource.Class = Outlook.OlObjectClass.olNote Then
                If bBoth = True Then
                    ' Keeping both gives the trimmed original, a blank line, then the translation;
                    ' otherwise the body is replaced by the translation.
                    newItem.Body = Trim(itemSource.Body) & vbCrLf & vbCrLf & strRtn
                Else
                    newItem.Body = strRtn
                End If
            Else
                If Is2007toolbar = True Then
                    ' For a pair name such as "English to Japanese", " to " is found at position
                    ' 8, so Mid takes position 12, "J", and the subject becomes "[J]" plus the
                    ' trimmed original subject.
                    nToPos = InStr(1, AddinLib_InToolbar.CurrentEnginePair, " to ", CompareMethod.Text)
                    newItem.Subject = "[" & Mid(AddinLib_InToolbar.CurrentEnginePair, nToPos + 4, 1) & "]" & Trim(itemSource.Subject)
                Else
                    nToPos = InStr(1, AddinLib.CurrentEnginePair, " to ", CompareMethod.Text)
                    newItem.Subject = "[" & Mid(AddinLib.CurrentEnginePair, nToPos + 4, 1) & "]" & Trim(itemSource.Subject)
                End If
                If bBoth = True Then
                    newItem.Body = Trim(itemSource.Body) & vbCrLf & vbCrLf & strRtn
                Else
                    newItem.Body = strRtn
                End If
            End If
            ' The copy is saved before being shown, so it exists in the store even if the window
            ' is closed unchanged.
            newItem.Save()
            newItem.Display()
            newItem = Nothing
        End If

ExitResume:
        Exit Sub

ErrorResume:
        ' Any error leaves quietly through ExitResume, with no message and no copy.
        Resume ExitResume

    End Sub

    Public Sub TranslateSelItems(ByVal selItems As Outlook.Selection, ByVal bBoth As Boolean)

        On Error Resume Next

        ' An empty or missing selection is reported before anything else happens.
        If selItems Is Nothing Or selItems.Count = 0 Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            Return
        End If
        Dim index As Long

        ' Every item is checked first, so a single unsupported item stops the whole batch before
        ' any translating starts.
        For index = 1 To selItems.Count
            If IsTranslateItem_InToolbar(selItems.Item(index).Class) = False Then
                MsgBox(ERROR_NOT_TRANS_ITEM, MsgBoxStyle.Information, AddinName)
                Return
            End If
        Next

        ' One cancel dialog spans the whole batch instead of one per item.
        If Is2007toolbar Then
            AddinLib_InToolbar.ShowCancelDialog()
        Else
            AddinLib.ShowCancelDialog()
        End If

        ' Items are translated in order, and a cancel after any item skips the remaining ones.
        For index = 1 To selItems.Count
            TranslateItem(selItems.Item(index), bBoth)
            If Is2007toolbar = True Then
                If AddinLib_InToolbar.IsCancel() Then
                    Exit For
                End If
            Else
                If AddinLib.IsCancel() Then
                    Exit For
                End If
            End If
        Next index

        If Is2007toolbar Then
            AddinLib_InToolbar.HideCancelDialog()
        Else
            AddinLib.HideCancelDialog()
        End If

    End Sub

    ' Translate Overwrite.
    Public Function TranslationOverwrite() As Boolean
        ' A fresh application base is created before each run, since EntryTransBlock calls
        ' DoEvents through it for every character.
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Return TranslationInpector(False)
    End Function

    ' Translate Insert.
    Public Function TranslationInsert() As Boolean
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Return TranslationInpector(True)
    End Function

#End Region

#Region "Call AddinLib Addin Library"
    Public Function SetWatch(ByVal watch As Boolean, ByVal command As Integer, ByVal curprogramname As String) As Boolean
        Try
            ' The timer is held off while the watch form is shown or hidden, so MyClock cannot run
            ' during the change.
            If Is2007 Then
                timer.Enabled = False
            End If
            ' m_watch records the requested state; True turns touch on and shows the form for the
            ' command, False turns touch off and hides it.
            m_watch = watch

            If m_watch Then
                AddinLib.SetTouch(True, IsWIN10)
                AddinLib.ShowWatchForm(command, curprogramname)
            Else
                AddinLib.SetTouch(False, IsWIN10)
                AddinLib.HideWatchForm()
            End If

            If Is2007 Then
                timer.Enabled = True
            End If
        Catch ex As Exception
        End Try
        ' Exceptions in the steps above are swallowed, so the result is True whether or not they
        ' succeeded.
        Return True
    End Function

    Public Function HideTouchLookupForm() As Boolean
        Return AddinLib.HideTouchLookupForm
    End Function

    Public Sub HideTouchTranslationForm()
        AddinLib.HideTouchTranslationForm()
    End Sub

    Public Function ExistWatchForm(ByVal command As Integer) As Boolean
        Return AddinLib.ExistWatchForm(command)
    End Function

    Public Sub MyClock(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Once every inspector window is closed, touch mode and the watch form are turned off, the
        ' shared flags are reset, and the timer stops until SetWatch starts it again.
        If Application.Inspectors.Count < 1 Then
            AddinLib.SetTouch(False, IsWIN10)
            AddinLib.HideWatchForm()
            TSelectedindex = 0
            TouchLookupFormOpend = False
            TouchTranslationFormOpend = False
            timer.Enabled = False
        End If
    End Sub

    ' Call AddinLib.LaunchTranslationAssistant.
    Public Function SendToTA() As Boolean
        Dim strSelText As String
        ' When GetSelectedText fails it has already told the user, and the empty string is still
        ' passed on.
        strSelText = GetSelectedText()
        Return AddinLib.LaunchTranslationAssistant(strSelText)
    End Function

    ''' <summary>
    ''' Forwards the caller's text unchanged; unlike SendToTA, it reads no selection.
    ''' </summary>
    Public Function SendToTA2(ByVal txt As String) As Boolean
        Return AddinLib.LaunchTranslationAssistant(txt)
    End Function

    ' Call AddinLib.LaunchTranslationViewer.
    Public Function LaunchTranslationViewer() As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText()
        Return AddinLib.LaunchTranslationViewer(strSelText)
    End Function

    ''' <summary>
    ''' Same as LaunchTranslationViewer but passes nLaunch, the same flag TranslateItem computes
    ''' from bBoth.
    ''' </summary>
    Public Function LaunchTranslationViewer2(ByVal nLaunch As Integer) As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText()
        Return AddinLib.LaunchTranslationViewer2(strSelText, nLaunch)
    End Function

    ' Call AddinLib.LaunchDictionaryViewer.
    Public Function LaunchDictionaryViewer() As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText()
        Return AddinLib.LaunchDictionaryViewer(strSelText)
    End Function

    ''' <summary>
    ''' The variants ending in 2 read the selection in the item chosen in the explorer through
    ''' GetSelectedText_Dictionary, instead of the active inspector.
    ''' </summary>
    Public Function LaunchDictionaryViewer2() As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText_Dictionary()
        Return AddinLib.LaunchDictionaryViewer(strSelText)
    End Function

    ' Call AddinLib.LaunchSearchTranslation.
    Public Function LaunchSearchTranslation() As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText()
        Return AddinLib.LaunchSearchTranslation(strSelText)
    End Function

    Public Function LaunchSearchTranslation2() As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText_Dictionary()
        Return AddinLib.LaunchSearchTranslation(strSelText)
    End Function

    ' Call AddinLib.LaunchAddinSpeech.
    Public Function LaunchAddinSpeech() As Boolean
        Dim strSelText As String
        strSelText = GetSelectedText()
        Return AddinLib.LaunchAddinSpeech(strSelText)
    End Function

    Public Function LaunchAddinSpeech2(ByVal txt As String) As Boolean
        Return AddinLib.LaunchAddinSpeech(txt)
    End Function

    ' Call AddinLib.LaunchStyleManager.
    Public Function LaunchStyleManager() As Boolean
        ' The style manager opens with an empty string rather than any selected text.
        Return AddinLib.LaunchStyleManager("")
    End Function

    ' Call AddinLib.LaunchFontPrefsEditor.
    Public Function LaunchFontPrefsEditor() As Boolean
        Return AddinLib.LaunchFontPrefsEditor()
    End Function

    ' Call AddinLib.LaunchHtmlHelp.
    Public Function LaunchHtmlHelp() As Boolean
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_item)
    End Function

    ''' <summary>
    ''' Opens the same help file as LaunchHtmlHelp but at fHelpContents_top instead of
    ''' fHelpContents_item.
    ''' </summary>
    Public Function LaunchHtmlHelp2() As Boolean
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_top)
    End Function

#End Region

#Region "process toolbar button event"
    ' Change engine pair.
    Private Sub g_ComboEngine_Change(ByVal Ctrl As Office.CommandBarComboBox) Handles g_ComboEngine.Change
        ' Combo positions are 1-based; picking the second pair (ListIndex 2) stores library index
        ' 1 before the buttons are refreshed.
        SetEnginePairIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair_InToolbar()
    End Sub

    ' Change source engine.
    Private Sub g_ComboSource_Change(ByVal Ctrl As Office.CommandBarComboBox) Handles g_ComboSource.Change
        ' A new source language goes through the same refresh as a pair change, rebuilding styles
        ' and button states.
        SetEngineSourceIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair_InToolbar()
    End Sub

    ' Change target engine.
    Private Sub g_ComboTarget_Change(ByVal Ctrl As Office.CommandBarComboBox) Handles g_ComboTarget.Change
        SetEngineTargetIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair_InToolbar()
    End Sub

    ' Change style.
    Private Sub g_ComboStyle_Change(ByVal Ctrl As Office.CommandBarComboBox) Handles g_ComboStyle.Change
        ' A style change is only stored; the button states stay as they are.
        SetEngineStyleIndex_InToolbar(Ctrl.ListIndex - 1)
    End Sub

    ' Click TransOver Button.
    Private Sub g_BtnTransOver_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransOver.Click
        If IsExplorerOpen_InToolbar() = False Then
            Return
        End If

        ' The flag is raised only for this call, so TranslateSelItems and TranslateItem use the
        ' toolbar's library instance, and then it is cleared.
        Is2007toolbar = True
        TranslateSelItems(Application.ActiveExplorer.Selection, False)
        Is2007toolbar = False

    End Sub

    ' Click TransInsert Button.
    Private Sub g_BtnTransInsert_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransInsert.Click
        If IsExplorerOpen_InToolbar() = False Then
            Return
        End If

        Is2007toolbar = True
        ' Passing True keeps the original body and appends the translation in each copy.
        TranslateSelItems(Application.ActiveExplorer.Selection, True)
        Is2007toolbar = False

    End Sub

    ' Click SendToTA Button.
    Private Sub g_BtnSendToTA_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnSendToTA.Click

        Dim strSelText As String
        ' Sends the whole body of one selected item; each failure case has already shown its own
        ' message and left the text empty.
        strSelText = GetSelectedText_InToolbar(ERROR_NO_SELITEM, ERROR_NOT_ITEMS, ERROR_NOT_TRANS_ITEM)


        If strSelText.Length > 0 Then
            AddinLib_InToolbar.LaunchTranslationAssistant(strSelText)
        End If

    End Sub

    ' Click DictionaryViewer Button.
    Private Sub g_BtnDictViewer_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnDictViewer.Click

        Dim strSelText As String
        strSelText = GetSelectedText_Dictionary()

        ' Nothing opens when no text is highlighted in a single selected item, and no message is
        ' shown.
        If strSelText.Length > 0 Then
            AddinLib_InToolbar.LaunchDictionaryViewer(strSelText)
        End If

    End Sub

    ' Click TransSearch Button.
    Private Sub g_BtnSrchTrans_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnSrchTrans.Click

        ' The search window opens with an empty string rather than any selection.
        AddinLib_InToolbar.LaunchSearchTranslation("")

    End Sub

    ' Click AgentSpeech Button.
    Private Sub g_BtnAgentSpeech_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAgentSpeech.Click

        Dim strSelText As String
        strSelText = GetSelectedText_Dictionary()

        ' Like the dictionary button, speech starts only when text is highlighted in a single
        ' selected item.
        If strSelText.Length > 0 Then
            AddinLib_InToolbar.LaunchAddinSpeech(strSelText)
        End If

    End Sub

    ' Click StyleManager Button.
    Private Sub g_BtnStyleManager_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnStyleManager.Click

        ' Uses the toolbar's library instance, so the style manager works on that instance's
        ' state.
        AddinLib_InToolbar.LaunchStyleManager("")

    End Sub

    ' Click AddinHelp Button.
    Private Sub g_BtnAddinHelp_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAddinHelp.Click

        ' The toolbar help opens at fHelpContents_top, the same topic as LaunchHtmlHelp2.
        AddinLib_InToolbar.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_top)

    End Sub
#End Region

End Class
