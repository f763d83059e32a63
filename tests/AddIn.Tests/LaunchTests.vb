Imports System.IO
Imports k19Outlook2010AddIn
Imports Word = Microsoft.Office.Interop.Word

''' <summary>J7-J13: the ribbon's commands reach their programs with the selected text.</summary>
Public Class LaunchTests

    Private Const Pair As String = "English to Japanese"

    Private Shared Sub SelectInInspector(ByVal text As String)
        OpenAndSelect(NewMail("s", "say " & text & " now"), 4, 4 + text.Length)
    End Sub

    Private Shared Function Received(ByVal progId As String) As String
        Return SuiteLog().LastOrDefault(Function(l) l.StartsWith(progId & "|"))
    End Function

    <Fact>
    Public Sub J7_SendToTA_FromTheInspector_SendsTheSelection()
        Reset()
        SelectInInspector("hello world")

        Ribbon.OnSendToTA(Control("K19_SendToTA"))

        Assert.Equal("K19TranslationAssistant.Application|0|hello world|" & Pair & "|" & AddinLib.CurrentEngineStyle, Received("K19TranslationAssistant.Application"))
    End Sub

    <Fact>
    Public Sub J7_SendToTA_FromTheExplorer_SendsTheItemsBody()
        Reset()
        App.ActiveExplorer().AddToSelection(NewMail("s", "good morning"))

        Ribbon.OnSendToTA2(Control("K19_SendToTA"))

        Assert.StartsWith("K19TranslationAssistant.Application|0|good morning|", Received("K19TranslationAssistant.Application"))
    End Sub

    <Fact>
    Public Sub J8_TranslationViewer_ShowsTheSelection()
        Reset()
        SelectInInspector("this is a book")

        Ribbon.OnTranslationViewer(Control("K19_TranslationViewer"))

        Assert.True(PumpUntil(Function() Shows(OpenForm("TranslationAssistantLightForm"), "this is a book")))
    End Sub

    <Fact>
    Public Sub J9_DictionaryViewer_LooksUpTheSelection()
        Reset()
        SelectInInspector("machine")

        Ribbon.OnDictionaryViewer(Control("K19_DictionaryViewer"))

        Assert.True(PumpUntil(Function() Shows(OpenForm("DictionaryBrowserLightForm"), "machine")))
    End Sub

    <Fact>
    Public Sub J10_SearchTranslation_SendsTheSelection()
        Reset()
        SelectInInspector("good morning")

        Ribbon.OnSearchTranslation(Control("K19_SearchTranslation"))

        Assert.StartsWith("K19SearchTranslator.Application|0|good morning|" & Pair & "|", Received("K19SearchTranslator.Application"))
    End Sub

    <Fact>
    Public Sub J11_AddinSpeech_ReadsTheSelectionAloud()
        Reset()
        SelectInInspector("hello there")

        Assert.True(Ribbon.GetAddinSpeechEnabled(Control("K19_AddinSpeech")))
        Ribbon.OnAddinSpeech(Control("K19_AddinSpeech"))

        Assert.Equal("hello there", TAROHELPERLib.HelperCom.LastSpokenText)
    End Sub

    <Fact>
    Public Sub J12_StyleManager_AndFontPreferences_OpenWithTheCurrentPair()
        Reset()

        Ribbon.OnStyleManager(Control("K19_StyleManager"))
        Ribbon.OnFontPrefsEditor(Control("K19_FontPrefsEditor"))

        Assert.Equal("K19TranslationStyleManager.Application|0|" & AddinLib.CurrentEngineStyle & "|" & Pair & "|", Received("K19TranslationStyleManager.Application"))
        Assert.NotNull(Received("K19CommonPreferencesEditor.Application"))
    End Sub

    <Fact>
    Public Sub J13_Help_AsksTheViewerForTheFileAndTopic()
        Reset()
        Dim log As String = Path.GetTempFileName()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\DalleTia_Corp\KoryaV19")
        Dim oldFolder As Object = key.GetValue("InstallFolder")
        Environment.SetEnvironmentVariable("HELPVIEWER_LOG", log)
        Try
            key.SetValue("InstallFolder", "/opt/korya")
            Ribbon.OnAddinHelp(Control("K19_AddinHelp"))
            Assert.True(PumpUntil(Function() File.ReadAllText(log).Contains(fHelpContents_item)))
            Ribbon.OnAddinHelp2(Control("K19_AddinHelp"))
            Assert.True(PumpUntil(Function() File.ReadAllText(log).Contains(fHelpContents_top)))
            Assert.Contains("AddinFiles" & fHtmlHelpFile, File.ReadAllText(log).Replace("/", "\"))
        Finally
            Environment.SetEnvironmentVariable("HELPVIEWER_LOG", Nothing)
            If oldFolder Is Nothing Then key.DeleteValue("InstallFolder", False) Else key.SetValue("InstallFolder", oldFolder)
            key.Close()
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub EmptySelection_GivesItsMessage_AndSendsNoText()
        Reset()
        OpenAndSelect(NewMail("s", "text"), 4, 4)

        Using closer As New DialogCloser
            Ribbon.OnSearchTranslation(Control("K19_SearchTranslation"))
            Assert.True(closer.Closed)
            If closer.Message IsNot Nothing Then Assert.Equal(ERROR_NO_TEXT, closer.Message)
        End Using
        Assert.Equal("K19SearchTranslator.Application|0||" & Pair & "|" & AddinLib.CurrentEngineStyle, Received("K19SearchTranslator.Application"))
    End Sub

End Class
