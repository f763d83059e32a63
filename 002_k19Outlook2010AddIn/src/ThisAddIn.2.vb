Option Strict Off

Imports System.Windows.Forms
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Word
Imports Microsoft.VisualBasic.ApplicationServices

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility

        ' The library and helper objects are created once, together with the ribbon. Office asks
        ' for the ribbon before Startup, so AddinLib already exists for the rest of the add-in's
        ' life, including the save in Shutdown.
        If ribbon Is Nothing Then

            AddinLib = New AddinCommonLibrary.CommonLibrary
            fXlateHelper = New LVXHELPERLib.XlateHelper
            fVBAHelper = New LVXHELPERLib.VBAHelper
            ribbon = New OutlookRibbon(Me)

        End If
        Return ribbon

    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Outlook.Application)(GetType(Global.Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        CType(Me, Global.Microsoft.Office.Tools.AddInBase).BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        ' EndInit runs in the reverse order of BeginInit, with the task panes first and the add-in
        ' last.
        Me.CustomTaskPanes.EndInit()
        CType(Me, Global.Microsoft.Office.Tools.AddInBase).EndInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = CType(Globals.Factory, Global.Microsoft.Office.Tools.Factory).CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' The task pane collection is disposed before the base shutdown, mirroring its creation in
        ' InitializeControls.
        CType(Me.CustomTaskPanes, Global.System.IDisposable).Dispose()
        MyBase.OnShutdown()
    End Sub

    Private Sub ThisAddIn_Startup() Handles Me.Startup
        Dim os As OperatingSystem
        os = Environment.OSVersion

        ' The result is passed to AddinLib.SetTouch when the watch form is turned on or off.
        If os.Version.Major >= 10 Then
            IsWIN10 = True
        End If

    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        ' Saved under the same subkey that LoadSettings reads, so engine choices persist between
        ' sessions.
        AddinLib.SaveEngineStatus(fRegistrySubkey)
    End Sub

    ''' <summary>
    ''' Only an explorer window counts. An open inspector alone does not.
    ''' </summary>
    Private Function IsDocumentOpen() As Boolean
        If Not Me.Application.ActiveExplorer Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsTranslateItem(ByVal nType As Long) As Boolean
        'olMail 43, olAppointment 26, olContact 40, olTask 48, olNote 44
        If nType = OlObjectClass.olMail Or _
           nType = OlObjectClass.olAppointment Or _
           nType = OlObjectClass.olContact Or nType = OlObjectClass.olTask Or _
           nType = OlObjectClass.olNote Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same as IsTranslateItem, but also accepts post items.
    ''' </summary>
    Private Function IsTranslateItem_InToolbar(ByVal nType As Long) As Boolean
        'olMail 43, olAppointment 26, olContact 40, olTask 48, olNote 44, olPost 45
        If nType = OlObjectClass.olMail Or _
           nType = OlObjectClass.olAppointment Or _
           nType = OlObjectClass.olContact Or nType = OlObjectClass.olTask Or _
           nType = OlObjectClass.olNote Or _
          nType = OlObjectClass.olPost Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function GetSelectedText_Dictionary() As String
        On Error Resume Next

        Dim strText As String = ""
        Dim wdSelection As Word.Selection
        Dim wdApp As Word.Application

        Dim mySelItems As Outlook.Selection
        Dim myInspector As Outlook.Inspector
        Dim myMailItem As Outlook.MailItem

        mySelItems = Me.Application.ActiveExplorer.Selection
        ' Only a single selected item of a supported type yields text. A multiple selection or
        ' other item types return an empty string.
        If mySelItems.Count > 1 Then
            strText = ""
            Return strText
        ElseIf IsTranslateItem_InToolbar(mySelItems.Item(1).Class) = False Then
            strText = ""
            Return strText
        End If


        myMailItem = mySelItems.Item(1)
       
        myInspector = myMailItem.GetInspector
        wdApp = myInspector.WordEditor.Application

        If wdApp.Selection.Text Is Nothing Then
            strText = ""
            Return strText

        End If
        ' A collapsed selection counts as no text.
        If wdApp.Selection.Start = wdApp.Selection.End Then
            strText = ""
        Else
            strText = wdApp.Selection.Text
        End If
        Return strText

    End Function


    Private Function GetSelectedText() As String
        On Error Resume Next

        Dim strText As String = ""
        Dim wdSelection As Word.Selection
        Dim wdApp As Word.Application

        ' Uses the first open inspector. A message is shown and an empty string returned when
        ' there is no document or no selected text.
        If Me.Application.Inspectors.Item(1).WordEditor.Application.ActiveDocument Is Nothing Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return strText
        End If

        wdApp = Me.Application.Inspectors.Item(1).WordEditor.Application
        If wdApp.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return strText
        End If

        strText = wdApp.Selection.Text

        Return strText

    End Function

    Public Sub LoadSettings()
        AddinLib.LoadEngineStatus(fRegistrySubkey)
    End Sub


    Public Function InitializeEngines() As Boolean
        Return AddinLib.InitializeEngines(False)
    End Function

    Public Function InitializeStyles() As Boolean
        Return AddinLib.InitializeStyles()
    End Function

    Public Function IsEngineAvailable() As Boolean
        Return AddinLib.EngineAvailable
    End Function

    Public Function IsAgentSpeech() As Boolean
        Return AddinLib.AgentSpeechEnabled
    End Function

    Public Function GetEnginePairCount() As Integer
        Return AddinLib.EnginePairCount
    End Function

    Public Function GetEnginePairName(ByVal index As Integer) As String
        Return AddinLib.GetEnginePairName(index)
    End Function

    Public Function GetSelectedEnginePair() As Integer
        Return AddinLib.SelectedEnginePair
    End Function

    Public Sub SetEnginePairIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEnginePairIndexOutlook(selectedIndex)
    End Sub

    Public Function GetEngineSourceCount() As Integer
        Return AddinLib.EngineSourceCount
    End Function

    Public Function GetEngineSourceName(ByVal index As Integer) As String
        Return AddinLib.GetEngineSourceName(index)
    End Function

    Public Function GetSelectedEngineSource() As Integer
        Return AddinLib.SelectedEngineSource
    End Function

    Public Sub SetEngineSourceIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineSourceIndex(selectedIndex)
    End Sub

    Public Function GetEngineTargetCount() As Integer
        Return AddinLib.EngineTargetCount
    End Function

    Public Function GetEngineTargetName(ByVal index As Integer) As String
        Return AddinLib.GetEngineTargetName(index)
    End Function

    Public Function GetSelectedEngineTarget() As Integer
        Return AddinLib.SelectedEngineTarget
    End Function

    Public Sub SetEngineTargetIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineTargetIndex(selectedIndex)
    End Sub

    Public Function GetEngineStyleCount() As Integer
        Return AddinLib.EngineStyleCount
    End Function

    Public Function GetEngineStyleName(ByVal index As Integer) As String
        Return AddinLib.GetEngineStyleName(index)
    End Function

    Public Function GetSelectedEngineStyle() As Integer
        Return AddinLib.SelectedEngineStyle
    End Function

    Public Sub SetEngineStyleIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineStyleIndex(selectedIndex)
    End Sub

    Private Sub InitTransBlock()
        m_myTransRange = Nothing
        m_lTransCount = 0
        m_strSource = ""
    End Sub

    Private Function TermTransBlock() As Long
        Dim lngRet As Long = 0
        ' A non-empty range always means exactly one pending block, so m_lTransCount only ever
        ' holds 0 or 1 here.
        If m_myTransRange Is Nothing Then
        Else
            m_lTransCount = 1
        End If
        ' An empty block counts as success (1), so the walk continues past runs of control
        ' characters.
        If m_lTransCount = 0 Or m_strSource = "" Then
            lngRet = 1
        ElseIf m_lTransCount = 1 Then
            lngRet = NormalTranslate()
        End If
        Return lngRet
    End Function

    Private Function NormalTranslate() As Long
        On Error GoTo ErrHandler3
        Dim myChar As Word.Range
        Dim strSource As String
        strSource = AddinLib.SyncTranslate(m_strSource)
        ' A space is added after the translation only for targets that are not double-byte, so the
        ' next block does not run into this one.
        If AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineTarget) = False Then
            strSource = strSource + " "
        End If
        m_myTransRange.Select()
        Call AddinLib.GetSharedFontName(m_strSrcFont, m_strDstFont)

        Dim strSelFontName As String = m_wdSelection.Font.Name
        If m_strDstFont = "" Then
            m_strDstFont = strSelFontName
        End If

        ' The selection takes the font size of the first printable character, so a leading control
        ' character cannot set the size.
        For Each myChar In m_wdSelection.Characters
            If Asc(myChar.Text) >= &H20 Or Asc(myChar.Text) < 0 Then
                m_wdSelection.Font.Size = myChar.Font.Size
                Exit For
            End If
        Next

        ' Insert mode keeps the source text and adds a Chr(&HB) line break plus the translation
        ' after it. Overwrite mode types over the selected source range.
        If m_bInsert = True Then
            m_wdSelection.Collapse(WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(Chr(&HB) + strSource)
            ' The font switch lasts only while the translation is typed. The previous font name is
            ' restored for later typing.
            m_wdSelection.Font.Name = strSelFontName
        Else
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(strSource)
            m_wdSelection.Font.Name = strSelFontName
        End If
        GoTo L_OK3
' If the font handling fails, the translation is still typed, but without the font change.
ErrHandler3:
        If m_bInsert = True Then
            m_wdSelection.Collapse(WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.TypeText(Chr(&HB) + strSource)
        Else
            m_wdSelection.TypeText(strSource)
        End If
L_OK3:
        ' This always reports success to TermTransBlock, even after passing through the error
        ' handler.
        NormalTranslate = 1
    End Function

    Private Function EntryTransBlock(ByVal myChar As Word.Range) As Long
        ' Runs once per character so the cancel dialog keeps responding during long selections.
        fAppBase.DoEvents()
        Dim TextAdd As Boolean
        Dim TextTerm As Boolean
        Dim retEntry As Long = 1

        Dim strText As String
        ' A negative Asc code is treated as printable text, the same as any code from &H20 up.
        ' Tabs and lvxCodeCR also extend the block. Any other control character ends the block,
        ' and that character is never added to the translated range.
        If Asc(myChar.Text) >= &H20 Or Asc(myChar.Text) < 0 Then
            TextTerm = False
            TextAdd = True
            If AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) = False Then
                ' These two replacements apply only when the source language is not double-byte.
                ' An ideographic space becomes a plain space and a right single quote becomes an
                ' apostrophe.
                If myChar.Text = "　" Then
                    strText = " "
                ElseIf myChar.Text = "’" Then
                    strText = "'"
                Else
                    strText = myChar.Text
                End If
            Else
                strText = myChar.Text
            End If
           
        ElseIf Asc(myChar.Text) = &H9 Then
            TextTerm = False
            TextAdd = True
            strText = " "
        ElseIf Asc(myChar.Text) = lvxCodeCR Then
            TextTerm = False
            TextAdd = True
            ' With a double-byte source, a line end extends the range but adds nothing to the
            ' source text, so lines are joined without a separator.
            If AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) = False Then
                strText = vbCrLf
            Else
                strText = ""
            End If
        Else
            ' The block collected so far is translated before the state is reset. The control
            ' character that ended it stays in the document unchanged, and a new block starts
            ' after it.
            retEntry = TermTransBlock()
            InitTransBlock()
            GoTo EXIT_FUNCTION_25
        End If

        If TextAdd = True Then
            If m_myTransRange Is Nothing Then
                m_myTransRange = myChar
            Else
                m_myTransRange.End = myChar.End
            End If
        End If
        m_strSource = m_strSource + strText
EXIT_FUNCTION_25:
        Return retEntry
    End Function

    Private Function TranslateSentences(ByVal SelectRange As Word.Range) As Long
        On Error GoTo InterruptExec
        Dim myChar As Word.Range
        Dim myRange As Word.Range
        Dim lngRC As Long = 1 'Was boolean, Made Long because we return (-1, -2) as well
        Dim CancelError As Boolean

        myRange = SelectRange
        InitTransBlock()

        Do While myRange.Start < myRange.End
            If AddinLib.IsCancel() Then
                TranslateSentences = -1
                Exit Function
            End If

            myChar = myRange.Characters(1)
            ' When only one character is left and it is lvxCodeCRLF, the walk stops, so the
            ' closing paragraph mark is never absorbed into a block.
            If Asc(myChar.Text) = lvxCodeCRLF And myRange.Start = myRange.End - 1 Then
                Exit Do
            End If

            ' The walk moves the start of the range it was given, so the caller's range ends up
            ' shrunk to its end.
            myRange.MoveStart(WdUnits.wdCharacter, 1)
            lngRC = EntryTransBlock(myChar)
            ' A result of zero or less stops the walk. The last block is then not flushed, and
            ' that result is returned.
            If lngRC <= 0 Then Exit Do
        Loop

        If lngRC > 0 Then lngRC = TermTransBlock()
        TranslateSentences = lngRC
        Return lngRC

' Any runtime error during the walk returns -2. A cancel returns -1 before the last block is
' flushed.
InterruptExec:
        TranslateSentences = -2

    End Function

    Private Function TranslationInpector(ByVal bInsert As Boolean) As Boolean

        On Error Resume Next

        Dim myRange As Word.Range
        Dim wdSelection As Word.Selection
        Dim wdApp As Word.Application
        Dim lngRC As Long
        Dim myRetVal As Boolean = False

        ' NormalTranslate reads this module-level flag, so it must be set before
        ' TranslateSentences runs.
        m_bInsert = bInsert

        ' Works on the first open inspector, not necessarily the one that raised the command.
        wdApp = Me.Application.Inspectors.Item(1).WordEditor.Application
        If wdApp.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return myRetVal
        End If

        m_wdSelection = wdApp.Selection
        myRange = wdApp.Selection.Range
        Call AddinLib.ShowCancelDialog()

        ' Only a normal text selection is translated. Other selection types close the cancel
        ' dialog and still return True.
        If wdApp.Selection.Type = Word.WdSelectionType.wdSelectionNormal Then
            Dim selRange As Word.Range

            selRange = wdApp.Selection.Range
            lngRC = TranslateSentences(selRange)

        End If


        Call AddinLib.HideCancelDialog()

        ' Collapse with no argument moves to the start, so the caret ends up at the start of the
        ' original selection.
        myRange.Collapse()
        myRange.Select()

        myRetVal = True

        Return myRetVal
    End Function

    Public Sub TranslateItem(ByVal itemSource As Object, ByVal bBoth As Boolean)

        On Error GoTo ERROR_HANDE

        Dim strWordTrans As String = ""
        Dim strSource As String
        Dim retSource As String
        Dim itemCopy As Object
        Dim amount As Integer
        Dim fsubject As String
        Dim bNoUseSelect As Boolean
        Dim wdApp As Word.Application

        strSource = itemSource.Body
        bNoUseSelect = False
        amount = 0
        ' amount is 1 when only the translation is wanted and 0 when both source and translation
        ' are wanted. It is passed to the viewer.
        If bBoth = False Then
            amount = 1
        End If

        ' Notes are translated from their Body only. Other items check their Word editor for a
        ' selection first.
        If itemSource.Class <> OlObjectClass.olNote Then
            Dim myMailItem As Outlook.MailItem
            Dim myInspector As Outlook.Inspector
            myMailItem = itemSource
            myInspector = myMailItem.GetInspector
            wdApp = myInspector.WordEditor.Application

            'not selection, use all text
            If wdApp.Selection Is Nothing Then
                strSource = itemSource.Body
            ElseIf wdApp.Selection.Text Is Nothing Then
                strSource = itemSource.Body
            ElseIf wdApp.Selection.Start = wdApp.Selection.End Then
                strSource = itemSource.Body
            Else
                ' When text is selected, only that text is translated and shown in the viewer, and
                ' no item copy is made.
                strSource = wdApp.Selection.Text
                bNoUseSelect = True
            End If
        End If

        ' An empty body skips the engine call. A copy with an empty translation is still created.
        If strSource <> "" Then
            strWordTrans = AddinLib.SyncTranslate(strSource)

            ' A cancel during the engine call leaves without creating the copy.
            If AddinLib.IsCancel Then
                Exit Sub
            End If

        End If


        'for inspector
        If bNoUseSelect = True Then
            AddinLib.LaunchTranslationViewer2(strSource, amount)
        Else 'for control panel        
            ' The source item is never modified. A copy gets the translation, is saved to the
            ' store and then opened.
            itemCopy = itemSource.Copy
            If itemSource.Class = OlObjectClass.olNote Then
                If bBoth = True Then
                    ' With bBoth, the trimmed original comes first, then a blank line, then the
                    ' translation.
                    itemCopy.Body = Trim(itemSource.Body) + vbCrLf + vbCrLf + strWordTrans
                Else
                    itemCopy.Body = strWordTrans
                End If
            Else
                Dim loc As Integer
                loc = InStr(1, AddinLib.CurrentEnginePair, " to ", CompareMethod.Text)
                ' The subject gets a one-character tag taken from the text after " to " in the
                ' engine pair name. For "English to Japanese", InStr returns 8, so Mid starts at
                ' 12 and the subject becomes "[J]" plus the trimmed original subject.
                itemCopy.Subject = "[" + Mid(AddinLib.CurrentEnginePair, loc + 4, 1) + "]" + Trim(itemSource.Subject)
                If bBoth = True Then
                    itemCopy.Body = Trim(itemSource.Body) + vbCrLf + vbCrLf + strWordTrans
                Else
                    itemCopy.Body = strWordTrans
                End If

            End If

            itemCopy.Save()
            itemCopy.Display()
            itemCopy = Nothing
        End If

EXIT_FUNCTION:
        Exit Sub

' Any error ends the item silently, so one failing item does not stop TranslateSelItems.
ERROR_HANDE:
        Resume EXIT_FUNCTION
    End Sub

    Public Sub TranslateSelItems(ByVal selItems As Outlook.Selection, ByVal bBoth As Boolean)
        On Error Resume Next
        If selItems Is Nothing Or selItems.Count = 0 Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            Exit Sub
        End If
        Dim i As Long
        ' Every item is checked before any is translated, so one unsupported item cancels the
        ' whole batch.
        For i = 1 To selItems.Count
            If IsTranslateItem_InToolbar(selItems.Item(i).Class) = False Then
                MsgBox(ERROR_NOT_TRANS_ITEM, MsgBoxStyle.Information, AddinName)
                Exit Sub
            End If
        Next

        Call AddinLib.ShowCancelDialog()

        For i = 1 To selItems.Count
            Call TranslateItem(selItems.Item(i), bBoth)
            ' Cancel is checked between items. An item that is already copied stays.
            If AddinLib.IsCancel() Then
                Exit For
            End If
        Next

        Call AddinLib.HideCancelDialog()
    End Sub


    Public Function TranslationOverwrite() As Boolean
        ' A fresh application base is created for every run and used by EntryTransBlock to pump
        ' messages.
        fAppBase = New WindowsFormsApplicationBase()
        Return TranslationInpector(False)
    End Function

    Public Function TranslationInsert() As Boolean
        fAppBase = New WindowsFormsApplicationBase()
        Return TranslationInpector(True)
    End Function

    ''' <summary>
    ''' Errors from the library are swallowed, and this always returns True whether or not the watch
    ''' form changed.
    ''' </summary>
    Public Function SetWatch(ByVal watch As Boolean, ByVal command As Integer, ByVal curprogramname As String) As Boolean
        Try
            m_watch = watch
            If m_watch Then
                AddinLib.SetTouch(True, IsWIN10)
                AddinLib.ShowWatchForm(command, curprogramname)
                
            Else
                AddinLib.SetTouch(False, IsWIN10)
                AddinLib.HideWatchForm()
            End If
        Catch ex As Exception
        End Try

        Return True
    End Function

    Public Function HideTouchLookupForm() As Boolean
        Return AddinLib.HideTouchLookupForm()
    End Function

    Public Sub HideTouchTranslationForm()
        AddinLib.HideTouchTranslationForm()
    End Sub

    Public Function ExsitWatchForm(ByVal command As Integer) As Boolean
        Dim bRet As Boolean = False
        bRet = AddinLib.ExsitWatchForm(command)
        Return bRet
    End Function

    Public Function SendToTA() As Boolean
        Dim myText As String = Me.GetSelectedText()
        Return AddinLib.LaunchTranslationAssistant(myText)
    End Function

    Public Function SendToTA2(ByVal txt As String) As Boolean        
        Return AddinLib.LaunchTranslationAssistant(txt)
    End Function


    Public Function LaunchTranslationViewer() As Boolean
        Dim myText As String = Me.GetSelectedText()
        Return AddinLib.LaunchTranslationViewer(myText)
    End Function

    Public Function LaunchTranslationViewer2(ByVal int As Integer) As Boolean
        Dim myText As String = Me.GetSelectedText()
        Return AddinLib.LaunchTranslationViewer2(myText, int)
    End Function

    Public Function LaunchDictionaryViewer() As Boolean
        Dim myText As String = Me.GetSelectedText()
        Return AddinLib.LaunchDictionaryViewer(myText)
    End Function

    Public Function LaunchDictionaryViewer2() As Boolean
        Dim myText As String = Me.GetSelectedText_Dictionary()
        Return AddinLib.LaunchDictionaryViewer(myText)
    End Function

    Public Function LaunchSearchTranslation() As Boolean
        Dim myText As String = Me.GetSelectedText()
        Return AddinLib.LaunchSearchTranslation(myText)
    End Function
    Public Function LaunchSearchTranslation2() As Boolean
        Dim myText As String = Me.GetSelectedText_Dictionary()
        Return AddinLib.LaunchSearchTranslation(myText)
    End Function


    Public Function LaunchAddinSpeech() As Boolean
        Dim myText As String = Me.GetSelectedText()
        Return AddinLib.LaunchAddinSpeech(myText)
    End Function

    Public Function LaunchAddinSpeech2(ByVal txt As String) As Boolean
        Return AddinLib.LaunchAddinSpeech(txt)
    End Function

    Public Function LaunchStyleManager() As Boolean
        Return AddinLib.LaunchStyleManager("")
    End Function

    Public Function LaunchFontPrefsEditor() As Boolean
        Return AddinLib.LaunchFontPrefsEditor()
    End Function

    Public Function LaunchHtmlHelp() As Boolean
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_item)
    End Function
    Public Function LaunchHtmlHelp2() As Boolean
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_top)
    End Function

End Class
