Imports k19Outlook2010AddIn
Imports Word = Microsoft.Office.Interop.Word

''' <summary>Overwrite and insert on a selection in an open item's editor.</summary>
Public Class InspectorTranslationTests

    ' "Hi:" stays outside the selection; "\v" is a line break, "\r" a paragraph mark.
    Private Const Body As String = "Hi:" & vbCr & "hello world" & vbVerticalTab & "good morning" & vbCr & "this is a pen." & vbCr

    ''' <summary>
    ''' The selection starts at offset 4, just past "Hi:" (3 characters) and its paragraph mark, and
    ''' runs to the end of Body. The first paragraph must come back unchanged while the other two
    ''' blocks are replaced by their translations.
    ''' </summary>
    <Fact>
    Public Sub Overwrite_TranslatesEachBlockInPlace_AndPutsTheCaretBackAtTheStart()
        OnUi(Sub()
            Reset()
            Dim doc As Word.Document = OpenAndSelect(NewMail("s", Body), 4, Body.Length)

            Ribbon.OnTranslationOverwrite(Control("K19_Translation1Overwrite"))

            ' Line breaks join their lines into one block (as CRLF); a paragraph mark closes a block and stays.
            Dim expected As String = "Hi:" & vbCr & EngineTranslation("hello world" & vbCrLf & "good morning") & vbCr & EngineTranslation("this is a pen.") & vbCr
            Assert.Equal(expected, doc.Content.Text)
            ' Start and End both equal to 4 mean the selection collapses to a caret at the old
            ' start, rather than spanning the new text.
            Assert.Equal(4, doc.Application.Selection.Start)
            Assert.Equal(4, doc.Application.Selection.End)
        End Sub)
    End Sub

    ''' <summary>
    ''' Insert keeps every source block and adds its translation. Like the overwrite case, the first
    ''' block reaches the engine joined by CRLF even though the document keeps vbVerticalTab.
    ''' </summary>
    <Fact>
    Public Sub Insert_PutsEachTranslationAfterItsBlockBehindALineBreak()
        OnUi(Sub()
            Reset()
            Dim doc As Word.Document = OpenAndSelect(NewMail("s", Body), 4, Body.Length)

            Ribbon.OnTranslationInsert(Control("K19_TranslationInsert"))

            ' Each translation is attached to its block with a vertical tab (a line break), so it
            ' stays inside the block's paragraph, and the block's paragraph mark moves after the
            ' translation.
            Dim expected As String = "Hi:" & vbCr & "hello world" & vbVerticalTab & "good morning" & vbVerticalTab & EngineTranslation("hello world" & vbCrLf & "good morning") & vbCr &
                "this is a pen." & vbVerticalTab & EngineTranslation("this is a pen.") & vbCr
            Assert.Equal(expected, doc.Content.Text)
            Assert.Equal(4, doc.Application.Selection.Start)
        End Sub)
    End Sub

    ''' <summary>
    ''' Offsets 4 to 15 cover exactly "hello world" (4 + 11 = 15). On a read-only document, Insert
    ''' must leave the text unchanged and show the translation in the viewer form.
    ''' </summary>
    <Fact>
    Public Sub ProtectedDocument_OpensTheViewerWithTheSelection_AndLeavesTheDocument()
        OnUi(Sub()
            Reset()
            Dim doc As Word.Document = OpenAndSelect(NewMail("s", Body), 4, 15)
            doc.ProtectionType = Word.WdProtectionType.wdAllowOnlyReading

            Ribbon.OnTranslationInsert(Control("K19_TranslationInsert"))

            Assert.Equal(Body, doc.Content.Text)
            ' The viewer is checked by pumping messages until the form shows the expected
            ' translation, so the check does not depend on when the form fills in.
            Assert.True(PumpUntil(Function() Shows(OpenForm("TranslationAssistantLightForm"), EngineTranslation("hello world"))))

            ' With another item's window opened first, the active item's protection is what counts.
            doc.ProtectionType = Word.WdProtectionType.wdNoProtection
            ' The first document's protection is lifted, so only this second window's protection
            ' can route the command to the viewer. Offsets 16 to 28 are "good morning": "hello
            ' world" ends at 14, the line break sits at 15, and 16 + 12 = 28.
            Dim active As Word.Document = OpenAndSelect(NewMail("t", Body), 16, 28)
            active.ProtectionType = Word.WdProtectionType.wdAllowOnlyReading

            Ribbon.OnTranslationInsert(Control("K19_TranslationInsert"))

            Assert.Equal(Body, active.Content.Text)
            Assert.True(PumpUntil(Function() Shows(OpenForm("TranslationAssistantLightForm"), EngineTranslation("good morning"))))
        End Sub)
    End Sub

    ''' <summary>
    ''' Selecting from Body.Length to Body.Length leaves an empty caret at the very end, so there is
    ''' no text to translate.
    ''' </summary>
    <Fact>
    Public Sub EmptySelection_GivesItsMessage_AndChangesNothing()
        OnUi(Sub()
            Reset()
            Dim doc As Word.Document = OpenAndSelect(NewMail("s", Body), Body.Length, Body.Length)

            ' The command must raise a dialog captioned with AddinName that the closer reports as
            ' closed. The message text is compared only when the closer captured one, and the
            ' document must stay unchanged.
            Using closer As New DialogCloser
                Ribbon.OnTranslationOverwrite(Control("K19_Translation1Overwrite"))
                Assert.True(closer.Closed)
                Assert.Equal(AddinName, closer.Caption)
                If closer.Message IsNot Nothing Then Assert.Equal(ERROR_NO_TEXT, closer.Message)
            End Using
            Assert.Equal(Body, doc.Content.Text)
        End Sub)
    End Sub

End Class
