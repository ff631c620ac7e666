' Translates interface text through per-language tables keyed by trimmed English strings, loaded
' from '¬'-separated text and kept in step with a web localisation service. TranslationManager
' owns the tables and exposes a shared instance through LanguageManager. Translate normalises a
' string, records it as active, looks it up (creating an untranslated entry on a miss) and
' restores its padding. Every local change passes through WebTranslationSync.MarkUpdated;
' PushUpdates later sends those keys and clears the list. PullLatest writes service values back
' through the shared instance, so LanguageManager must be set before any sync call, and Initialize
' must run before Translate.
Namespace LanguageManagement

    Friend Class DebugFlags

        ''' <summary>
        ''' Returns False, so the debug-only blocks in Initialize don't run.
        ''' </summary>
        Public Shared Function IsEnabled() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Initialize resets the current language to this value.
        ''' </summary>
        Public Shared Function DefaultLanguage() As Stage


            Return Stage.English

        End Function

    End Class


    Friend Class TranslationManager


        ''' <summary>
        ''' Created by Initialize; Translate, GetEntry and the setters call it, so they fail until
        ''' Initialize has run.
        ''' </summary>
        Private translationServicePrivate As WebTranslationSync

        Private Shared languageManagerPrivate As TranslationManager
        Private currentLanguagePrivate As Stage = Stage.English

        ''' <summary>
        ''' One table per language, keyed by trimmed English text with {newline} standing in for
        ''' inner line breaks.
        ''' </summary>
        Private stringsByLanguage As New Dictionary(Of Stage, Dictionary(Of String, TranslationEntry))

        Public Shared Property LanguageManager As TranslationManager
            Get
                Return languageManagerPrivate
            End Get
            Set(value As TranslationManager)
                ' Rejecting Nothing keeps WebTranslationSync's callbacks through this property
                ' from reaching a null instance.
                If value Is Nothing Then
                    Throw New Exception("Item must not be null!")
                End If
                languageManagerPrivate = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces all tables with those parsed from translationTexts, plus empty tables for
        ''' Random and English. The caller's dictionary gains these two keys, and Dictionary.Add
        ''' throws if it already holds either one.
        ''' </summary>
        Public Sub Initialize(translationTexts As Dictionary(Of Stage, String), applicationGuid As Guid)


            currentLanguagePrivate = DebugFlags.DefaultLanguage

            translationServicePrivate = New WebTranslationSync(applicationGuid)

            ' Gives SetTranslation and ToggleDeleted a user name to record.
            If My.User.Name = "" Then
                My.User.InitializeWithWindowsUser()
            End If



            stringsByLanguage.Clear()

            ' Empty text yields no parsed rows; these rows are created lazily by GetEntry, which
            ' fills in scrambled English text for Random.
            translationTexts.Add(Stage.Random, "")

            translationTexts.Add(Stage.English, "")

            For Each lang In translationTexts.Keys

                Dim entries = ParseTranslations(translationTexts(lang), lang)

                stringsByLanguage.Add(lang, entries)
            Next

            If DebugFlags.IsEnabled Then

                Try
                    ' Any failure from the prompt or the pull is swallowed, leaving the parsed
                    ' tables as they are.
                    If MsgBox("Update translations from web service ?", MsgBoxStyle.OkCancel, "Language Manager") = MsgBoxResult.Ok Then

                        TranslationService.PullLatest((currentLanguagePrivate))
                    End If
                Catch

                End Try
            End If

            If DebugFlags.IsEnabled Then
                Dim path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "InitialTranslations.txt")

                If IO.File.Exists(path) Then

                    Dim reader = New IO.StreamReader(path)

                    Do Until reader.EndOfStream

                        Dim line = reader.ReadLine.Trim

                        ' Translating each line creates a missing entry and marks it updated, so
                        ' the next PushUpdates sends it.
                        Translate(line)

                    Loop
                    reader.Dispose()

                    MsgBox("Initial translations pulled from InitialTranslations.txt")

                End If
            End If

        End Sub

        ''' <summary>
        ''' Splits on LF, and the trims below drop a trailing CR. Lines without '¬' are skipped, and
        ''' text after a second '¬' is ignored. An empty key is skipped, an empty translation falls
        ''' back to the key, and the first row for a key wins. For example, "Queue ¬ File" gives key
        ''' Queue, translation File and translator CSV.
        ''' </summary>
        Private Shared Function ParseTranslations(translationText As String, language As Stage) As Dictionary(Of String, TranslationEntry)
            Dim entries As New Dictionary(Of String, TranslationEntry)
            For Each line In translationText.Split(Chr(10))
                If line.Contains("¬") Then
                    Dim str = line.Split("¬"c)

                    Dim text As String = str(0).Trim
                    Dim translation As String = str(1).Trim

                    If text.Length = 0 Then Continue For

                    If translation.Length = 0 Then
                        translation = text
                    End If

                    If Not entries.ContainsKey(text) Then
                        entries.Add(text, New TranslationEntry(text, translation, "CSV", False, language))
                    End If
                End If
            Next
            Return entries
        End Function
        Public Sub SetTranslation(english As String, translation As String)
            SetTranslationBy(english, translation, My.User.Name)
        End Sub

        ''' <summary>
        ''' Writes into CurrentLanguage's table and keeps an existing entry's deleted flag. A blank
        ''' translation becomes the English text, or its scramble for Random, through the
        ''' TranslationEntry constructor.
        ''' </summary>
        Public Sub SetTranslationBy(english As String, translation As String, updatedBy As String)


            english = english.Trim
            translation = translation.Trim

            TranslationService.MarkUpdated(english)

            If stringsByLanguage(CurrentLanguage).ContainsKey(english) Then

                stringsByLanguage(CurrentLanguage)(english) = New TranslationEntry(english, translation, updatedBy, stringsByLanguage(CurrentLanguage)(english)._isDeleted, currentLanguagePrivate)

            Else
                stringsByLanguage(CurrentLanguage).Add(english, New TranslationEntry(english, translation, updatedBy, False, currentLanguagePrivate))
            End If

        End Sub

        ''' <summary>
        ''' GetEntry first creates the entry if it is missing; the flipped entry keeps its
        ''' translation and records the current user.
        ''' </summary>
        Public Sub ToggleDeleted(english As String)
            english = english.Trim

            TranslationService.MarkUpdated(english)

            Dim translationItem = GetEntry(english)

            stringsByLanguage(CurrentLanguage)(english) = New TranslationEntry(english, translationItem._translation, My.User.Name, Not translationItem._isDeleted, currentLanguagePrivate)

        End Sub

        ''' <summary>
        ''' The lookup key has spaces and CR/LF characters trimmed from both ends, with inner CRLF
        ''' turned into {newline}. Deleted entries return the input unchanged. For example, "  Run "
        ''' with the table entry Run → Lancer returns "  Lancer ".
        ''' </summary>
        Public Function Translate(originalString As String) As String


            Dim trimmedString = originalString.Trim(" "c).
                      Trim(vbCrLf.ToCharArray()).
                      Replace(vbCrLf, "{newline}")

            TranslationService.MarkActive(trimmedString)

            Dim translationItem = GetEntry(trimmedString)

            If translationItem._isDeleted Then
                Return originalString
            End If

            Dim translation = translationItem._translation

            If translation Is Nothing Then
                translation = originalString
            End If

            Return RestorePadding(originalString, translation)

        End Function

        ''' <summary>
        ''' A miss adds a placeholder tagged &lt;&lt;NOT TRANSLATED&gt;&gt; and marks the key
        ''' updated; the constructor fills its translation with the key, scrambled for Random. So
        ''' every lookup of new text grows both the table and the push list.
        ''' </summary>
        Public Function GetEntry(key As String) As TranslationEntry

            If stringsByLanguage(CurrentLanguage).ContainsKey(key) = False Then

                stringsByLanguage(CurrentLanguage).Add(key, New TranslationEntry(key, "", "<<NOT TRANSLATED>>", False, currentLanguagePrivate))
                TranslationService.MarkUpdated(key)
            End If

            Return stringsByLanguage(CurrentLanguage)(key)
        End Function

        ''' <summary>
        ''' Re-adds as many leading and trailing spaces as the original had, then turns {newline}
        ''' back into CRLF; CR/LF trimmed from the ends of the original is not restored.
        ''' </summary>
        Private Shared Function RestorePadding(original As String, translation As String) As String
            Dim fullLength As Integer = original.Length
            Dim trimmedStartLength As Integer = original.TrimStart(CChar(" ")).Length
            Dim trimmedEndLength As Integer = original.TrimEnd(CChar(" ")).Length
            Dim str = translation

            For index = 1 To fullLength - trimmedStartLength
                str = " " & str
            Next

            For index = 1 To fullLength - trimmedEndLength
                str = str & " "
            Next

            str = str.Replace("{newline}", vbCrLf)

            Return str
        End Function

        Public ReadOnly Property TranslationService As WebTranslationSync

            Get

                Return translationServicePrivate
            End Get
        End Property


        ''' <summary>
        ''' A live key view of the current language's table, not a copy.
        ''' </summary>
        Public ReadOnly Property AllStrings As ICollection(Of String)
            Get
                Return stringsByLanguage(CurrentLanguage).Keys
            End Get
        End Property

        Public Property CurrentLanguage As Stage
            Get
                Return currentLanguagePrivate
            End Get
            Set(value As Stage)
                currentLanguagePrivate = value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' An immutable row; every change replaces the old instance with a new one.
    ''' </summary>
    Friend Class TranslationEntry

        Public ReadOnly _translation As String
        Public ReadOnly _translatedBy As String
        Public ReadOnly _isDeleted As Boolean

        Public Sub New(englishIn As String, translationIn As String, translatorIn As String, deletedIn As Boolean, languageIn As Stage)

            ' Blank or whitespace-only translations fall back to the English text, or to its
            ' scramble for Random; a Nothing translation makes Trim throw.
            If translationIn.Trim.Length = 0 Then

                translationIn = englishIn

                If languageIn = Stage.Random Then

                    translationIn = Scramble(englishIn)

                End If
            End If

            _translation = translationIn
            _translatedBy = translatorIn
            _isDeleted = deletedIn

        End Sub

        ''' <summary>
        ''' Swaps b and v through the f123f marker, turns c into sh, and rotates the vowels a→e,
        ''' e→i, i→o, o→u, u→a through q123q, in both cases; the markers stop a swapped letter from
        ''' being swapped back. The rotation turns {newline} into {niwloni}, so the last Replace
        ''' repairs it. For example, Cab becomes SHev.
        ''' </summary>
        Private Shared Function Scramble(text As String) As String

            Return text?.Replace("b", "f123f").
                          Replace("v", "b").
                          Replace("f123f", "v").
                          Replace("B", "f123f").
                          Replace("V", "B").
                          Replace("f123f", "V").
                          Replace("c", "sh").
                          Replace("C", "SH").
                          Replace("u", "q123q").
                          Replace("o", "u").
                          Replace("i", "o").
                          Replace("e", "i").
                          Replace("a", "e").
                          Replace("q123q", "a").
                          Replace("U", "q123q").
                          Replace("O", "U").
                          Replace("I", "O").
                          Replace("E", "I").
                          Replace("A", "E").
                          Replace("q123q", "A").
                          Replace("{niwloni}", "{newline}")

        End Function

    End Class


    ''' <summary>
    ''' Keeps two key lists for the shared TranslationManager: keys changed locally through
    ''' MarkUpdated, which PushUpdates sends, and keys seen by Translate through MarkActive. Each
    ''' service call opens a client, closes it on success, and aborts it and rethrows on failure.
    ''' </summary>
    Friend Class WebTranslationSync

        Private applicationGuid As Guid = Nothing


        Public Sub New(appGuidIn As Guid)
            applicationGuid = appGuidIn
        End Sub

        Private splitMapPrivate As New List(Of String)
        Private updatedTranslationsPrivate As New List(Of String)


        Private usingLatestFromWebPrivate As Boolean = False
        Public ReadOnly Property UsingLatestFromWeb As Boolean
            Get
                Return usingLatestFromWebPrivate
            End Get
        End Property

        ''' <summary>
        ''' Both list properties return the live list, not a copy.
        ''' </summary>
        Public ReadOnly Property UpdatedStrings As ICollection(Of String)
            Get
                Return updatedTranslationsPrivate
            End Get
        End Property

        Public ReadOnly Property ActiveStrings As ICollection(Of String)
            Get
                Return splitMapPrivate
            End Get
        End Property

        ''' <summary>
        ''' Fetches the service values for the given language and applies each through the shared
        ''' manager into its CurrentLanguage table, whatever language was passed. SetTranslationBy
        ''' and ToggleDeleted mark every key updated, so the list is restored afterwards from the
        ''' copy taken here, which keeps pulled values out of the next push.
        ''' </summary>
        Public Sub PullLatest(language As Stage)
            Dim newLanguageString = LanguageName(language)

            Dim previousTranslations = New List(Of String)(updatedTranslationsPrivate)

            Dim localisationService As New LocalisationServiceClients.LocalisationServiceClient()

            Try
            Dim latestTranslations = localisationService.GetTranslations(applicationGuid, newLanguageString)

            For Each latestTranslaion In latestTranslations

                Dim English = latestTranslaion.ItemKey.Trim
                Dim translation = latestTranslaion.Value?.Trim
                Dim updatedBy = latestTranslaion.UpdatedBy
                Dim deleted = latestTranslaion.Deleted

                ' A missing value falls back to the key.
                If translation Is Nothing Then
                    translation = English
                End If

                TranslationManager.LanguageManager.SetTranslationBy(English, translation, updatedBy)

                ' Deleted flags are synced by toggling, and the toggle records the current user
                ' rather than the service's UpdatedBy.
                If TranslationManager.LanguageManager.GetEntry(English)._isDeleted <> deleted Then

                    TranslationManager.LanguageManager.ToggleDeleted(English)

                End If

            Next

            localisationService.Close()
            Catch
                localisationService.Abort()
                Throw
            End Try

            updatedTranslationsPrivate = previousTranslations

            usingLatestFromWebPrivate = True

        End Sub

        ''' <summary>
        ''' Sends in two phases. First go keys that exist locally but are absent from the service
        ''' and not in the update list, valued through Translate. Then every updated key goes with
        ''' its raw stored translation and the current user. The update list is cleared only after
        ''' both phases succeed.
        ''' </summary>
        Public Sub PushUpdates(language As Stage)
            Dim newLanguageString = LanguageName(language)

            Dim localisationService As New LocalisationServiceClients.LocalisationServiceClient()

            Try
            Dim webTranslations = localisationService.GetTranslations(applicationGuid, newLanguageString)

            ' Copied because Remove below changes the list, and AllStrings is a live view.
            Dim itemsToDelete = New List(Of String)(TranslationManager.LanguageManager.AllStrings)

            For Each item In webTranslations
                If itemsToDelete.Contains(item.ItemKey.Trim) Then
                    itemsToDelete.Remove(item.ItemKey.Trim)
                End If
            Next


            Dim newWebTranslations As New List(Of Localisation.LocalisationService.Translation)

            For Each key In itemsToDelete

                ' Updated keys are skipped here because the second phase sends them.
                If updatedTranslationsPrivate.Contains(key.Trim) = False Then

                    ' Keys are trimmed when stored, so an untrimmed key stops the push with an
                    ' exception.
                    If key <> key.Trim Then
                        Throw New Exception("Hang on this is meant to be trimmed!")
                    End If

                    Dim v = TranslationManager.LanguageManager.GetEntry(key)

                    Dim nnnn As New Localisation.LocalisationService.Translation
                    nnnn.ItemKey = key

                    ' Translate restores the stored value's padding and line breaks, and for a
                    ' deleted entry it returns the key itself.
                    nnnn.Value = TranslationManager.LanguageManager.Translate(key)
                    nnnn.UpdatedBy = v._translatedBy
                    nnnn.Deleted = v._isDeleted
                    newWebTranslations.Add(nnnn)

                    ' A batch goes out once it exceeds 100 items, so each call carries 101; the
                    ' remainder, possibly empty, is sent after the loop.
                    If newWebTranslations.Count > 100 Then
                        localisationService.SetTranslations(applicationGuid, newLanguageString, newWebTranslations.ToArray)
                        newWebTranslations.Clear()
                    End If

                End If


            Next

            localisationService.SetTranslations(applicationGuid, newLanguageString, newWebTranslations.ToArray)
            newWebTranslations.Clear()


            For Each completeKey In updatedTranslationsPrivate


                Dim t = New Localisation.LocalisationService.Translation

                Dim nnnn = TranslationManager.LanguageManager.GetEntry(completeKey)
                t.ItemKey = completeKey

                ' Unlike the first phase, the raw value is sent, keeping its {newline}
                ' placeholders.
                t.Value = nnnn._translation

                t.UpdatedBy = My.User.Name
                t.Deleted = nnnn._isDeleted

                newWebTranslations.Add(t)

                If newWebTranslations.Count > 100 Then

                    localisationService.SetTranslations(applicationGuid, newLanguageString, newWebTranslations.ToArray)

                    newWebTranslations.Clear()
                End If

            Next
            localisationService.SetTranslations(applicationGuid, newLanguageString, newWebTranslations.ToArray)
            localisationService.Close()
            Catch
                localisationService.Abort()
                Throw
            End Try


            updatedTranslationsPrivate.Clear()

        End Sub

        ''' <summary>
        ''' Builds the text for one key in the current language. Each record gives an "On: … By: …"
        ''' line, a translation line (prefixed with [DELETED] when deleted) and a blank line.
        ''' Records are prepended, so they appear in the reverse of the service's order; the result
        ''' is a String typed as Object.
        ''' </summary>
        Public Function GetHistory(key As String) As Object


            Dim newLanguageString = LanguageName(TranslationManager.LanguageManager.CurrentLanguage)


            Dim localisationService As New LocalisationServiceClients.LocalisationServiceClient()

            Dim UpdateHistory = ""

            Try
            Dim history = localisationService.GetTranslationHistory(applicationGuid, newLanguageString, New String() {key})

            For Each oldHistory In history

                Dim historyString = ""

                historyString &= $"On: {oldHistory.Created.ToString()} By: {oldHistory.UpdatedBy}"

                historyString &= vbCrLf

                If oldHistory.Deleted = False Then

                    historyString &= $"Translation: {oldHistory.Value}"
                Else

                    historyString &= $"[DELETED] Translation: {oldHistory.Value}"

                End If


                historyString &= vbCrLf
                historyString &= vbCrLf

                UpdateHistory = historyString & UpdateHistory
            Next

            localisationService.Close()
            Catch
                localisationService.Abort()
                Throw
            End Try


            Return UpdateHistory

        End Function

        ''' <summary>
        ''' Both Mark methods keep their list free of duplicates with a linear Contains, so keys
        ''' stay in first-seen order.
        ''' </summary>
        Friend Sub MarkUpdated(key As String)
            If updatedTranslationsPrivate.Contains(key) = False Then

                updatedTranslationsPrivate.Add(key)

            End If
        End Sub

        Friend Sub MarkActive(key As String)
            If splitMapPrivate.Contains(key) = False Then
                splitMapPrivate.Add(key)
            End If
        End Sub

        ''' <summary>
        ''' Maps a Stage to the service's language name; any other Stage throws, which stops
        ''' PullLatest, PushUpdates and GetHistory before a client is opened.
        ''' </summary>
        Private Shared Function LanguageName(language As Stage) As String

            Select Case language


                Case Stage.English
                    Return "English"
                Case Stage.Russian
                    Return "Russian"
                Case Stage.Portuguese
                    Return "Portuguese"
                Case Stage.French
                    Return "French"
                Case Stage.Random
                    Return "Random"
                Case Else
                    Throw New Exception("Unknown Language")

            End Select

        End Function
    End Class
End Namespace
