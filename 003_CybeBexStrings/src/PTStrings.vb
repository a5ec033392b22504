' Looks up localized display text by resource key in one chosen language, and holds those keys as
' String constants grouped in nested classes. The constructor fixes the culture once. It sets the
' calling thread's CurrentCulture and CurrentUICulture, records that culture and opens a
' ResourceManager over mBaseName. The developer language is the exception: no manager exists and
' each lookup returns the key itself. The GetValue overloads are the only route to the resources,
' and the other text helpers build on them. LanguageCodes maps language keys to culture codes and
' title keys, and identifies the developer-language code.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Globalization
Imports System.Threading
Imports System.Text.RegularExpressions

''' <summary>
''' An instance is tied to one culture for its whole life. Constructing a second instance with
''' another language resets the constructing thread's cultures again, so those thread settings
''' follow the most recent construction on that thread. Each instance still reads text in the
''' culture it recorded. The nested classes hold only constants or shared members, so they can be
''' used without creating an instance and without the constructor's side effects on the thread.
''' </summary>
Public Class PTStrings
    ''' <summary>
    ''' Resource base name. The constructor pairs it with the assembly of Me.GetType(), the runtime
    ''' type of the instance, so the resources are read from whichever assembly defines that type.
    ''' If no resource set with this name exists there, ResourceManager.GetString throws
    ''' MissingManifestResourceException, and GetValue turns that into its own wrapped message for
    ''' every key. Other code can read the same name through the shared baseName property.
    ''' </summary>
    Private Const mBaseName As String = "CybeBex.Strings.resStrings"
    ''' <summary>
    ''' Nothing exactly when the instance was built for the developer language, and set otherwise.
    ''' The GetValue overloads test it together with IsDevLang to choose between echoing the key and
    ''' querying the resources.
    ''' </summary>
    Private mResMger As ResourceManager
    ''' <summary>
    ''' Culture recorded at construction and passed explicitly to GetString. Later changes to the
    ''' thread's culture, by this class or any other code, therefore do not change what this
    ''' instance returns. GetValueWithParms formats with the thread culture at call time instead, so
    ''' the two can disagree if the thread culture changes after construction.
    ''' </summary>
    Private mCurrentAppCulture As CultureInfo
    ''' <summary>
    ''' Public and writable, but GetValue only takes the developer shortcut when this is True and
    ''' mResMger is Nothing. Setting it to True on a normal instance therefore changes no lookup.
    ''' Setting it to False on a developer-language instance sends the next lookup to a Nothing
    ''' manager, which ends in the wrapped 'unable to find resource' exception.
    ''' </summary>
    Public IsDevLang As Boolean = False

    ''' <summary>
    ''' Marker character that TokenizeResource puts on both sides of a key, so the key can travel
    ''' inside longer text and be swapped for its localized text later by DetokenizeValue.
    ''' </summary>
    Private Const RESOURCE_DELIMITER As Char = ChrW(1)
    Private Shared ReadOnly delimiterAsRegex As String = String.Format("\u{0:X4}", AscW(RESOURCE_DELIMITER))
    ''' <summary>
    ''' Pattern: marker, a captured run of non-marker characters, marker. The capture cannot hold a
    ''' marker, so each match covers exactly one token. With [M] for the marker, '[M]a.b[M] x
    ''' [M]c.d[M]' gives two matches whose groups are 'a.b' and 'c.d', while a lone unpaired marker
    ''' matches nothing and stays in the result. Shared and compiled, so the pattern is built once
    ''' for the type and reused by every DetokenizeValue call on any instance.
    ''' </summary>
    Private Shared ReadOnly resourceRegex As Regex = New Regex(String.Format("{0}([^{1}]*){2}", delimiterAsRegex, delimiterAsRegex, delimiterAsRegex), RegexOptions.Compiled)

    ''' <summary>
    ''' Exposes mBaseName without an instance, so callers can read it without triggering the
    ''' constructor's changes to the thread culture.
    ''' </summary>
    Public Shared ReadOnly Property baseName() As String
        Get
            Return mBaseName
        End Get
    End Property

    ''' <summary>
    ''' The language text is first checked against the developer code, and anything else goes to
    ''' CultureInfo. When CultureInfo throws, for example on Nothing or on a name it cannot resolve,
    ''' the catch falls back to the invariant culture. The instance still counts as a normal
    ''' language and still gets a ResourceManager, so it reads the neutral resources instead of
    ''' echoing keys. Examples: 'zz-ZZ' in any letter case gives the developer mode, and 'fr-FR'
    ''' gives French formatting and lookups. The culture chosen here cannot be changed afterwards,
    ''' since no member reassigns it.
    ''' </summary>
    Public Sub New(ByVal sLanguage As String)
        ' Checked before any CultureInfo is built, so the developer code never reaches
        ' CultureInfo. Nothing fails this test and continues to the Try below, where
        ' CultureInfo(Nothing) throws and the invariant fallback applies.
        If LanguageCodes.IsDeveloperLanguage(sLanguage) Then
            IsDevLang = True
            ' The developer language formats with the invariant culture (empty name, user
            ' overrides off). Numbers and dates on this thread therefore follow no particular
            ' locale while keys are shown as text.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("", False)
        Else
            Try
                ' A name that succeeds, such as 'de-DE', becomes the thread's formatting culture
                ' and, a few lines down, its UI culture and this instance's lookup culture.
                Thread.CurrentThread.CurrentCulture = New CultureInfo(sLanguage)
            Catch ex As Exception
                ' Every failure lands here and the exception is dropped. A bad language setting
                ' therefore shows up only as invariant formatting and neutral resource text, never
                ' as an error raised to the caller.
                Thread.CurrentThread.CurrentCulture = New CultureInfo("", False)
            End Try
        End If
        ' The UI culture is copied from the formatting culture so both agree. This changes the
        ' whole calling thread, not just this object, and stays in effect after the constructor
        ' returns. Any GetString call on this thread that passes no culture now resolves in this
        ' language, because ResourceManager defaults to CurrentUICulture.
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
        ' Captured after the assignments above, so it is exactly the culture just chosen,
        ' whichever branch ran.
        mCurrentAppCulture = Thread.CurrentThread.CurrentCulture
        ' Only the developer path leaves the manager unset; the invariant fallback still gets one.
        ' After construction, mResMger Is Nothing and IsDevLang are therefore both True or both
        ' False.
        If IsDevLang Then
            ' With no manager, only the developer shortcut at the top of each GetValue overload
            ' keeps lookups from dereferencing Nothing.
            mResMger = Nothing
        Else
            ' When a key has no entry for the requested specific culture, the ResourceManager
            ' walks the usual fallback chain, for example from 'fr-FR' to 'fr' to the neutral
            ' resources. Only when no step has an entry does GetString return Nothing.
            mResMger = New ResourceManager(mBaseName, Me.GetType().Assembly)
        End If
    End Sub

    ''' <summary>
    ''' Wraps a key in the marker so it can be embedded in a longer string now and resolved to the
    ''' current language later by DetokenizeValue on any instance. For example,
    ''' TokenizeResource(Captions.buttonOK) gives the marker, 'button.ok', and the marker again. A
    ''' key that itself contains the marker does not round-trip, because the regex ends the capture
    ''' at the first inner marker.
    ''' </summary>
    Public Shared Function TokenizeResource(ByVal resource As String) As String
        Return String.Format("{0}{1}{2}", RESOURCE_DELIMITER, resource, RESOURCE_DELIMITER)
    End Function

    ''' <summary>
    ''' Replaces every token in value with GetValue of its key and leaves all other text as it is.
    ''' For example, 'Press ' &amp; TokenizeResource(Captions.buttonOK) becomes 'Press ' followed by
    ''' the text for 'button.ok', or 'Press button.ok' in the developer language. Each token goes
    ''' through the lenient GetValue(name), so an absent key does not raise here, while a failure
    ''' inside the manager still surfaces as the wrapped exception. Tokens are found in one pass, so
    ''' text returned by GetValue is not itself scanned for tokens. A value of Nothing makes
    ''' Regex.Replace throw ArgumentNullException.
    ''' </summary>
    Public Function DetokenizeValue(ByVal value As String) As String
        ' The evaluator runs once per match, left to right. Group 1 is the key between the
        ' markers, without the markers themselves, and the whole match including both markers is
        ' what gets replaced.
        Return resourceRegex.Replace(value, New MatchEvaluator(Function(match As Match) As String
                                                                   Return GetValue(match.Groups(1).Value)
                                                               End Function))
    End Function

    ''' <summary>
    ''' Lenient lookup: GetString returns Nothing for a key with no entry, and this overload passes
    ''' that Nothing on. Callers that concatenate the result get nothing for it, while callers that
    ''' call methods on it must test for Nothing first. Most helpers here use this overload, so the
    ''' Nothing case reaches DetokenizeValue, BuildList, the month helpers and the About helpers;
    ''' BuildList and the About helpers concatenate it as nothing.
    ''' </summary>
    Public Function GetValue(ByVal name As String) As String
        ' Passes False, so this overload never raises just because a key has no entry. It raises
        ' only when the lookup itself fails, and then with the wrapped message.
        Return GetValue(name, False)
    End Function

    ''' <summary>
    ''' With throwExceptionIfMissing True, both Nothing and an empty text count as missing. The
    ''' 'nothing' and 'empty' exceptions thrown for them are caught at once by the Catch below, so
    ''' the caller only ever sees the wrapped message naming the key. With False, Nothing and empty
    ''' text are returned unchanged.
    ''' </summary>
    Public Function GetValue(ByVal name As String, ByVal throwExceptionIfMissing As Boolean) As String
        Try
            ' Developer shortcut: the key itself is the display text, so 'button.ok' appears
            ' literally on screen and each on-screen string shows which key produced it. The And
            ' here evaluates both sides, which is harmless because both are plain field reads.
            If mResMger Is Nothing And IsDevLang Then Return name
            ' Uses the culture recorded at construction rather than the thread's current culture,
            ' which other code may have changed since.
            Dim sValue As String = mResMger.GetString(name, mCurrentAppCulture)
            ' Only the True path rejects empty text. GetValue(name) always passes False and
            ' accepts it, and so do DetokenizeValue, BuildList and the month and About helpers
            ' that call it.
            If throwExceptionIfMissing Then
                ' Nothing here means GetString found no entry in this culture or in any fallback;
                ' empty means an entry exists but holds no text.
                If sValue Is Nothing Then Throw New Exception("nothing")
                If sValue = "" Then Throw New Exception("empty")
            End If
            ' Reached with a non-empty text when checking is on, or with whatever GetString
            ' returned, Nothing included, when it is off.
            Return sValue
        Catch ex As Exception
            ' Every failure is replaced by one message quoting the key, whether it came from
            ' GetString, a Nothing manager or the two checks above. The caught exception is not
            ' attached as an inner exception, so its type and detail are not available to callers.
            ' A caller cannot tell a bad key from a broken resource set by this exception.
            Throw New Exception("unable to find resource for control: '" & name & "'")
        End Try
    End Function

    ''' <summary>
    ''' Never raises for a lookup problem: an exception, Nothing or an empty text all give
    ''' defaultValue. GetValueWithDefault('no.such.key', 'OK') therefore returns 'OK' when that key
    ''' has no entry. In the developer language a key such as 'button.ok' comes back as itself,
    ''' which is neither Nothing nor empty, so defaultValue is not used there.
    ''' </summary>
    Public Function GetValueWithDefault(ByVal name As String, ByVal defaultValue As String) As String
        Dim sValue As String
        Try
            ' Goes through the lenient overload, so an absent key arrives here as Nothing rather
            ' than as an exception. The next line maps Nothing and empty text alike to
            ' defaultValue.
            sValue = GetValue(name)
            If String.IsNullOrEmpty(sValue) Then sValue = defaultValue
        Catch ex As Exception
            ' Catches the wrapped exception from GetValue as well as anything else, so no error
            ' escapes this method.
            Return defaultValue
        End Try
        ' Only reached when the lookup gave non-empty text or the substitution above applied.
        Return sValue
    End Function

    ''' <summary>
    ''' Looks up in an explicitly given language instead of the instance's own culture, and the
    ''' order of checks matters. A developer-language instance returns the key whatever sLanguage
    ''' is. Otherwise, a developer code in sLanguage falls back to this instance's own culture, and
    ''' any other code becomes a new CultureInfo. The compiler picks this overload over
    ''' GetValue(name, Boolean) purely by the String type of the second argument.
    ''' </summary>
    Public Function GetValue(ByVal name As String, ByVal sLanguage As String) As String
        Try
            ' Checked first, so a developer-language instance answers with the key even when given
            ' a valid, different sLanguage, and never builds a CultureInfo.
            If mResMger Is Nothing And IsDevLang Then Return name
            ' The fallback goes through the single-argument overload. For the developer code, a
            ' missing key therefore yields Nothing rather than an exception, just as on the
            ' lenient path.
            If LanguageCodes.IsDeveloperLanguage(sLanguage) Then Return GetValue(name)
            ' A fresh CultureInfo is built on each call, and a code CultureInfo cannot resolve
            ' throws and ends in the Catch below. Unlike GetValue(name, True), a key with no entry
            ' returns Nothing here instead of raising.
            Return mResMger.GetString(name, New CultureInfo(sLanguage))
        Catch ex As Exception
            ' Same wrapping as the Boolean overload, so a bad language code and a failing lookup
            ' look identical to the caller.
            Throw New Exception("unable to find resource for control: '" & name & "'")
        End Try
    End Function

    ''' <summary>
    ''' Fetches the text for name and fills its composite-format placeholders from parms: a stored
    ''' text '{0} of {1}' with parms 3 and 5 gives '3 of 5'. String.Format is called without a
    ''' format provider, so numbers and dates in parms are formatted with the thread's current
    ''' culture at call time. The constructor set that culture, but other code may have changed it
    ''' since.
    ''' </summary>
    Public Function GetValueWithParms(ByVal name As String, ByVal ParamArray parms() As Object) As String
        ' The lookup sits outside the Try, so a lookup failure keeps its 'unable to find resource'
        ' message; only formatting errors get the message below.
        Dim sValue As String = GetValue(name)
        Try
            ' A key with no entry gives Nothing, and String.Format with a Nothing format throws
            ' ArgumentNullException. A placeholder beyond the arguments, such as '{2}' with two
            ' parms, throws FormatException. Both reach the Catch. In the developer language the
            ' key text is the format, so a key without braces comes back unchanged and parms are
            ' ignored.
            sValue = String.Format(sValue, parms)
            Return sValue
        Catch ex As Exception
            ' Any formatting error is replaced by this message naming the key; as in GetValue, the
            ' original exception is not attached.
            Throw New Exception("Problem with formatting string: '" & name & "'")
        End Try
    End Function

    ''' <summary>
    ''' Maps a month number from 1 to 12 to its short-name key and returns the looked-up text; for
    ''' example, 3 gives the text for 'month.mar'. Any other number, including 0, 13 and negatives,
    ''' returns an empty string without reading the resources. A key with no entry gives Nothing
    ''' through the lenient lookup.
    ''' </summary>
    Public Function GetMonthAbrevName(ByVal month As Integer) As String
        ' Each month has its own Case rather than an index into a list, so each month's key can be
        ' swapped on its own.
        Select Case month
            Case 1
                Return GetValue(Captions.monthJan)
            Case 2
                Return GetValue(Captions.monthFeb)
            Case 3
                Return GetValue(Captions.monthMar)
            Case 4
                Return GetValue(Captions.monthApr)
            Case 5
                Return GetValue(Captions.monthMay)
            Case 6
                Return GetValue(Captions.monthJun)
            Case 7
                Return GetValue(Captions.monthJul)
            Case 8
                Return GetValue(Captions.monthAug)
            Case 9
                Return GetValue(Captions.monthSep)
            Case 10
                Return GetValue(Captions.monthOct)
            Case 11
                Return GetValue(Captions.monthNov)
            Case 12
                Return GetValue(Captions.monthDec)
            Case Else
                ' Out-of-range numbers return here without a lookup, so a caller cannot tell an
                ' invalid month from a month whose text is empty.
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Same mapping for full month names. Case 5 reuses Captions.monthMay, the key
    ''' GetMonthAbrevName also uses, so May's full and short names come from one resource entry and
    ''' are always identical. The other eleven months read separate full-name keys.
    ''' </summary>
    Public Function GetMonthName(ByVal month As Integer) As String
        Select Case month
            Case 1
                Return GetValue(Captions.monthJanuary)
            Case 2
                Return GetValue(Captions.monthFebruary)
            Case 3
                Return GetValue(Captions.monthMarch)
            Case 4
                Return GetValue(Captions.monthApril)
            Case 5
                Return GetValue(Captions.monthMay)
            Case 6
                Return GetValue(Captions.monthJune)
            Case 7
                Return GetValue(Captions.monthJuly)
            Case 8
                Return GetValue(Captions.monthAugust)
            Case 9
                Return GetValue(Captions.monthSeptember)
            Case 10
                Return GetValue(Captions.monthOctober)
            Case 11
                Return GetValue(Captions.monthNovember)
            Case 12
                Return GetValue(Captions.monthDecember)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Joins the items' string forms with the localized separator from Other.formatListSeparator,
    ''' placed only between items. With a separator text of ', ', the list {'a', 3, 'b'} gives 'a,
    ''' 3, b'; a single item gives just that item, and an empty list gives an empty string. The list
    ''' is read but never modified or reassigned, even though it is passed ByRef.
    ''' </summary>
    Public Function BuildList(ByRef list As ArrayList) As String
        Dim sRet As String = ""
        ' For an empty list Count - 1 is -1 and the loop body never runs, leaving the starting
        ' string.
        For ix As Integer = 0 To list.Count - 1
            ' The separator is looked up again for every gap, through the lenient GetValue. If its
            ' key has no entry the lookup gives Nothing, which & appends as nothing, so the items
            ' run together, e.g. 'a3b'. In the developer language the separator shown is the key
            ' text itself.
            If ix > 0 Then sRet &= GetValue(Other.formatListSeparator)
            ' A Nothing element fails the String test and then throws NullReferenceException on
            ' ToString. Other objects use their own ToString, which for numbers and dates follows
            ' the thread's current culture.
            If TypeOf list(ix) Is String Then
                sRet &= CStr(list(ix))
            Else
                sRet &= list(ix).ToString()
            End If
        Next
        Return sRet
    End Function

    ''' <summary>
    ''' Menu text: the 'title.about' text, a space, the application name and three dots. With an
    ''' about text of 'About' and the name 'Viewer', this returns 'About Viewer...'; in the
    ''' developer language it returns 'title.about Viewer...'.
    ''' </summary>
    Public Function AboutMenu(ByVal applicationName As String) As String
        Return GetValue(Captions.titleAbout) & " " & applicationName & "..."
    End Function

    ''' <summary>
    ''' Same text without the trailing dots. If 'title.about' has no entry, the lenient lookup gives
    ''' Nothing and &amp; treats it as empty, so the result is ' Viewer' with a leading space.
    ''' </summary>
    Public Function AboutTitle(ByVal applicationName As String) As String
        Return GetValue(Captions.titleAbout) & " " & applicationName
    End Function

    ''' <summary>
    ''' Shared table of supported languages, one row each, with three columns: the language key (0),
    ''' the culture code (1) and the resource key of the language's display name (2). Every member
    ''' is Shared, so nothing here needs a PTStrings instance. PTStrings itself uses
    ''' IsDeveloperLanguage in its constructor and in GetValue(name, sLanguage).
    ''' </summary>
    Public Class LanguageCodes
        ''' <summary>
        ''' Public and not ReadOnly, so other code can replace or edit the array. LanguageKeys,
        ''' LanguageCode and TitleResource read it on every call and would follow such a change, but
        ''' DevLangCode is computed once in the shared constructor and would not.
        ''' </summary>
        Public Shared mLangCodes As String(,)

        ''' <summary>
        ''' Runs once, before the first access to any shared member. The table has to be filled
        ''' before DevLangCode is computed, because LanguageCode searches it. In the reverse order
        ''' the search would read a Nothing array and throw, leaving the whole class unusable
        ''' through a TypeInitializationException.
        ''' </summary>
        Shared Sub New()
            ' 19 rows, so GetUpperBound(0) is 18, and row order is the order LanguageKeys returns.
            ' Each column-2 value equals a title constant in Captions, for example 'title.french'
            ' and Captions.titleFrench, so a TitleResource result can be passed straight to
            ' GetValue. Lookups stop at the first matching key, so a second row with an existing
            ' key would never be found by key.
            mLangCodes = New String(,) _
            {{"english", "en-US", "title.english"} _
                , {"chinese", "zh-CN", "title.chinese"} _
                , {"japanese", "ja-JP", "title.japanese"} _
                , {"german", "de-DE", "title.german"} _
                , {"french", "fr-FR", "title.french"} _
                , {"spanish", "es-ES", "title.spanish"} _
                , {"hebrew", "he-IL", "title.hebrew"} _
                , {"korean", "ko-KR", "title.korean"} _
                , {"russian", "ru-RU", "title.russian"} _
                , {"arabic", "ar-AE", "title.arabic"} _
                , {"vietnamese", "vi-VN", "title.vietnamese"} _
                , {"turkish", "tr-TR", "title.turkish"} _
                , {"italian", "it-IT", "title.italian"} _
                , {"portuguese", "pt-PT", "title.portuguese"} _
                , {"swedish", "sv-SE", "title.swedish"} _
                , {"hindi", "hi-IN", "title.hindi"} _
                , {"devlang", "zz-ZZ", "title.devlang"} _
                , {"numericlang", "nn-NO", "title.numericlang"} _
                , {"hungary", "hu-HU", "title.hungary"} _
            }

            ' 'zz-ZZ' is lowered once to 'zz-zz', and IsDeveloperLanguage lowers its argument too,
            ' which makes the test case-insensitive. The stored value is a culture code, not the
            ' key, so IsDeveloperLanguage('devlang') is False. The type initializer runs before
            ' IsDeveloperLanguage first executes, so the PTStrings constructor always compares
            ' against the finished value.
            DevLangCode = LanguageCode("devlang").ToLower()
        End Sub

        ''' <summary>
        ''' Compares culture codes, not language keys. The ?. operator turns a Nothing code into a
        ''' Nothing string, which VB string equality treats like an empty string, so Nothing gives
        ''' False instead of throwing. 'ZZ-ZZ' gives True and 'en-US' gives False.
        ''' </summary>
        Public Shared Function IsDeveloperLanguage(ByVal code As String) As Boolean
            Return code?.ToLower() = DevLangCode
        End Function
        ''' <summary>
        ''' Assigned only inside the shared constructor; ReadOnly rules out any later assignment.
        ''' </summary>
        Public Shared ReadOnly DevLangCode As String

        ''' <summary>
        ''' Builds a fresh array of column 0 on every call, so callers may change the array they get
        ''' without touching the table. Element 0 is 'english' and element 18 is 'hungary'.
        ''' </summary>
        Public Shared ReadOnly Property LanguageKeys() As String()
            Get
                ' VB array bounds are inclusive, so declaring with the upper bound 18 gives 19
                ' slots, one per row.
                Dim sAry(mLangCodes.GetUpperBound(0)) As String
                ' Copies only the key column; codes and title keys stay reachable by key through
                ' LanguageCode and TitleResource.
                For ix As Integer = 0 To mLangCodes.GetUpperBound(0)
                    sAry(ix) = mLangCodes(ix, 0)
                Next
                Return sAry
            End Get
        End Property

        ''' <summary>
        ''' Scans column 0 from top to bottom and returns column 1 of the first matching row; for
        ''' example, 'german' gives 'de-DE' and 'devlang' gives 'zz-ZZ'. An unknown key, or Nothing,
        ''' matches no row and returns an empty string.
        ''' </summary>
        Public Shared ReadOnly Property LanguageCode(ByVal LanguageKey As String) As String
            Get
                Dim sRet As String = ""
                ' A linear scan over the rows, repeated on each call with no cache.
                For ix As Integer = 0 To mLangCodes.GetUpperBound(0)
                    If mLangCodes(ix, 0) = LanguageKey Then
                        sRet = mLangCodes(ix, 1)
                        Exit For
                    End If
                Next
                Return sRet
            End Get
        End Property

        ''' <summary>
        ''' Same scan, returning column 2; for example, 'german' gives 'title.german', and an
        ''' unknown key returns an empty string.
        ''' </summary>
        Public Shared ReadOnly Property TitleResource(ByVal LanguageKey As String) As String
            Get
                Dim sRet As String = ""
                For ix As Integer = 0 To mLangCodes.GetUpperBound(0)
                    If mLangCodes(ix, 0) = LanguageKey Then
                        sRet = mLangCodes(ix, 2)
                        Exit For
                    End If
                Next
                Return sRet
            End Get
        End Property

        Public Shared Function GetCodeWithSystemCountry(ByVal code As String, ByVal system As String) As String
            ' A developer-language code maps to the empty culture name, the same invariant culture
            ' the constructor picks for that language. For any other code, the original text is
            ' echoed back unchanged when system is not five characters long (a neutral or
            ' invariant system culture has no country to take). Otherwise the position-based
            ' branch below runs. Neither argument may be Nothing.
            If IsDeveloperLanguage(code) Then
                Return ""
            ElseIf system.Length <> 5 Then
                ' the system culture names no country, so return the code back out.
                Return code
            Else
                ' This branch expects the xx-YY shape: two language letters, a separator at index
                ' 2 and two country letters at index 3. So code needs at least two characters, or
                ' Substring raises ArgumentOutOfRangeException. The
                ' language comparison is case-sensitive, so "FR-FR" against "fr-CA" counts as a
                ' different language and returns code.
                Dim codeLang As String = code.Substring(0, 2)
                ' With a five-character system such as 'en-GB', index 0 gives 'en' and index 3
                ' gives 'GB', skipping the separator at index 2.
                Dim systemLang As String = system.Substring(0, 2)
                Dim systemCntry As String = system.Substring(3, 2)
                If codeLang <> systemLang Then
                    ' code for a particular culture, use the specified language
                    Return code
                Else
                    ' Example: code 'en-US' with system 'en-GB' gives 'en-GB', keeping the
                    ' language and taking the system's country, while code 'de-DE' with the same
                    ' system returns 'de-DE' from the branch above. Only the first two characters
                    ' of code survive here, so 'en-US' and 'en-AU' both become 'en-GB'.
                    Return codeLang & "-" & systemCntry
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' Resource keys for captions, column headers, labels, menus, titles, status texts and month
    ''' names; each constant has no As clause and takes String from its literal. The string value,
    ''' not the constant name, is what GetValue looks up, and in the developer language that string
    ''' is exactly what appears on screen. Prefixes such as 'button.', 'col.', 'lbl.' and 'menu.'
    ''' are ordinary parts of the key, and the lookup code gives them no meaning.
    ''' </summary>
    Public Class Captions

        ''' <summary>
        ''' Button captions. Renaming a constant leaves lookups unchanged, but changing its string
        ''' needs a resource entry under the new string, or the lenient GetValue returns Nothing for
        ''' it.
        ''' </summary>
        Public Const buttonAbort = "button.abort"
        Public Const buttonAgree = "button.agree"
        Public Const buttonAlertBuyAt = "button.alert.buy.at"
        Public Const buttonAlertSellAt = "button.alert.sell.at"
        Public Const buttonApply = "button.apply"
        Public Const buttonBrowse = "button.browse"
        Public Const buttonBuy = "button.buy"
        Public Const buttonBuyLimit = "button.buy.limit"
        Public Const buttonBuyStop = "button.buy.stop"
        Public Const buttonCancel = "button.cancel"
        Public Const buttonCloseWindow = "button.close.window"
        Public Const buttonCopy = "button.copy"
        Public Const buttonDisagree = "button.disagree"
        Public Const buttonDismiss = "button.dismiss"
        Public Const buttonOK = "button.ok"
        Public Const buttonOpen = "button.open"
        Public Const buttonReload = "button.reload"
        Public Const buttonReset = "button.reset"
        Public Const buttonResetAll = "button.reset.all"
        Public Const buttonSelectColor = "button.select.color"
        Public Const buttonSelectFont = "button.select.font"
        Public Const buttonSell = "button.sell"
        Public Const buttonSellLimit = "button.sell.limit"
        Public Const buttonSellStop = "button.sell.stop"
        Public Const buttonUpdate = "button.update"
        Public Const buttonChartsStandard = "button.charts.standard"
        Public Const buttonChartsPremium = "button.charts.premium"

        ''' <summary>
        ''' Order-button and action keys ending in '.titlecase'. buttonToday and buttonClear hold
        ''' keys that begin 'today.' and 'action.' rather than 'button.', and the lookup uses those
        ''' strings as they stand.
        ''' </summary>
        Public Const wpfButtonBuy = "wpf.button.buy.titlecase"
        Public Const wpfButtonBuyLimit = "wpf.button.buy.limit.titlecase"
        Public Const wpfButtonBuyStop = "wpf.button.buy.stop.titlecase"
        Public Const wpfButtonSell = "wpf.button.sell.titlecase"
        Public Const wpfButtonSellLimit = "wpf.button.sell.limit.titlecase"
        Public Const wpfButtonSellStop = "wpf.button.sell.stop.titlecase"
        Public Const buttonToday = "today.titlecase"
        Public Const buttonClear = "action.clear.titlecase"
        Public Const actionExecuteTitleCase = "action.execute.titlecase"
        Public Const actionGetLivePricesTitleCase = "action.get.live.prices.titlecase"
        Public Const actionRefreshTitleCase = "action.refresh.titlecase"
        Public Const actionRemoveTitleCase = "action.remove.titlecase"
        Public Const actionOptimizeTitleCase = "action.optimize.titlecase"

        ''' <summary>
        ''' Column header keys, all beginning 'col.'. Several groups below repeat a pattern with a
        ''' changing middle segment, such as 'col.avg.gamma' and 'col.total.gamma', so each variant
        ''' is a separate resource entry with its own text.
        ''' </summary>
        Public Const colCrossRate = "col.cross.rate"
        Public Const colBid = "col.bid"
        Public Const colAsk = "col.ask"
        Public Const colBidSource = "col.bid.source"
        Public Const colAskSource = "col.ask.source"
        Public Const colBidVol = "col.bid.vol"
        Public Const colAskVol = "col.ask.vol"
        Public Const colOpen = "col.open"
        Public Const colHigh = "col.high"
        Public Const colLow = "col.low"
        Public Const colChg = "col.chg"
        Public Const colLast = "col.last"
        Public Const colParty = "col.party"
        Public Const colPrice = "col.price"
        Public Const colTime = "col.time"
        Public Const colPipBaseCurrency = "col.pip.base.currency"
        Public Const colPipDollar = "col.pip.dollar"
        Public Const colRange = "col.range"
        Public Const colPercentChg = "col.percent.chg"
        Public Const colIntLongPercentage = "col.int.long.percentage"
        Public Const colIntLongBaseCurrency = "col.int.long.base.currency"
        Public Const colIntShortPercentage = "col.int.short.percentage"
        Public Const colIntShortBaseCurrency = "col.int.short.base.currency"
        Public Const colStrike = "col.strike"
        Public Const colProbPercentage = "col.prob.percentage"
        Public Const colDelta = "col.delta" ' not a real column because it should always be differentiated
        Public Const colVolatilityPercent = "col.volatility.percent"
        ''' <summary>
        ''' colTheoreticalValue's key ends in '.Value' with a capital V, as lblKB and lblReportsTime
        ''' also carry capitals. ResourceManager matches names case-sensitively unless IgnoreCase is
        ''' set, so the resource entries must use the same letter case.
        ''' </summary>
        Public Const colTheoreticalValue = "col.theoretical.Value"
        Public Const colSkewPercent = "col.skew.percent"
        Public Const colGamma = "col.gamma"
        Public Const colTheta = "col.theta"
        Public Const colVega = "col.vega"
        Public Const colRho = "col.rho"
        Public Const colPsi = "col.psi"
        Public Const colPremium = "col.premium"
        Public Const colProfitLossAbbr = "col.profit.loss.abbr"
        Public Const colIntrinsic = "col.intrinsic"
        Public Const colIncPL = "col.inc.profit.loss"
        Public Const colIncPremium = "col.inc.premium"
        Public Const colHighLowMid = "col.high.low.mid"
        Public Const colSpread = "col.spread"
        Public Const colOrderNumber = "col.order.number"
        Public Const colClientOrderID = "col.client.order.id"
        Public Const colGroupOrderNumber = "col.group.order.number"
        Public Const colAccount = "col.account"
        Public Const colOrderDate = "col.order.date"
        Public Const colCurrency = "col.currency"
        Public Const colBuyOrSell = "col.buy.or.sell"
        Public Const colOrderType = "col.order.type"
        Public Const colPositionType = "col.position.type"
        Public Const colOptionType = "col.option.type"
        Public Const colQuantity = "col.quantity"
        Public Const colFilled = "col.filled"
        Public Const colFilledExchangeRate = "col.filled.exchange.rate"
        Public Const colConversionRate = "col.conversion.rate"
        Public Const colOffset = "col.offset"
        Public Const colOffsetExchangeRate = "col.offset.exchange.rate"
        Public Const colNet = "col.net"
        Public Const colRealisedPL = "col.realised.pl"
        Public Const colUnrealisedPL = "col.unrealised.pl"
        Public Const colUnrealisedSpotPL = "col.unrealised.spot.pl"
        Public Const colExpiry = "col.expiry"
        Public Const colType = "col.type"
        Public Const colProduct = "col.product"
        Public Const colAverageBuy = "col.average.buy"
        Public Const colAverageSell = "col.average.sell"
        Public Const colBuyQuantity = "col.buy.quantity"
        Public Const colSellQuantity = "col.sell.quantity"
        Public Const colNetPandL = "col.net.p.and.l"
        Public Const colMarginDeficit = "col.margin.deficit"
        Public Const colMarginDeficitPercent = "col.margin.deficit.percent"
        Public Const colBalance = "col.balance"
        Public Const colCurrentBalance = "col.current.balance"
        Public Const colNetOptionValue = "col.net.option.value"
        Public Const colNetLiquidity = "col.net.liquidity"
        Public Const colDayPandL = "col.day.p.and.l"
        Public Const colCashExcess = "col.cash.excess"
        Public Const colInitialMargin = "col.initial.margin"
        Public Const colRequiredMargin = "col.required.margin"
        Public Const colWidthdraws = "col.widthdraws"
        Public Const colDeposits = "col.deposits"
        Public Const colCreditLine = "col.credit.line"
        Public Const colFile = "col.file"
        Public Const colVersion = "col.version"
        Public Const colFullPath = "col.full.path"
        Public Const colRequestedPrice = "col.requested.price"
        Public Const colOpened = "col.opened"
        Public Const colClosed = "col.closed"
        Public Const colFees = "col.fees"
        Public Const colCost = "col.cost"
        Public Const colTotalFees = "col.total.fees"
        Public Const colTotalCost = "col.total.cost"
        Public Const colStatus = "col.status"
        Public Const colContractSize = "col.contract.size"
        Public Const colConversionFactor = "col.conversion.factor"
        Public Const colPipValue = "col.pip.value"
        Public Const colLongTotalQty = "col.long.total.qty"
        Public Const colLongAvgFill = "col.long.avg.fill"
        Public Const colLongValue = "col.long.value"
        Public Const colLongOffset = "col.long.offset"
        Public Const colShortTotalQty = "col.short.total.qty"
        Public Const colShortAvgFill = "col.short.avg.fill"
        Public Const colShortOffset = "col.short.offset"
        Public Const colShortValue = "col.short.value"
        Public Const colNetAvgFill = "col.net.avg.fill"
        Public Const colNetOpenQty = "col.net.open.qty"
        Public Const colNetFloatingPandL = "col.net.floating.p.l"

        Public Const colTotal = "col.total"
        Public Const colTotalQty = "col.total.qty"
        Public Const colNetQty = "col.net.qty"
        Public Const colAvgStrike = "col.avg.strike"
        ''' <summary>
        ''' colAvgDTE holds 'col.avg.det', while the call, put, both and all variants further down
        ''' hold keys ending 'avg.dte'. The resources are matched on these exact strings, so the two
        ''' families are separate entries.
        ''' </summary>
        Public Const colAvgDTE = "col.avg.det"
        Public Const colAvgDelta = "col.avg.delta"
        Public Const colTotalDelta = "col.total.delta"
        Public Const colAvgGamma = "col.avg.gamma"
        Public Const colTotalGamma = "col.total.gamma"
        Public Const colAvgTheta = "col.avg.theta"
        Public Const colTotalTheta = "col.total.theta"
        Public Const colAvgVega = "col.avg.vega"
        Public Const colTotalVega = "col.total.vega"
        Public Const colAvgRho = "col.avg.rho"
        Public Const colTotalRho = "col.total.rho"
        Public Const colAvgPsi = "col.avg.psi"
        Public Const colTotalPsi = "col.total.psi"
        Public Const colAvgVolPercent = "col.avg.vol.percent"
        Public Const colTotalVolPercent = "col.total.vol.percent"

        ''' <summary>
        ''' Six keys in two parallel triples, one for premium and one for value, each with a
        ''' received, an offset and a floating P and L entry.
        ''' </summary>
        Public Const colNetPremiumReceived = "col.net.premium.received"
        Public Const colNetOffsetPremium = "col.net.offset.premium"
        Public Const colNetFloatingPremiumPandL = "col.net.floating.premium.p.l"
        Public Const colNetValueReceived = "col.net.value.received"
        Public Const colNetOffsetValue = "col.net.offset.value"
        Public Const colNetFloatingValuePandL = "col.net.floating.value.p.l"

        Public Const colOrder = "col.order"
        Public Const colBroker = "col.broker"
        Public Const colClerk = "col.clerk"
        Public Const colCustomerNumber = "col.customer.number"
        Public Const colCustomerName = "col.customer.name"
        Public Const colDate = "col.date"
        Public Const colFxOpt = "col.fx.opt"
        Public Const colSLPrice = "col.sl.price" ' stop/limit price
        Public Const colSettled = "col.settled"
        Public Const colProcessedInd = "col.processed.ind"
        Public Const colCommission = "col.commission"
        Public Const colTotalLongPremium = "col.total.long.premium"
        Public Const colTotalOffsetLongPremium = "col.total.offset.long.premium"
        Public Const colNetLongPremium = "col.net.long.premium"
        Public Const colTotalShortPremium = "col.total.short.premium"
        Public Const colTotalOffsetShortPremium = "col.total.offset.short.premium"
        Public Const colNetShortPremium = "col.net.short.premium"
        ''' <summary>
        ''' colNetOffsetReceived holds the same key as colNetOffsetPremium, so both resolve to one
        ''' resource entry and always show identical text.
        ''' </summary>
        Public Const colNetOffsetReceived = "col.net.offset.premium"
        Public Const colNetFloatingPremium = "col.net.floating.premium"
        Public Const colTotalLongValue = "col.total.long.value"
        Public Const colTotalOffsetLongValue = "col.total.offset.long.value"
        Public Const colNetLongValue = "col.net.long.value"
        Public Const colTotalShortValue = "col.total.short.value"
        Public Const colTotalOffsetShortValue = "col.total.offset.short.value"
        Public Const colNetShortValue = "col.net.short.value"
        ''' <summary>
        ''' Call, put, both and all variants repeat the same four measures (total qty, net qty, avg
        ''' strike, avg dte), giving sixteen separate keys.
        ''' </summary>
        Public Const colCallTotalQty = "col.call.total.qty"
        Public Const colCallNetQty = "col.call.net.qty"
        Public Const colCallAvgStrike = "col.call.avg.strike"
        Public Const colCallAvgDTE = "col.call.avg.dte"
        Public Const colPutTotalQty = "col.put.total.qty"
        Public Const colPutNetQty = "col.put.net.qty"
        Public Const colPutAvgStrike = "col.put.avg.strike"
        Public Const colPutAvgDTE = "col.put.avg.dte"
        Public Const colBothTotalQty = "col.both.total.qty"
        Public Const colBothNetQty = "col.both.net.qty"
        Public Const colBothAvgStrike = "col.both.avg.strike"
        Public Const colBothAvgDTE = "col.both.avg.dte"
        Public Const colAllTotalQty = "col.all.total.qty"
        Public Const colAllNetQty = "col.all.net.qty"
        Public Const colAllAvgStrike = "col.all.avg.strike"
        Public Const colallAvgDTE = "col.all.avg.dte"
        Public Const colDTEaverage = "col.dte.average"

        Public Const colQtyTotal = "col.qty.total"
        Public Const colAvgStrikePrice = "col.avg.strike.price"
        Public Const colTotalQtyDelta = "col.total.qty.delta"

        Public Const colDateCreated = "col.date.created"
        Public Const colDirection = "col.direction"
        Public Const colSource = "col.source"
        Public Const colAction = "col.action"
        Public Const colResult = "col.result"
        Public Const colSize = "col.size"
        Public Const colRequest = "col.request"
        Public Const colStpNumber = "col.stp.number"
        Public Const colStpReqPrice = "col.stp.requested.price"
        Public Const colLmtNumber = "col.lmt.number"
        Public Const colLmtReqPrice = "col.lmt.requested.price"

        '-- LP
        Public Const colLPName = "col.lp.name"
        Public Const colLPType = "col.lp.type"
        Public Const colLPConnectionStatus = "col.lp.connection.status"
        Public Const colLPRouteStatus = "col.lp.route.status"

        '-- Row Configuration window
        Public Const colCfgClassification = "col.cfg.classification"
        Public Const colCfgLevel = "col.cfg.level"
        Public Const colCfgConfiguration = "col.cfg.configuration"
        Public Const colCfgValue = "col.cfg.value"

        '-- Pricing Tables window
        Public Const colFXPair = "col.fxpair"
        Public Const colSpot = "col.spot"
        Public Const colMarketTrend = "col.market.trend"
        Public Const colExecuteSpot = "col.execute.spot"
        Public Const colRisk = "col.risk"
        Public Const colStop = "col.stop"
        Public Const colLimit = "col.limit"
        Public Const colTarget = "col.target"
        Public Const colOptions = "col.options"
        Public Const colATMImplVol = "col.atm.impl.vol"
        Public Const colHistoricalVolatility = "col.historical.volatility"
        Public Const colVolatilityTrend = "col.volatility.trend"
        Public Const colExecuteOption = "col.execute.option"
        Public Const colPuts = "col.puts"
        Public Const colCalls = "col.calls"
        Public Const colBuy = "col.buy"
        Public Const colSell = "col.sell"
        Public Const colEntryPrice = "col.entry.price"

        '-- Risk Manager window
        Public Const colDollarSign = "col.dollarsign"
        Public Const colPips = "col.pips"
        ''' <summary>
        ''' colDollarProfit and colDollarLoss extend the colDollarSign key with '.profit' and
        ''' '.loss'. Each is its own resource entry, so the sign text is not reused automatically.
        ''' </summary>
        Public Const colDollarProfit = "col.dollarsign.profit"
        Public Const colDollarLoss = "col.dollarsign.loss"

        Public Const colRowTimestamp = "col.row.timestamp"

        '-- Combo Boxes
        Public Const cboOpenPosByDateAll = "cbo.open.pos.by.date.all"
        ''' <summary>
        ''' Combo-box item keys begin 'cbo.'. The four open-position date filters share the stem
        ''' 'cbo.open.pos.by.date.' and differ only in the last segment.
        ''' </summary>
        Public Const cboOpenPosByDateOn = "cbo.open.pos.by.date.on"
        Public Const cboOpenPosByDateBefore = "cbo.open.pos.by.date.before"
        Public Const cboOpenPosByDateAfter = "cbo.open.pos.by.date.after"

        Public Const cboChartPeformOnOpen = "cbo.chart.performon.open"
        Public Const cboChartPeformOnClose = "cbo.chart.performon.close"
        Public Const cboChartPeformOnHigh = "cbo.chart.performon.high"
        Public Const cboChartPeformOnLow = "cbo.chart.performon.low"
        Public Const cboChartPeformOnVol = "cbo.chart.performon.vol"

        '-- Labels get "label." appended
        Public Const lblActualAndSimulatedTitleCase = "label.actual.and.simulated.titlecase"
        ''' <summary>
        ''' Keys in this group start with either 'label.' or 'lbl.'. The prefix is part of each key,
        ''' so two constants that look alike but differ in prefix read different resource entries.
        ''' </summary>
        Public Const lblCombinedAndSimulatedTitleCase = "label.combined.and.simulated.titlecase"
        Public Const lblCombinedAndActualTitleCase = "label.combined.and.actual.titlecase"
        Public Const lblSimulatedTitleCase = "label.simulated.titlecase"
        Public Const lblActualTitleCase = "label.actual.titlecase"
        Public Const lblCombinedTitleCase = "label.combined.titlecase"
        Public Const lblCombinedFullTitleCase = "label.combined.full.titlecase"
        Public Const lblCombinedActualAndSimulated = "label.combined.actual.and.simulated.titlecase"
        Public Const lblCashPlusPutsTitleCase = "label.cash.plus.puts.titlecase"
        Public Const lblCashPlusCallsTitleCase = "label.cash.plus.calls.titlecase"
        Public Const lblAllTradesUpperCaseTitleCase = "label.all.trades.uppercase.titlecase"
        Public Const lblAccount = "lbl.account"
        ''' <summary>
        ''' Alert keys cover buy and sell at a price for spot, call and put, six 'at' keys in all,
        ''' besides the generic alert and the target-reached keys.
        ''' </summary>
        Public Const lblAlert = "lbl.alert"
        Public Const lblAlertTargetHasBeenReached = "lbl.alert.target.has.been.reached"
        Public Const lblAlertBuyAt = "lbl.alert.buy.at"
        Public Const lblAlertSellAt = "lbl.alert.sell.at"
        Public Const lblAlertCallBuyAt = "lbl.alert.call.buy.at"
        Public Const lblAlertCallSellAt = "lbl.alert.call.sell.at"
        Public Const lblAlertPutBuyAt = "lbl.alert.put.buy.at"
        Public Const lblAlertPutSellAt = "lbl.alert.put.sell.at"
        Public Const lblAll = "lbl.all"
        Public Const lblAmountAbbr = "lbl.amount.abbr"
        Public Const lblAsk = "lbl.ask"
        Public Const lblAskBuy = "lbl.ask.buy"
        Public Const lblATM = "lbl.at.the.money.abbr"
        Public Const lblATMPercentFrom = "lbl.at.the.money.percent.from"
        Public Const lblAtSymbol = "lbl.at.symbol"
        Public Const lblBid = "lbl.bid"
        Public Const lblBidSell = "lbl.bid.sell"
        Public Const lblBuy = "lbl.buy"
        Public Const lblBook = "lbl.book"
        Public Const lblABook = "lbl.a.book"
        Public Const lblBBook = "lbl.b.book"
        Public Const lblBoth = "lbl.both"
        Public Const lblByDate = "lbl.by.date"
        Public Const lblCall = "lbl.call"
        Public Const lblCalls = "lbl.calls"
        Public Const lblCash = "lbl.cash"
        Public Const lblChg = "lbl.chg"
        Public Const lblClosed = "lbl.closed"
        Public Const lblCancelled = "lbl.cancelled"
        Public Const lblChooseACurrency = "lbl.choose.a.currency"
        Public Const lblCommission = "lbl.commission"
        Public Const lblCommissionOverride = "lbl.commission.override"
        Public Const lblCost = "lbl.cost"
        Public Const lblCounterQuantity = "lbl.counter.quantity"
        Public Const lblCreditUtilization = "lbl.credit.utilization.titlecase"
        Public Const lblCurrentValue = "lbl.current.value"
        Public Const lblCutTimeNyc = "lbl.cut.time.nyc"
        Public Const lblCutTimeLdn = "lbl.cut.time.ldn"
        Public Const lblCutTimeTko = "lbl.cut.time.tko"
        Public Const lblDateAndTime = "lbl.date.and.time"
        ''' <summary>
        ''' Day and days are separate singular and plural entries with '.uppercase' in the key; the
        ''' lookup code does not choose between them.
        ''' </summary>
        Public Const lblDayUpperCase = "lbl.day.uppercase"
        Public Const lblDaysUpperCase = "lbl.days.uppercase"
        Public Const lblDeficit = "lbl.deficit"
        Public Const lblDeliveryDate = "lbl.delivery.date"
        Public Const lblDemoAccountSuffix = "lbl.demo.account.suffix"
        Public Const lblDtE = "lbl.dte"
        Public Const lblFilter = "lbl.filter"
        Public Const lblAdvancedFilter = "lbl.advancedfilter"
        Public Const lblForward = "lbl.forward"
        Public Const lblForwardAbbr = "lbl.forward.abbr"
        Public Const lblForwardPoints = "lbl.forward.points"
        Public Const lblGreeks = "lbl.greek.data.titlecase"
        ''' <summary>
        ''' The six Greek label keys each add the Greek's name to 'lbl.greek.', separate from the
        ''' 'col.' header keys for the same Greeks.
        ''' </summary>
        Public Const lblGreekDelta = "lbl.greek.delta"
        Public Const lblGreekGamma = "lbl.greek.gamma"
        Public Const lblGreekPsi = "lbl.greek.psi"
        Public Const lblGreekRho = "lbl.greek.rho"
        Public Const lblGreekTheta = "lbl.greek.theta"
        Public Const lblGreekVega = "lbl.greek.vega"
        Public Const lblHigh = "lbl.high"
        Public Const lblHLMid = "lbl.high.low.mid"
        Public Const lblLanguage = "lbl.language"
        Public Const lblLookAndFeel = "lbl.look.and.feel"
        Public Const lblLast = "lbl.last"
        Public Const lblLong = "lbl.long"
        Public Const lblLow = "lbl.low"
        Public Const lblKB = "lbl.KB"
        Public Const lblMarginStatus = "lbl.margin.status"
        Public Const lblMinimum = "lbl.minimum"
        Public Const lblMinimumPrice = "lbl.minimum.price"
        Public Const lblMaximum = "lbl.maximum"
        Public Const lblMaximumPrice = "lbl.maximum.price"
        Public Const lblMonth = "lbl.month"
        Public Const lblExpiry = "lbl.expiry"
        Public Const lblNominal = "lbl.nominal"
        Public Const lblNone = "lbl.none"
        Public Const lblNotApplicable = "lbl.no.applicable"
        Public Const lblNoBid = "lbl.no.bid"
        Public Const lblNoOffer = "lbl.no.offer"
        Public Const lblOptionGE1000Mark = "lbl.option.ge.1000.mark"
        Public Const lblOpen = "lbl.open"
        Public Const lblTradesFilledOrders = "lbl.trades.filled.orders"
        ''' <summary>
        ''' lblTradesAndFilledOrders holds the same key as lblTradesFilledOrders just above, so both
        ''' always show the same text.
        ''' </summary>
        Public Const lblTradesAndFilledOrders = "lbl.trades.filled.orders"
        Public Const lblOpenPositionBuySufix = "lbl.open.position.buy.sufix"
        Public Const lblOpenPositionSellSufix = "lbl.open.position.sell.sufix"
        Public Const lblOpenPositionLimitPrefix = "lbl.open.position.limit.prefix"
        Public Const lblOptionType = "lbl.option.type"
        Public Const lblOrderNumber = "lbl.order.number"
        Public Const lblOrderType = "lbl.order.type"
        Public Const lblParty = "lbl.party"
        Public Const lblPay = "lbl.pay.titlecase"
        Public Const lblPending = "lbl.pending"
        Public Const lblPercentChg = "lbl.percent.chg"
        Public Const lblPercentOf = "lbl.percent.of"
        Public Const lblPhysical = "lbl.physical"
        Public Const lblPip = "lbl.pip"
        Public Const lblPips = "lbl.pips"
        Public Const lblPoints = "lbl.points"
        Public Const lblPositions = "lbl.positions"
        Public Const lblPreferenceFontSample = "lbl.preference.font.sample"
        Public Const lblPremiumDate = "lbl.premium.date"
        Public Const lblProbPercent = "lbl.probability.percentage"
        Public Const lblProduct = "lbl.product"
        Public Const lblProcessed = "lbl.processed"
        Public Const lblPut = "lbl.put"
        Public Const lblPuts = "lbl.puts"
        Public Const lblRange = "lbl.range"
        Public Const lblReceive = "lbl.receive.titlecase"
        Public Const lblReqAtSymbol = "lbl.requested.at.symbol"
        Public Const lblSell = "lbl.sell"
        Public Const lblShort = "lbl.short"
        Public Const lblSize = "lbl.size"
        Public Const lblStrike = "lbl.strike"
        Public Const lblTime = "lbl.time"
        Public Const lblVersion = "lbl.version"
        Public Const lblVolatilityAbbr = "lbl.volatility.abbr"

        '-- preferences Window, Styles Tab, Labels
        Public Const lblFont = "lbl.font"
        ''' <summary>
        ''' Preference style labels. The grid and cash-control keys below each combine a part
        ''' (header, even row, odd row, pips) with a property (font, backcolor) and sometimes a
        ''' gradient position (top, center, bottom), with one resource entry per combination.
        ''' </summary>
        Public Const lblForeColor = "lbl.forecolor"
        Public Const lblBackColor = "lbl.backcolor"
        Public Const lblButtonBackColor = "lbl.btn.backcolor"
        Public Const lblWinStyleMaximize = "lbl.win.style.maximize"
        Public Const lblWinStyleMinimize = "lbl.win.style.minimize"
        Public Const lblWinStyleToolBorder = "lbl.win.style.toolborder"
        Public Const lblWinStyleUseLookAndFeel = "lbl.win.style.use.look.and.feel"
        Public Const lblGridStylefontHeader = "lbl.grid.style.font.header"
        Public Const lblGridStylefontRow = "lbl.grid.style.font.row"
        Public Const lblGridStylebackColorHeader = "lbl.grid.style.backcolor.header"
        Public Const lblGridStylebackColorEvenRow = "lbl.grid.style.backcolor.even.row"
        Public Const lblGridStylebackColorOddRow = "lbl.grid.style.backcolor.odd.row"
        Public Const lblGridStyleRowHighlightColor = "lbl.grid.style.row.highlight.color"
        Public Const lblGridStylebackColorHeaderTop = "lbl.grid.style.backcolor.header.top"
        Public Const lblGridStylebackColorHeaderCenter = "lbl.grid.style.backcolor.header.center"
        Public Const lblGridStylebackColorHeaderBottom = "lbl.grid.style.backcolor.header.bottom"
        Public Const lblGridStylebackColorEvenRowTop = "lbl.grid.style.backcolor.even.row.top"
        Public Const lblGridStylebackColorEvenRowBottom = "lbl.grid.style.backcolor.even.row.bottom"
        Public Const lblGridStylebackColorOddRowTop = "lbl.grid.style.backcolor.odd.row.top"
        Public Const lblGridStylebackColorOddRowBottom = "lbl.grid.style.backcolor.odd.row.bottom"
        Public Const lblGridStyleRowHighlightColorTop = "lbl.grid.style.row.highlight.color.top"
        Public Const lblGridStyleRowHighlightColorCenter = "lbl.grid.style.row.highlight.color.center"
        Public Const lblGridStyleRowHighlightColorBottom = "lbl.grid.style.row.highlight.color.bottom"
        Public Const lblGridStyleATMRowColor = "lbl.grid.style.atm.row.color"
        Public Const lblCashCntrlStylefontTitle = "lbl.cash.cntrl.style.font.title"
        Public Const lblCashCntrlStylefontLabelBidAsk = "lbl.cash.cntrl.style.font.label.bid"
        Public Const lblCashCntrlStylefontValueBidAsk = "lbl.cash.cntrl.style.font.value.bid"
        Public Const lblCashCntrlStylefontPipts = "lbl.cash.cntrl.style.font.pips"
        Public Const lblCashCntrlStylefontLabelHighLow = "lbl.cash.cntrl.style.font.label.high.low"
        Public Const lblCashCntrlStylefontValueHighLow = "lbl.cash.cntrl.style.font.value.high.low"
        Public Const lblCashCntrlStylebackColorTitle = "lbl.cash.cntrl.style.backcolor.title"
        Public Const lblCashCntrlStylebackColorLabelBidAsk = "lbl.cash.cntrl.style.backcolor.label.bid"
        Public Const lblCashCntrlStylebackColorValueBidAsk = "lbl.cash.cntrl.style.backcolor.value.bid"
        Public Const lblCashCntrlStylebackColorPiptsTop = "lbl.cash.cntrl.style.backcolor.pips.top"
        Public Const lblCashCntrlStylebackColorPiptsBottom = "lbl.cash.cntrl.style.backcolor.pips.bottom"
        Public Const lblCashCntrlStylebackColorLabelHighLow = "lbl.cash.cntrl.style.backcolor.label.high.low"
        Public Const lblCashCntrlStylebackColorValueHigColor = "lbl.cash.cntrl.style.backcolor.value.high.low"
        Public Const lblCashCntrlStyleQuoteButtonTopGradientColor = "lbl.cash.cntrl.style.quote.button.top.gradient.color"
        Public Const lblCashCntrlStyleQuoteButtonBottomGradientColor = "lbl.cash.cntrl.style.quote.button.bottom.gradient.color"
        Public Const lblCashCntrlStyleOptionsAboveTheMoneyBackColor = "lbl.cash.cntrl.style.options.above.the.money.back.color"
        Public Const lblCashCntrlStyleOptionsBelowTheMoneyBackColor = "lbl.cash.cntrl.style.options.below.the.money.back.color"
        Public Const lblCashCntrlStyleOptionsInvalidBidAskForegroundColor = "lbl.cash.cntrl.style.options.invalid.bid.ask.foreground.color"
        Public Const lblCashCntrlStyleQuoteButtonRfsTop = "lbl.cash.cntrl.style.quote.button.rfs.top.color"
        Public Const lblCashCntrlStyleQuoteButtonRfsBottom = "lbl.cash.cntrl.style.quote.button.rfs.bottom.color"
        Public Const lblCashCntrlStyleReceiveMainForeColor = "lbl.cash.cntrl.style.quote.button.receive.main.color"
        Public Const lblCashCntrlStylePayMainForeColor = "lbl.cash.cntrl.style.quote.button.pay.main.color"
        Public Const lblChartCntrlStyleReceivedTextFont = "lbl.chart.cntrl.style.received.text.font"
        Public Const lblChartCntrlStyleSentTextFont = "lbl.chart.cntrl.style.sent.text.font"
        Public Const lblChartCntrlStyleDateTimeFont = "lbl.chart.cntrl.style.date.time.font"
        Public Const lblChartCntrlStyleDealerIdFont = "lbl.chart.cntrl.style.dealer.id.font"
        Public Const lblChartCntrlStyleClientIdFont = "lbl.chart.cntrl.style.client.id.font"
        Public Const lblChartCntrlStyleEntredTextFont = "lbl.chart.cntrl.style.entered.text.font"
        Public Const lblMarginLevelForeColorMinimum = "lbl.margin.level.fore.color.minimum"
        Public Const lblMarginLevelForeColorMaintenance = "lbl.margin.level.fore.color.maintenance"
        Public Const lblPriceChangeIncreaseForeColor = "lbl.price.change.increase.fore.color"
        Public Const lblPriceChangeDecreaseForeColor = "lbl.price.change.decrease.fore.color"
        Public Const lblPriceChangeColorSwapDuration = "lbl.price.change.color.swap.duration"
        Public Const lblPriceChangeSelectFlashMode = "lbl.price.change.select.flash.mode"
        Public Const actionOff = "action.off.titlecase"
        Public Const lblBackground = "lbl.background.titlecase"
        Public Const lblForeground = "lbl.foreground.titlecase"
        ''' <summary>
        ''' 'lbl.preferences.font.sample' differs from lblPreferenceFontSample's
        ''' 'lbl.preference.font.sample' by one letter, so the two are separate resource entries
        ''' that may hold different text.
        ''' </summary>
        Public Const lblPreferencesFontSample = "lbl.preferences.font.sample"


        '-- security column labels
        Public Const lblUserName = "lbl.user.name"
        Public Const lblPassword = "lbl.password"
        Public Const lblRememberUserName = "lbl.remember.user.name"

        '-- Tab Styles labels
        Public Const lblTabStyleBackColorUnselectedTab = "lbl.tab.style.backcolor.unselected.tab"
        Public Const lblTabStyleBackColorSelectedTab = "lbl.tab.style.backcolor.selected.tab"
        Public Const lblTabStyleFontSelectedTab = "lbl.tab.style.font.selected.tab"
        Public Const lblTabStyleFontUnselectedTab = "lbl.tab.style.font.unselected.tab"

        '- Order Form labels
        Public Const lblOrderFormOpenBackTopGradientColor = "lbl.order.form.open.back.top.gradient.color"
        ''' <summary>
        ''' Order-form colour keys come in open and close pairs for the top and bottom of each
        ''' gradient; each end of each pair is a separate entry.
        ''' </summary>
        Public Const lblOrderFormCloseBackTopGradientColor = "lbl.order.form.close.back.top.gradient.color"
        Public Const lblOrderFormOpenBackBottomGradientColor = "lbl.order.form.open.back.bottom.gradient.color"
        Public Const lblOrderFormCloseBackBottomGradientColor = "lbl.order.form.close.back.bottom.gradient.color"
        Public Const lblOrderFormCostSummaryPanelBackColor = "lbl.order.form.cost.summary.panel.back.color"
        Public Const lblOrderFormRequested = "lbl.order.form.requested"
        Public Const lblOrderFormFilled = "lbl.order.form.filled"
        Public Const lblOrderFormFontLabel = "lbl.order.form.font.label.titlecase"
        Public Const lblOrderFormShowDottedLine = "lbl.order.form.show.dotted.line.titlecase"
        Public Const lblOrderFormShowCommission = "lbl.order.form.show.commission.titlecase"
        Public Const lblOrderFormShowPremium = "lbl.order.form.show.premium.titlecase"
        Public Const lblOrderFormUsePipsStyleForSellBuyButtons = "lbl.order.form.use.pips.style.for.sell.buy.buttons.titlecase"
        Public Const lblOrderFormShowMarginImplication = "lbl.order.form.show.margin.implication.titlecase"
        Public Const lblOrderFormMainLabelForeColor = "lbl.order.form.main.label.color"
        Public Const lblOrderFormLegAnalyticsForeColor = "lbl.order.form.leg.analytics.color"
        Public Const lblOrderFormControlBackColor = "lbl.order.form.control.back.color"
        Public Const lblOrderFormDataDisplayBorder = "lbl.order.form.data.border"
        Public Const lblOrderFormDataDisplayBackTop = "lbl.order.form.data.back.top.gradient.color"
        Public Const lblOrderFormDataDisplayBackBottom = "lbl.order.form.data.back.bottom.gradient.color"
        Public Const lblOrderFormDataDisplayForeColor = "lbl.order.form.data.fore.color"
        Public Const lblOrderFormGroupBoxBorder = "lbl.order.form.group.box.border"
        Public Const lblOrderFormOuterBorder = "lbl.order.form.outer.border"
        Public Const lblOrderFormTabPanelBorder = "lbl.order.form.tab.panel.border"

        '-- AccountSummary Labels
        Public Const lblAccountSummaryShowMarginPercentAsMarginUtilization = "lbl.account.summary.show.margin.percent.as.margin.utilization.titlecase"

        '-- Order Preferences Settings
        Public Const lblSelectOrderPreference = "lbl.select.order.preference"
        Public Const lblSingleClickOrder = "lbl.single.click.order"
        Public Const lblDoubleClickOrder = "lbl.double.click.order"
        Public Const lblShowTicket = "lbl.show.ticket.order"
        Public Const lblEnableBuyAndSellButtons = "lbl.enable.buy.and.sell.buttons"
        Public Const actionSend = "action.send.titlecase"

        '-- Configuration
        Public Const lblFilterByClassification = "lbl.filter.by.classification"
        Public Const lblFilterByConfiguration = "lbl.filter.by.configuration"
        Public Const lblViewAllConfigs = "lbl.view.all.configs"
        Public Const lblViewForAccount = "lbl.view.for.account"

        '-- Product Setting   
        Public Const lblProductSetting = "lbl.product.setting"

        '-- Option Map
        Public Const lblOptionMapAxes = "lbl.option.map.axes"
        Public Const lblOptionMapOpenPositions = "lbl.option.map.open.pos"
        Public Const lblOptionMapPendings = "lbl.option.map.pendings"
        Public Const lblOptionMapUseMidpoint = "lbl.option.map.use.midpoint"

        '-- Order View
        Public Const lblOrderBuy = "lbl.order.buy"
        ''' <summary>
        ''' Order-view keys combine an order kind (stop, limit, excercise) with a duration. The
        ''' duration wording differs between kinds in the keys themselves, e.g. 'good.to.week' for
        ''' stop and 'good.until.week' for limit, so the exact string must be used.
        ''' </summary>
        Public Const lblOrderSell = "lbl.order.sell"
        Public Const lblOrderMarket = "lbl.order.market"
        Public Const lblOrderExpired = "lbl.order.expired"
        Public Const lblOrderMargin = "lbl.order.margin"
        Public Const lblOrderStopGoodUntilCancel = "lbl.order.stop.good.until.cancel"
        Public Const lblOrderStopEndOfDay = "lbl.order.stop.end.of.day"
        Public Const lblOrderStopGoodToWeek = "lbl.order.stop.good.to.week"
        Public Const lblOrderLimitGoodUntilCancel = "lbl.order.limit.good.until.cancel"
        Public Const lblOrderLimitEndOfDay = "lbl.order.limit.end.of.day"
        Public Const lblOrderLimitGoodUntilWeek = "lbl.order.limit.good.until.week"
        Public Const lblOrderExcerciseGoodUntilCancel = "lbl.order.excercise.good.until.cancel"
        Public Const lblOrderExcerciseMarket = "lbl.order.excercise.market"
        Public Const lblOrderExcerciseEndOfDay = "lbl.order.excercise.end.of.day"
        Public Const lblOrderExcerciseGoodUntilWeek = "lbl.order.excercise.good.until.week"
        Public Const lblOrderMarginCall = "lbl.order.margincall"
        Public Const lblExpired = "lbl.expired.titlecase"

        '-- order types
        Public Const lblOrderTypeCash = "lbl.order.type.cash"
        ''' <summary>
        ''' Order-type keys. Unlike the order-view group above, lblOrderGoodUntilCancel,
        ''' lblOrderEndOfDay and lblOrderGoodToWeek hold durations without an order kind.
        ''' </summary>
        Public Const lblOrderTypeCall = "lbl.order.type.call"
        Public Const lblOrderTypeKnockoutCall = "lbl.order.type.knockoutcall"
        Public Const lblOrderTypeForward = "lbl.order.type.forward"
        Public Const lblOrderTypePut = "lbl.order.type.put"
        Public Const lblOrderTypeKnockoutPut = "lbl.order.type.knockoutput"
        Public Const lblOrderStop = "lbl.order.stop"
        Public Const lblOrderLimit = "lbl.order.limit"
        Public Const lblOrderExcercise = "lbl.order.excercise"
        Public Const lblOrderGoodUntilCancel = "lbl.order.good.until.cancel"
        Public Const lblOrderEndOfDay = "lbl.order.end.of.day"
        Public Const lblOrderGoodToWeek = "lbl.order.good.to.week"

        ' multi-leg table
        Public Const lblOrderOption = "lbl.order.option"
        ''' <summary>
        ''' Multi-leg table keys. The vwap keys form an off/on pair and the rfs keys a plain/cancel
        ''' pair, and all four end in '.uppercase', which is part of the key.
        ''' </summary>
        Public Const lblOrderMultileg = "lbl.order.multileg"
        Public Const lblOrderStatusClosed = "lbl.order.status.closed"
        Public Const lblOrderStatusCancelled = "lbl.order.status.cancelled"
        Public Const lblOrderVwapOffUpper = "lbl.order.vwap.off.uppercase"
        Public Const lblOrderVwapOnUpper = "lbl.order.vwap.on.uppercase"
        Public Const lblOrderRfsUpper = "lbl.order.rfs.uppercase"
        Public Const lblOrderCancelRfsUpper = "lbl.order.cancel.rfs.uppercase"
        Public Const lblOrderLegAnalytics = "lbl.order.leg.analytics"

        '-- One Cancels Other
        Public Const lblOneCancelsOther = "lbl.one.cancels.other"
        Public Const lblContLimitRequestedAt = "lbl.contingent.limit.requested.at"
        Public Const lblContStopRequestedAt = "lbl.contingent.stop.requested.at"
        Public Const lblPlaceAContingentIfFilled = "lbl.place.a.contingent.order.if.filled"

        '-- Reports 
        Public Const lblMarketRatesAndGreeks = "lbl.market.rates.and.greeks"
        ''' <summary>
        ''' lblFor holds a key ending '.lowercase', and lblContract and lblContracts are separate
        ''' singular and plural entries; the lookup code picks neither form automatically.
        ''' </summary>
        Public Const lblFor = "lbl.for.lowercase"
        Public Const lblContract = "lbl.contract"
        Public Const lblContracts = "lbl.contracts"
        Public Const lblReportsCategory = "lbl.reports.category"
        Public Const lblReportsPersonOffice = "lbl.reports.person.office"
        Public Const lblReportsType = "lbl.reports.type"
        Public Const lblReportsDateCoverage = "lbl.reports.date.coverate"
        Public Const lblReportsDate = "lbl.reports.date"
        Public Const lblReportsTime = "lbl.reports.Time"
        Public Const lblReportsTimeClose = "lbl.reports.time.close"
        Public Const lblReportsTimeCurrent = "lbl.reports.time.current"
        ''' <summary>
        ''' Coverage keys come twice, as abbreviations ('coverage.dtd') and spelled out
        ''' ('coverage.date.to.date'), so the short and long forms are separate entries.
        ''' </summary>
        Public Const lblReportsCoverageDTD = "lbl.reports.coverage.dtd"
        Public Const lblReportsCoverageMTD = "lbl.reports.coverage.mtd"
        Public Const lblReportsCoverageYTD = "lbl.reports.coverage.ytd"
        Public Const lblReportsCoverageITD = "lbl.reports.coverage.itd"
        Public Const lblReportsCoverageDateToDate = "lbl.reports.coverage.date.to.date"
        Public Const lblReportsCoverageMonthToDate = "lbl.reports.coverage.month.to.date"
        Public Const lblReportsCoverageYearToDate = "lbl.reports.coverage.year.to.date"
        Public Const lblReportsCoverageInceptionToDate = "lbl.reports.coverage.inception.to.date"
        Public Const lblReportAdmin = "lbl.report.admin"
        Public Const lblReportAdminEmployee = "lbl.report.admin.employee"
        Public Const lblReportOffice = "lbl.report.office"
        Public Const lblReportOfficeEmployee = "lbl.report.office.employee"
        Public Const lblReportCustomer = "lbl.report.customer"

        '-- Environment settings/after login 
        Public Const lblOrderSize = "lbl.order.size"
        Public Const lblStopLimitGap = "lbl.stop.limit.gap"
        Public Const lblChartNumberOfTicks = "lbl.chart.number.of.ticks"
        Public Const lblChartParamPeriod = "lbl.chart.param.period"
        Public Const lblChartParamDeviation = "lbl.chart.param.deviation"
        Public Const lblChartParamPerformOn = "lbl.chart.param.peform.on"
        Public Const lblChartParamShift = "lbl.chart.param.shift"
        Public Const lblChartParamShortPeriod = "lbl.chart.param.short.period"
        Public Const lblChartParamLongPeriod = "lbl.chart.param.long.period"
        Public Const lblChartParamSignalPeriod = "lbl.chart.param.signal.period"
        Public Const lblChartParamStartValue = "lbl.chart.param.start.value"
        Public Const lblChartParamKperiod = "lbl.chart.param.k.period"
        Public Const lblChartParamShiftDays = "lbl.chart.param.shift.days"
        Public Const lblChartParamStartDate = "lbl.chart.param.start.date"
        Public Const lblChartParamEndDate = "lbl.chart.param.end.date"
        Public Const lblChartParamColor = "lbl.chart.param.color"
        Public Const lblChartParamLineWidth = "lbl.chart.param.line.width"
        Public Const lblChartParamLineColor = "lbl.chart.param.line.color"
        Public Const lblChartBidEqualTo = "lbl.chart.bid.equal.to"

        '-- about 
        Public Const lblAboutVersion = "lbl.about.version"
        Public Const lblAboutReferences = "lbl.about.references"
        Public Const lblAboutLocalURI = "lbl.about.local.uri"
        Public Const lblAboutServerURI = "lbl.about.server.uri"

        '-- Deal Feed
        Public Const lblNewTransFontColor = "lbl.new.trans.font.color"
        Public Const lblNewTransFontBold = "lbl.new.trans.font.bold"
        Public Const lblNewTransFontItalic = "lbl.new.trans.font.italic"
        Public Const lblNewTransPlayAudio = "lbl.new.trans.play.audio"
        Public Const lblNewTransAudioFile = "lbl.new.trans.audio.file"
        Public Const lblNewTransPeriodInSec = "lbl.new.trans.period.in.sed"

        '-- lot edit
        Public Const lblTemplateBlank = "lbl.template.blank"
        Public Const lblTemplateDefault = "lbl.template.default"
        Public Const lblTemplateDealerGeneralSummary = "lbl.template.dealer.general.summary"
        Public Const lblTemplateDealerTitleCase = "lbl.template.dealer.titlecase"
        Public Const lblTabTitleEditFormEnterTitle = "lbl.tab.title.edit.form.enter.title"
        Public Const lblLotEditItems = "lbl.lot.edit.items.titlecase"

        '-- new charts
        Public Const lblChartNoData = "lbl.chart.no.data.titlecase"
        Public Const lblChartLoadingData = "lbl.chart.loading.data.titlecase"

        '-- risk manager
        Public Const lblTotalActualTitleCase = "label.total.actual.titlecase"
        ''' <summary>
        ''' Risk-manager keys mostly use the 'label.' prefix and end in '.titlecase'.
        ''' lblSymbolTitleCase uses 'lbl.' instead, so it reads a differently prefixed entry.
        ''' </summary>
        Public Const lblCombinedTotalTitleCase = "label.combined.total.titlecase"
        Public Const lblTotalSimulatedTitleCase = "label.total.simulated.titlecase"
        Public Const lblVolatilityPlusMinusTitleCase = "label.volatility.plus.minus.titlecase"
        Public Const lblCurrentPositionTitleCase = "label.current.position.titlecase"
        Public Const lblModifiedPositionTitleCase = "label..modified.position.titlecase"
        Public Const lblUSDThetaTitleCase = "label.usd.theta.titlecase"
        Public Const lblUSDVegaTitleCase = "label.usd.vega.titlecase"
        Public Const lblUSDPremiumTitleCase = "label.usd.premium.titlecase"
        Public Const lblUSDIntrinsicTitleCase = "label.usd.intrinsic.titlecase"
        Public Const lblUSDProfitLossTitleCase = "label.usd.profit.loss.titlecase"
        Public Const lblProfitLossTitleCase = "label.profit.loss.titlecase"
        Public Const lblUnderlyingTitleCase = "label.underlying.titlecase"
        Public Const lblUSDDeltaTitleCase = "label.usd.delta.titlecase"
        Public Const lblUSDIncPLTitleCase = "label.usd.inc.pl.abbr.titlecase"
        Public Const lblUSDIncPremiumTitleCase = "label.usd.inc.prem.abbr.titlecase"
        Public Const lblSymbolTitleCase = "lbl.symbol.titlecase"
        Public Const lblBSAbbrTitleCase = "label.bs.titlecase"
        Public Const lblRiskTableTitleCase = "label.risk.table.titlecase"
        Public Const lblRiskGraphTitleCase = "label.risk.graph.titlecase"
        Public Const lblPricingTitleCase = "label.pricing.titlecase"

        '-- window titles 
        Public Const lblRiskManagerTitleCase = "label.risk.manager.titlecase"
        Public Const lblMarginCalculatorTitleCase = "label.margin.calculator.titlecase"
        Public Const lblPositionInputTitleCase = "label.position.input.titlecase"
        Public Const lblOptionCalculatorTitleCase = "label.option.calculator.titlecase"
        Public Const lblVolatilityPercentAbbrTitleCase = "label.volatility.percent.abbr.titlecase"  ' Option Calculator
        Public Const lblDaysToExpireTitleCase = "label.days.to.expire.titlecase"
        Public Const lblDeviationTitleCase = "label.deviation.titlecase"
        Public Const lblTwoDeviationsTitleCase = "label.two.deviations.titlecase"
        Public Const lblThreeDeviationsTitleCase = "label.three.deviations.titlecase"
        Public Const lblGraphTitleCase = "label.graph.titlecase"
        Public Const lblTableTitleCase = "label.table.titlecase"
        Public Const lblOptionPremiumTitleCase = "label.option.premium.titlecase"
        Public Const lblUnderlyingPriceTitleCase = "label.underlying.price.titlecase"
        Public Const lblSpotAtOpenTitleCase = "label.spotatopen.price.titlecase"
        Public Const lblExpirationTitleCase = "label.expiration.titlecase"
        Public Const lblVolatilityTitleCase = "label.volatility.titlecase"
        Public Const lblDaysToExpireAbbrTitleCase = "label.days.to.expire.abbr.titlecase"

        '-- stategt optimizer
        Public Const lblStrategyOptimizerTitleCase = "label.strategy.optimizer.titlecase"
        ''' <summary>
        ''' Optimizer strategy keys use abbreviated segments ('cal.spr', 'spr'), while the guide
        ''' group below spells out 'calendar.spread' and 'spread'. The two sets are separate entries
        ''' even where the constant names look alike.
        ''' </summary>
        Public Const lblShortCallCalSprTitleCase = "label.short.call.cal.spr.titlecase"
        Public Const lblShortCallSprTitleCase = "label.short.call.spr.titlecase"
        Public Const lblShortPutCalSprTitleCase = "label.short.put.cal.spr.titlecase"
        Public Const lblShortPutSprTitleCase = "label.short.put.spr.titlecase"
        Public Const lblShortCallTitleCase = "label.short.call.titlecase"
        Public Const lblShortPutTitleCase = "label.short.put.titlecase"
        Public Const lblLongCallCalSprTitleCase = "label.long.call.cal.spr.titlecase"
        Public Const lblLongCallSprTitleCase = "label.long.call.spr.titlecase"
        Public Const lblLongPutCalSprTitleCase = "label.long.put.cal.spr.titlecase"
        Public Const lblLongPutSprTitleCase = "label.long.put.spr.titlecase"
        Public Const lblStrategyTitleCase = "label.strategy.titlecase"
        Public Const lblPercentRoRAbbrTitleCase = "label.percent.ror.abbr.titlecase"
        Public Const lblExitTitleCase = "label.exit.titlecase"
        Public Const lblEntryTitleCase = "label.entry.titlecase"
        Public Const lblUSDEntryTitleCase = "label.usd.entry.titlecase"
        Public Const lblMonthOrMonthsTitleCase = "label.month.or.months.titlecase"
        Public Const lblExpiryOrExpiriesTitleCase = "label.expiry.or.expiries.titlecase"
        Public Const lblUSDExitTitleCase = "label.usd.exit.titlecase"
        Public Const lblPLAbbrTitleCase = "label.profit.and.loss.abbr.titlecase"
        Public Const lblUSDPLAbbrTitleCase = "label.usd.profit.and.loss.abbr.titlecase"
        Public Const lblUSDRiskTitleCase = "label.usd.risk.titlecase"
        Public Const lblStrikeOrStrikesTitleCase = "label.strike.or.strikes.titlecase"
        Public Const lblStrategiesTitleCase = "label.strategies.titlecase"
        Public Const lblRiskTitleCase = "label.risk.titlecase"
        Public Const lblTargetTitleCase = "label.target.titlecase"
        Public Const lblResultsTitleCase = "label.results.titlecase"
        Public Const lblAnalysisTitleCase = "label.analysis.titlecase"
        Public Const lblGuideTitleCase = "label.guide.titlecase"
        Public Const lblDateColonTitleCase = "label.date.colon.titlecase"
        Public Const lblLastColonTitleCase = "label.last.colon.titlecase"
        Public Const lblPriceColonTitleCase = "label.price.colon.titlecase"
        Public Const lblSelectedTitleCase = "label.selected.titlecase"
        Public Const lblSymbolColonTitleCase = "label.symbol.colon.titlecase"

        '-- option strategy options
        Public Const lblShortCallCalendarSpreadTitleCase = "label.short.call.calendar.spread.titlecase"
        Public Const lblShortCallSpreadTitleCase = "label.short.call.spread.titlecase"
        Public Const lblShortCallUnlimitedRiskTitleCase = "label.short.call.unlimitted.risk.titlecase"
        Public Const lblShortPutCalendarSpreadTitleCase = "label.short.put.calendar.spread.titlecase"
        Public Const lblShortPutSpreadTitleCase = "label.short.put.spread.titlecase"
        Public Const lblShortPutUnlimitedRiskTitleCase = "label.short.put.unlimitted.risk.titlecase"
        Public Const lblShortStraddleTitleCase = "label.short.straddle.titlecase"
        Public Const lblShortStrangleTitleCase = "label.short.strangle.titlecase"
        Public Const lblLongCallSpreadTitleCase = "label.long.cal.spread.titlecase" ' Call Spread
        Public Const lblLongCallCalendarSpreadTitleCase = "label.long.call.calendar.spread.titlecase"
        Public Const lblLongPutTitleCase = "label.long.put.titlecase"
        Public Const lblLongPutSpreadTitleCase = "label.long.put.spread.titlecase"
        Public Const lblLongPutCalendarSpreadTitleCase = "label.long.put.calendar.spread.titlecase"
        Public Const lblLongStraddleTitleCase = "label.long.straddle.titlecase"
        Public Const lblLongStrangleTitleCase = "label.long.strangle.titlecase"
        Public Const lblLongCallTitleCase = "label.long.call.titlecase"
        '-- Other Strategies
        Public Const lblVanillaTitleCase = "label.vanilla.titlecase"
        Public Const lblGenericTwoLegTitleCase = "label.generic.two.leg.titlecase"
        Public Const lblRiskReversalTitleCase = "label.risk.reversal.titlecase"
        Public Const lblCallSpreadTitleCase = "label.call.spread.titlecase"
        Public Const lblPutSpreadTitleCase = "label.put.spread.titlecase"
        Public Const lblStraddleTitleCase = "label.straddle.titlecase"
        Public Const lblStrangleTitleCase = "label.strangle.titlecase"
        Public Const lblGenericThreeLegTitleCase = "label.generic.three.leg.titlecase"
        Public Const lblButterflyTitleCase = "label.butterfly.titlecase"
        Public Const lblIronButterflyTitleCase = "label.iron.butterfly.titlecase"
        Public Const lblGenericFourLegTitleCase = "label.generic.four.leg.titlecase"
        Public Const lblCondorTitleCase = "label.condor.titlecase"
        Public Const lblIronCondorTitleCase = "label.iron.condor.titlecase"
        Public Const lblLongButterflyTitleCase = "label.long.butterfly.titlecase"
        Public Const lblShortButterflyTitleCase = "label.short.butterfly.titlecase"
        Public Const lblLongCondorTitleCase = "label.long.condor.titlecase"
        Public Const lblShortCondorTitleCase = "label.short.condor.titlecase"
        Public Const lblLongIronButterflyTitleCase = "label.long.iron.butterfly.titlecase"
        Public Const lblShortIronButterflyTitleCase = "label.short.iron.butterfly.titlecase"
        Public Const lblLongIronCondorTitleCase = "label.long.iron.condor.titlecase"
        Public Const lblShortIronCondorTitleCase = "label.short.iron.condor.titlecase"
        Public Const lblOptionStrategyGuideDashDashTitleCase = "label.option.strategy.guide.dash.dash.titlecase"
        Public Const lblStrategyViewTitleCase = "label.strategy.view.titlecase"
        Public Const lblStrategyImplementationTitleCase = "label.strategy.implementation.titlecase"
        Public Const lblUpsidePotentialTitleCase = "label.upside.potential.titlecase"
        Public Const lblBreakevenPointAtExpiryTitleCase = "label.breakeven.point.at.expiry.titlecase"
        Public Const lblDownsideRiskTitleCase = "label.downside.risk.titlecase"
        Public Const lblCommentTitleCase = "label.comment.titlecase"
        Public Const lblVolatilityPricingModelTitleCase = "label.volatility.pricing.model.titlecase"
        Public Const lblPremiumTitleCase = "label.premium.titlecase"  ' Option Analysis Graph
        Public Const lblPremiumChart20TitleCase = "label.premium.chart.20.titlecase"
        Public Const lblPremiumChart80TitleCase = "label.premium.chart.80.titlecase"
        Public Const lblModelTitleCase = "label.model.titlecase"
        Public Const lblStrikePriceTitleCase = "label.strike.price.titlecase"
        Public Const lblMidpointTitleCase = "label.midpoint.titlecase"
        Public Const lblVolatilityAbbrPeriodTitleCase = "label.volatility.abbr.period.titlecase" ' Pricing
        Public Const lblCurrentTitleCase = "label.current.titlecase"
        Public Const lblModifiedTitleCase = "label.modified.titlecase"
        Public Const lblAllUpperCase = "label.all.uppercase"

        '-- market analysis
        Public Const lblSummaryTitleCase = "label.summary.titlecase"

        '-- risk tows
        Public Const lblAllCustomersUpperCaseTitleCase = "label.all.customers.uppercase.titlecase"
        Public Const lblAllMonthsUpperCaseTitleCase = "label.all.months.uppercase.titlecase"
        Public Const lblAllTenorsUpperCaseTitleCase = "label.all.tenors.uppercase.titlecase"

        Public Const lblSpotTradingTitleCase = "label.spot.trading.titlecase"
        Public Const lblOptionsTradingTitleCase = "label.options.trading.titlecase"

        '-- menu Tools
        Public Const lblTradingTitleCase = "label.trading.titlecase"
        Public Const lblRiskManagementTitleCase = "label.risk.management.titlecase"
        Public Const lblOptionsToolsTitleCase = "label.options.tools.titlecase"
        Public Const lblCustomerAdministrationTitleCase = "label.customer.administration.titlecase"

        '- Actions
        Public Const lblBreakevenTitleCase = "label.breakeven.titlecase"
        Public Const lblResetErrorTitleCase = "action.reset.error.titlecase" ' reset button
        Public Const lblErrorStatus = "label.error.status.titlecase"
        Public Const lblNoErrors = "label.no.errors.titlecase"
        Public Const lblErrorsOccurred = "label.errors.occurred.titlecase"

        '-- toolbar
        Public Const lblBridgeTraderConnected = "label.bridge.trader.connected.titlecase"
        ''' <summary>
        ''' Connected and disconnected keys come in pairs for each server. With the lenient lookup,
        ''' a half without an entry shows nothing when the status flips to it.
        ''' </summary>
        Public Const lblBridgeTraderDisconnected = "label.bridge.trader.disconnected.titlecase"
        Public Const lblPricingServerConnected = "label.pricing.server.connected.titlecase"
        Public Const lblPricingServerDisconnected = "label.pricing.server.disconnected.titlecase"
        Public Const lblInTheMoneyBy = "label.in.the.money.by.sentencecase"
        Public Const lblOutOfTheMoneyBy = "label.out.of.the.money.by.sentencecase"

        ' -- bridge
        Public Const lblIncrement = "label.increment.titlecase"
        Public Const lblEditLotSize = "label.edit.lot.size.titlecase"
        Public Const lblOtherSettings = "label.other.settings.titlecase"
        Public Const lblLots = "lbl.lots.titlecase"
        Public Const lblLP = "lbl.lp.uppercase"
        Public Const lblLPFilled = "lbl.lp.filled.titlecase"
        Public Const lblLPOrderID = "lbl.lp.order.id.titlecase"
        Public Const lblSpot = "lbl.spot"
        Public Const lblOption = "lbl.option"
        Public Const lblTradingStrategiesAsOfClose = "lbl.tradingstrategiesasofclose"

        '-- menus
        Public Const menuFile = "menu.file"
        ''' <summary>
        ''' Menu captions, mostly beginning 'menu.'. A submenu key extends its parent's key by one
        ''' or more segments, as 'menu.file' and 'menu.file.save.as' show.
        ''' </summary>
        Public Const menuFileNew = "menu.file.new"
        Public Const menuFileOpen = "menu.file.open"
        Public Const menuFileSave = "menu.file.save"
        Public Const menuFileSaveAs = "menu.file.save.as"
        Public Const menuFileLogout = "menu.file.logout"
        Public Const menuFileExit = "menu.file.exit"
        Public Const menuFileDefaultWorkspace = "menu.file.default.workspace"
        Public Const menuFileRecentWorkspaces = "menu.file.recent.workspaces" ' Vanilla has combined Open and Recent, 
        Public Const menuFileCloseWorkspace = "menu.file.close.workspace"

        '-- grid
        Public Const menuGridAddRow = "menu.grid.add.row"
        Public Const menuGridDeleteRow = "menu.grid.delete.row"
        Public Const menuGridView = "menu.grid.view"

        '-- Tools
        Public Const menuTools = "menu.tools"
        Public Const menuToolsCalculator = "menu.tools.calculator"
        Public Const menuToolsMargin = "menu.tools.margin"
        Public Const menuToolsModel = "menu.tools.model"
        Public Const menuToolsRiskManager = "menu.tools.risk.manager"
        Public Const menuToolsStrategyOptimizerBeta = "menu.tools.strategy.optimizer.beta"

        '-- Preferences: hat attribute sub menu to an item on a toolbar as per our usual style.
        Public Const menuPreferences = "menu.preferences"

        ' -- window menu
        Public Const menuWindow = "menu.window"
        ''' <summary>
        ''' menuWindowCloseAll holds 'menu.window.close.all', distinct from the docking menu's
        ''' menuCloseAll further down, so the two can carry different wording.
        ''' </summary>
        Public Const menuWindowCloseAll = "menu.window.close.all"
        Public Const menuWindowShowAll = "menu.window.show.all"
        Public Const menuWindowHideAll = "menu.window.hide.all"
        Public Const menuWindows = "menu.windows"

        '---
        Public Const menuWindowArrange = "menu.window.arrange"
        Public Const menuWindowCascade = "menu.window.cascade"
        Public Const menuWindowHorizontal = "menu.window.horizontal"
        Public Const menuWindowVertical = "menu.window.vertical"
        '---
        Public Const menuHelp = "menu.help"

        ' Help    
        Public Const menuHelpOpenLogsDirectory = "menu.help.open.logs.directory.titlecase"
        Public Const menuHelpTradeStationHelp = "menu.help.tradestation.help.titlecase"

        ' menuwindow
        Public Const menuHistoricalQuotes = "menu.historical.quotes"
        Public Const menuHistoricalQuotesCash = "menu.historical.quotes.cash"
        Public Const menuHistoricalQuotesOptions = "menu.historical.quotes.options"

        ' added
        Public Const menuTrading = "menu.trading"
        Public Const menuTradingQuotes = "menu.trading.quotes"
        Public Const menuTradingAdjustments = "menu.trading.adjustments"
        Public Const menuTradingSettings = "menu.trading.settings"


        '-- cash quotes pages
        Public Const menuCashQuoteExpanded = "menu.cash.quote.expanded"
        Public Const menuCashQuoteCondensed = "menu.cash.quote.condensed"
        Public Const menuCashQuoteCondensedSpot = "menu.cash.quote.condensed.spot"
        Public Const menuCashQuoteCondensedCFD = "menu.cash.quote.condensed.cfd"
        Public Const menuCashQuoteCondensedOptions = "menu.cash.quote.condensed.options"
        Public Const menuCashQuoteCondensedNew = "menu.cash.quote.condensed.new"

        Public Const menuCashQuoteCondAdd = "menu.cash.quote.cond.add"
        Public Const menuCashQuoteCondDelete = "menu.cash.quote.cond.delete"

        '-- option quote
        Public Const menuOptionQuotes = "menu.option.quotes"
        Public Const menuOptionQuotesSheet = "menu.option.quotes.sheet"
        Public Const menuOptionMap = "menu.option.map"
        ' account
        Public Const menuAccount = "menu.account"
        Public Const menuAccountOpenPositions = "menu.account.open.positions"
        Public Const menuAccountGroupOpenPositions = "menu.account.group.open.positions"
        Public Const menuAccountSummary = "menu.account.summary"
        Public Const menuAccountOptionsSummary = "menu.account.options.summary"
        Public Const menuAccountClosedCancelledPositions = "menu.account.closed.cancelled.positions"
        Public Const menuAccounts = "menu.accounts"

        Public Const menuAccountFormView = "menu.account.form.view"
        Public Const menuAccountGridView = "menu.account.grid.view"

        Public Const menuAccountCutLossAllOrders = "menu.account.cut.loss.all.orders"
        Public Const menuAccountCutLossLastOrder = "menu.account.cut.loss.last.order"

        ' order
        Public Const menuOrder = "menu.order"

        '-- charts
        Public Const menuCharts = "menu.charts"

        '-- Reports 
        Public Const menuReports = "menu.reports"
        Public Const menuReportContractSpec = "menu.report.contract.spec"
        Public Const menuReportsSearch = "menu.reports.search"

        ' view 
        Public Const menuView = "menu.view"

        ' view toolbars 
        Public Const menuViewToolbars = "menu.view.toolbars"
        ''' <summary>
        ''' Toolbar visibility keys extend 'menu.view.toolbars.'. menuViewToolbarTools and the
        ''' trading entries below use the same stem despite the singular 'Toolbar' in their names.
        ''' </summary>
        Public Const menuViewToolbarsFile = "menu.view.toolbars.file"
        Public Const menuViewToolbarsCharts = "menu.view.toolbars.charts"
        Public Const menuViewToolbarsContractSpec = "menu.view.toolbars.contract.spec"
        Public Const menuViewToolbarsAcc = "menu.view.toolbars.acc"
        Public Const menuViewToolbarsOrder = "menu.view.toolbars.orders"
        Public Const menuViewToolbarsQuotes = "menu.view.toolbars.quotes"
        Public Const menuViewToolbarsReports = "menu.view.toolbars.reports"
        Public Const menuViewToolbarsHistory = "menu.view.toolbars.history"
        Public Const menuViewToolbarsDealer = "menu.view.toolbars.dealer"

        ' view toolbars Tools
        Public Const menuViewToolbarTools = "menu.view.toolbars.tools"

        ' view toolbars Trading
        Public Const menuViewToolbarCustomize = "menu.view.toolbars.customize"
        Public Const menuViewToolbarAdjustments = "menu.view.toolbars.adjustments"
        Public Const menuViewToolbarSettings = "menu.view.toolbars.settings"
        Public Const menuViewToolbarDealFlow = "menu.view.toolbars.dealflow"

        ' dealer menu
        Public Const menuDealer = "menu.dealer"
        Public Const menuDealerCashSummary = "menu.dealer.cash.summary"
        Public Const menuDealerConfigurations = "menu.dealer.configurations"
        Public Const menuDealerRoutes = "menu.dealer.routes"
        Public Const menuDealerOptionSummary = "menu.dealer.option.summary"
        Public Const menuDealerDealFeed = "menu.dealer.deal.feed"
        Public Const menuDealerOptionMatrix = "menu.dealer.option.matrix"


        Public Const menuDealFlow = "menu.dealflow"

        '-- charts (chart-specific menu)
        Public Const menuChartProduct = "menu.chart.product"
        Public Const menuChartStudies = "menu.chart.studies"
        Public Const menuChartTimeScale = "menu.chart.time.scale"
        Public Const menuChartTimeScaleTicks = "menu.chart.time.scale.ticks"
        ''' <summary>
        ''' Time-scale keys spell the count and unit as segments, such as '1.min' and '4.hours'; a
        ''' new scale needs its own constant and resource entry.
        ''' </summary>
        Public Const menuChartTimeScale1Min = "menu.chart.time.scale.1.min"
        Public Const menuChartTimeScale5Min = "menu.chart.time.scale.5.min"
        Public Const menuChartTimeScale10Min = "menu.chart.time.scale.10.min"
        Public Const menuChartTimeScale15Min = "menu.chart.time.scale.15.min"
        Public Const menuChartTimeScale30Min = "menu.chart.time.scale.30.min"
        Public Const menuChartTimeScale1Hours = "menu.chart.time.scale.1.hours"
        Public Const menuChartTimeScale2Hours = "menu.chart.time.scale.2.hours"
        Public Const menuChartTimeScale4Hours = "menu.chart.time.scale.4.hours"
        Public Const menuChartTimeScale8Hours = "menu.chart.time.scale.8.hours"
        Public Const menuChartTimeScaleDaily = "menu.chart.time.scale.daily"
        Public Const menuChartTimeScaleWeekly = "menu.chart.time.scale.weekly"
        Public Const menuChartTimeScaleMonthly = "menu.chart.time.scale.monthly"
        Public Const menuChartPriceStudies = "menu.chart.prices.studies"
        Public Const menuChartTechnicalStudies = "menu.chart.technical.studies"

        Public Const menuChartBollingerBands = "menu.chart.bollenger.bands"
        Public Const menuChartEnvelope = "menu.chart.envelope"
        Public Const menuChartExpMovAvg = "menu.chart.exp.mov.avg"
        Public Const menuChartMedianPrice = "menu.chart.median.price"
        Public Const menuChartSimpleMovAvg = "menu.chart.simple.mov.avg"
        Public Const menuChartTriangularMovAvg = "menu.chart.triangular.mov.avg"
        Public Const menuChartTypicalPrice = "menu.chart.typical.price"
        Public Const menuChartWeightedClose = "menu.chart.weighted.close"
        Public Const menuChartWeightedMovAvg = "menu.chart.weighted.mov.avg"
        Public Const menuChartAccumulationDist = "menu.chart.accumulation.dist"
        Public Const menuChartAverageTrueRange = "menu.chart.average.true.range"
        Public Const menuChartChaikinOscillator = "menu.chart.chaikin.oscillator"
        Public Const menuChartCommodityChannelIndex = "menu.chart.commodity.channel.index"
        Public Const menuChartDetrendedPriceOscillator = "menu.chart.detrended.price.oscillator"
        Public Const menuChartEaseOfMovement = "menu.chart.ease.of.movement"
        Public Const menuChartMovAvgConvergence = "menu.chart.mov.avg.convergence"
        Public Const menuChartMassIndex = "menu.chart.mass.index"
        Public Const menuChartMomentum = "menu.chart.momentum"
        Public Const menuChartMoneyFlowIndex = "menu.chart.money.flow.index"
        Public Const menuChartNegativeVolumeIndex = "menu.chart.negative.volume.index"
        Public Const menuChartOnBalanceVolumne = "menu.chart.on.balance.volumne"
        Public Const menuChartPercentualRangeOfChange = "menu.chart.percentual.range.of.change"
        Public Const menuChartPerformance = "menu.chart.performance"
        Public Const menuChartPositiveVolumeIndex = "menu.chart.positive.volume.index"
        Public Const menuChartpriceAndVolumeTrend = "menu.chart.price.and.volume.trend"
        Public Const menuChartRateOfChange = "menu.chart.rate.of.change"
        Public Const menuChartRelativeStengthIndex = "menu.chart.relative.stength.index"
        Public Const menuChartStandardDeviation = "menu.chart.standard.deviation"
        Public Const menuChartLanesStochastics = "menu.chart.lanes.stochastics"
        Public Const menuChartTRIS = "menu.chart.trix"
        Public Const menuChartVerticalHorizontalFilter = "menu.chart.vertical.horizontal.filter"
        Public Const menuChartVolatilityChaikin = "menu.chart.volatility.chaikin"
        Public Const menuChartVolume = "menu.chart.volume"
        Public Const menuChartVolumeOscillator = "menu.chart.volume.oscillator"
        Public Const menuChartWilliamsR = "menu.chart.williams.r"

        ''' <summary>
        ''' Each key here is a key from the group above with '.case' appended, e.g.
        ''' 'menu.chart.momentum' and 'menu.chart.momentum.case'. They are separate resource
        ''' entries, so changing the text of one form does not change the other.
        ''' </summary>
        Public Const menuChartBollingerBandsCase = "menu.chart.bollenger.bands.case"
        Public Const menuChartEnvelopeCase = "menu.chart.envelope.case"
        Public Const menuChartExpMovAvgCase = "menu.chart.exp.mov.avg.case"
        Public Const menuChartMedianPriceCase = "menu.chart.median.price.case"
        Public Const menuChartSimpleMovAvgCase = "menu.chart.simple.mov.avg.case"
        Public Const menuChartTriangularMovAvgCase = "menu.chart.triangular.mov.avg.case"
        Public Const menuChartTypicalPriceCase = "menu.chart.typical.price.case"
        Public Const menuChartWeightedCloseCase = "menu.chart.weighted.close.case"
        Public Const menuChartWeightedMovAvgCase = "menu.chart.weighted.mov.avg.case"
        Public Const menuChartAccumulationDistCase = "menu.chart.accumulation.dist.case"
        Public Const menuChartAverageTrueRangeCase = "menu.chart.average.true.range.case"
        Public Const menuChartChaikinOscillatorCase = "menu.chart.chaikin.oscillator.case"
        Public Const menuChartCommodityChannelIndexCase = "menu.chart.commodity.channel.index.case"
        Public Const menuChartDetrendedPriceOscillatorCase = "menu.chart.detrended.price.oscillator.case"
        Public Const menuChartEaseOfMovementCase = "menu.chart.ease.of.movement.case"
        Public Const menuChartMovAvgConvergenceCase = "menu.chart.mov.avg.convergence.case"
        Public Const menuChartMassIndexCase = "menu.chart.mass.index.case"
        Public Const menuChartMomentumCase = "menu.chart.momentum.case"
        Public Const menuChartMoneyFlowIndexCase = "menu.chart.money.flow.index.case"
        Public Const menuChartNegativeVolumeIndexCase = "menu.chart.negative.volume.index.case"
        Public Const menuChartOnBalanceVolumneCase = "menu.chart.on.balance.volumne.case"
        Public Const menuChartPercentualRangeOfChangeCase = "menu.chart.percentual.range.of.change.case"
        Public Const menuChartPerformanceCase = "menu.chart.performance.case"
        Public Const menuChartPositiveVolumeIndexCase = "menu.chart.positive.volume.index.case"
        Public Const menuChartpriceAndVolumeTrendCase = "menu.chart.price.and.volume.trend.case"
        Public Const menuChartRateOfChangeCase = "menu.chart.rate.of.change.case"
        Public Const menuChartRelativeStengthIndexCase = "menu.chart.relative.stength.index.case"
        Public Const menuChartStandardDeviationCase = "menu.chart.standard.deviation.case"
        Public Const menuChartLanesStochasticsCase = "menu.chart.lanes.stochastics.case"
        Public Const menuChartTRISCase = "menu.chart.trix.case"
        Public Const menuChartVerticalHorizontalFilterCase = "menu.chart.vertical.horizontal.filter.case"
        Public Const menuChartVolatilityChaikinCase = "menu.chart.volatility.chaikin.case"
        Public Const menuChartVolumeCase = "menu.chart.volume.case"
        Public Const menuChartVolumeOscillatorCase = "menu.chart.volume.oscillator.case"
        Public Const menuChartWilliamsRCase = "menu.chart.williams.r.case"

        Public Const menuChartTools = "menu.chart.tools"
        Public Const menuChartOptions = "menu.chart.options"
        Public Const menuChartCorssHairs = "menu.chart.crosshairs"
        Public Const menuChartLegendBox = "menu.chart.legendbox"
        Public Const menuChartPointLables = "menu.chart.point.labels"
        Public Const menuChartPrint = "menu.chart.print"
        Public Const menuChartPageSetup = "menu.chart.page.setup"
        Public Const menuChartPrintPreview = "menu.chart.print.preview"
        Public Const menuChartZoom = "menu.chart.zoom"
        Public Const menuChartDrawingFeatures = "menu.chart.drawing.features"
        Public Const menuChartFibonacciArcs = "menu.chart.fibonacci.arcs"
        Public Const menuChartFibonacciFan = "menu.chart.fibonacci.fan"
        Public Const menuChartFibonacciRetracement = "menu.chart.fibonacci.retracement"
        Public Const menuChartFibonacciTimeZones = "menu.chart.fibonacci.time.zones"
        Public Const menuChartGannFan = "menu.chart.gann.fan"
        Public Const menuChartMeanTironeLevels = "menu.chart.mean.tirone.levels"
        Public Const menuChartMidpointTironeLevels = "menu.chart.midpoint.tirone.levels"
        Public Const menuChartQuadrantLines = "menu.chart.quadrant.lines"
        Public Const menuChartSpeedResistanceLines = "menu.chart.speed.resistance.lines"
        Public Const menuChartTrendLine = "menu.chart.trend.line"
        Public Const menuChartEditBars = "menu.chart.edit.bars"
        Public Const menuChartCopy = "menu.chart.copy"
        Public Const menuChartCopyBitmap = "menu.chart.copy.bitmap"
        Public Const menuChartCopyMetafile = "menu.chart.copy.metafile"
        Public Const menuChartCopyText = "menu.chart.copy.text"
        Public Const menuChartPalette = "menu.chart.palette"
        Public Const menuChartPaletteDefault = "menu.chart.palette.default"
        Public Const menuChartPaletteNatureSky = "menu.chart.palette.nature.sky"
        Public Const menuChartPaletteEarthTones = "menu.chart.palette.earth.tones"
        Public Const menuChartPaletteModernBusiness = "menu.chart.palette.modern.business"
        Public Const menuChartPalettePastels = "menu.chart.palette.pastels"
        Public Const menuChartPaletteMesa = "menu.chart.palette.mesa"
        Public Const menuChartPaletteNatureAventure = "menu.chart.palette.nature.aventure"
        Public Const menuChartPaletteClassic = "menu.chart.palette.classic"
        Public Const menuChartPaletteHighContrast = "menu.chart.palette.high.contrast"
        Public Const menuChartPaletteVivid = "menu.chart.palette.vivid"
        Public Const menuChartFont = "menu.chart.font"
        Public Const menuChartColor = "menu.chart.color"
        Public Const menuChartRemoveAll = "menu.chart.remove.all"


        '-- charts preferences (gets moved to preferences context menu
        Public Const menuChartShowPriceAs = "menu.chart.show.price.as"
        Public Const menuChartShowPriceAsLine = "menu.chart.show.price.as.line"
        Public Const menuChartShowPriceAsCandleStick = "menu.chart.show.price.as.candlestick"
        Public Const menuChartShowPriceAsHighLowClose = "menu.chart.show.price.as.high.low.close"
        Public Const menuChartShowPriceAsOpenHighLowClose = "menu.chart.show.price.as.open.high.low.close"
        Public Const menuChartShowMenu = "menu.chart.show.menu"
        Public Const menuChartTicks = "menu.chart.ticks"

        ' customize
        Public Const menuCustomize = "menu.customize"
        Public Const menuCustomizeDisplay = "menu.customize.display"
        Public Const menuCustomizeLanguage = "menu.customize.language"
        Public Const menuCustomizeProfiles = "menu.customize.profiles"
        Public Const menuCustomizeTradingDefaults = "menu.customize.trading.defaults"

        ' context menu
        Public Const menuAdd = "menu.add"
        Public Const menuDelete = "menu.delete"
        Public Const menuEdit = "menu.edit"

        '-- alerts
        Public Const menuAlerts = "menu.alerts"
        Public Const menuAddAlert = "menu.add.alert"

        ' open position context menu
        Public Const menuOpenPositionChange = "menu.open.position.change"
        Public Const menuOpenPositionCancel = "menu.open.position.cancel"
        Public Const menuOpenPositionClose = "menu.open.position.close"
        Public Const menuOpenPositionCloseCancellSelectedOrders = "menu.open.position.close.cancel.selected.orders"

        '-- create order
        Public Const menuCreateOrder = "menu.create.order"

        '-- tab menus
        Public Const menuNewTab = "menu.new.tab"
        Public Const menuEditActiveTabTitle = "menu.edit.active.tab.title"
        Public Const menuCloseActiveTab = "menu.close.active.tab"

        '---
        '-- dock menus
        Public Const menuCloseActiveDockWindow = "menu.window.close.active.window"
        Public Const menuWindowNavigate = "menu.window.navigate"

        ' Floating
        Public Const menuFloating = "dock.context.menu.floating"
        ''' <summary>
        ''' Although named menu*, these keys start with 'dock.context.menu.'. menuCloseAll here
        ''' holds 'dock.context.menu.close.all', a different entry from menuWindowCloseAll's key.
        ''' </summary>
        Public Const menuDockable = "dock.context.menu.dockable"
        Public Const menuTabbedDocument = "dock.context.menu.tabbed.document"
        Public Const menuAutoHide = "dock.context.menu.auto.hide"
        Public Const menuClose = "dock.context.menu.close"
        Public Const menuCloseAllButThis = "dock.context.menu.close.all.but.this"
        Public Const menuCloseAll = "dock.context.menu.close.all"
        Public Const menuHide = "dock.context.menu.hide"
        '--
        Public Const menuNewHorizontalTabGroup = "dock.context.menu.new.horizontal.tab.group"
        Public Const menuNewVerticalTabGroup = "dock.context.menu.new.vertical.tab.group"

        Public Const menuEditActiveDockWindowTitle = "menu.edit.active.dock.window.title"
        ' --
        ' Rich Text Box
        Public Const menuSelectAll = "menu.select.all"
        Public Const menuCopy = "menu.copy"

        ' chat
        Public Const menuChat = "menu.chat"

        '-- month view 
        Public Const menuShowChart = "menu.show.chart.titlecase"
        ''' <summary>
        ''' Month-view chart keys spell the period out in words ('one.minute', 'fifteen.minutes'),
        ''' unlike the numeric time-scale keys above; the two sets are separate entries.
        ''' </summary>
        Public Const menuShowChartTicks = "menu.show.chart.ticks.titlecase"
        Public Const menuShowChartOneMinute = "menu.show.chart.one.minute.titlecase"
        Public Const menuShowChartTwoMinutes = "menu.show.chart.two.minutes.titlecase"
        Public Const menuShowChartFiveMinutes = "menu.show.chart.five.minutes.titlecase"
        Public Const menuShowChartFifteeMinutes = "menu.show.chart.fifteen.minutes.titlecase"
        Public Const menuShowChartThirtyMinutes = "menu.show.chart.thirty.minutes.titlecase"
        Public Const menuShowChartSixtyMinutes = "menu.show.chart.sixty.minutes.titlecase"
        Public Const menuShowChartDaily = "menu.show.chart.daily.titlecase"
        Public Const menuShowChartMonthly = "menu.show.chart.monthly.titlecase"

        ' chart view
        Public Const menuChartViewOpenPosPendingOrders = "menu.chart.view.open.pos.pending.orders"
        Public Const menuChartViewRealTimeDataUpdates = "menu.chart.view.real.time.data.updates"
        Public Const menuChartChartType = "menu.chart.chart.type"
        Public Const menuChartToolsDataGrid = "menu.chart.tools.data.grid"
        ' moving averages
        Public Const menuChartStudiesMovingAverages = "menu.chart.studies.moving.averages"
        ''' <summary>
        ''' The trailing 10, 50 and 200 are part of each key string, so another period would need
        ''' its own constant and resource entry.
        ''' </summary>
        Public Const menuChartStudiesSimpleMovingAverage10 = "menu.chart.studies.simple.moving.average.10"
        Public Const menuChartStudiesSimpleMovingAverage50 = "menu.chart.studies.simple.moving.average.50"
        Public Const menuChartStudiesSimpleMovingAverage200 = "menu.chart.studies.simple.moving.average.200"


        ' spot >  chart
        Public Const menuChartPlaceSpotMarketOrder = "menu.chart.place.spot.market.order"
        Public Const menuChartPlaceSpotLimitOrder = "menu.chart.place.spot.limit.order"
        Public Const menuChartPlaceOptionOrder = "menu.chart.place.option.order"

        '-- pricing tools
        Public Const menuToolsSymbolFinderTitleCase = "menu.tools.symbol.finder.titlecase"
        Public Const menuToolsCloseActiveTabTitleCase = "menu.tools.close.active.tab.titlecase"

        Public Const menuAutoQuant = "menu.autoquant"

        Public Const menuOptionQuantFX = "menu.optionquantfx"

        '-- months
        Public Const monthJan = "month.jan"
        ''' <summary>
        ''' Short month keys read by GetMonthAbrevName, one per month in calendar order starting
        ''' with monthJan just above. Changing one of these strings changes what that method returns
        ''' for the matching number.
        ''' </summary>
        Public Const monthFeb = "month.feb"
        Public Const monthMar = "month.mar"
        Public Const monthApr = "month.apr"
        Public Const monthMay = "month.may"
        Public Const monthJun = "month.jun"
        Public Const monthJul = "month.jul"
        Public Const monthAug = "month.aug"
        Public Const monthSep = "month.sep"
        Public Const monthOct = "month.oct"
        Public Const monthNov = "month.nov"
        Public Const monthDec = "month.dec"

        ''' <summary>
        ''' Full month keys read by GetMonthName. There is no full-name constant for May;
        ''' GetMonthName's case 5 uses monthMay from the short list.
        ''' </summary>
        Public Const monthJanuary = "month.january"
        Public Const monthFebruary = "month.february"
        Public Const monthMarch = "month.march"
        Public Const monthApril = "month.april"
        Public Const monthJune = "month.june"
        Public Const monthJuly = "month.july"
        Public Const monthAugust = "month.august"
        Public Const monthSeptember = "month.september"
        Public Const monthOctober = "month.october"
        Public Const monthNovember = "month.november"
        Public Const monthDecember = "month.december"

        '-- Connection status
        Public Const statusConnected = "status.connected"
        Public Const statusConnecting = "status.connecting"
        Public Const statusDisconnected = "status.disconnected"
        Public Const statusGettingPrices = "status.getting.prices"
        Public Const statusInitializing = "status.initializing"
        Public Const statusLoading = "status.loading"
        Public Const statusOrderSucessCancelled = "status.order.sucess.cancelled"
        Public Const statusOrderSucessProcessed = "status.order.sucess.processed"
        Public Const statusProcessingRequest = "status.processing.request"
        Public Const statusSubscribed = "status.subscribed"
        Public Const statusTerminating = "status.terminating"
        Public Const statusUnsubscribed = "status.unsubscribed"
        Public Const statusSubscribing = "status.subscribing"
        Public Const statusLoggedIn = "status.loggedin"
        Public Const statusLoadingProducts = "status.loadingproducts"

        Public Const statusAvailable = "status.available"
        Public Const statusOffline = "status.offline"
        Public Const statusChatWorkgroupClosed = "status.chat.workgroup.closed"

        '--
        Public Const statusLPUp = "status.lp.up"
        Public Const statusLPDown = "status.lp.down"
        Public Const statusLPOn = "status.lp.on"
        Public Const statusLPOff = "status.lp.off"

        '-- titles
        Public Const titleAbout = "title.about"
        ''' <summary>
        ''' Title keys; titleAbout, just above, is the key AboutMenu and AboutTitle read.
        ''' </summary>
        Public Const titleAbove = "title.above"
        Public Const titleAccounts = "title.accounts"
        Public Const titleAccountSummary = "title.account.summary"
        Public Const titleAlert = "title.alert"
        Public Const titleAlertNotification = "title.alert.notification"
        Public Const titleAlerts = "title.alerts"
        Public Const titleAll = "title.all"
        Public Const titleArabic = "title.arabic"

        Public Const titleBelow = "title.below"

        Public Const titleCancel = "title.cancel"
        Public Const titleCancelOrder = "title.cancel.order"
        Public Const titleCashQuotes = "title.cash.quotes"
        Public Const titleCashQuotesSpot = "title.cash.quotes.spot"
        Public Const titleCashQuotesCFD = "title.cash.quotes.cfd"
        Public Const titleCashQuotesOptions = "title.cash.quotes.options"
        Public Const titleChartQuoteDisclaimer = "title.chart.quotes.disclaimer"
        Public Const titleChartStation = "title.chart.station"
        Public Const titleChinese = "title.chinese"
        Public Const titleCloseOrder = "title.close.order"
        Public Const titleClose = "title.close"
        Public Const titleChangeOrder = "title.change.order"
        Public Const titleCloseCancelledPositions = "title.close.cancelled.positions"
        Public Const titleConfigurations = "title.configurations"
        Public Const titleCustomizeDisplay = "title.customize.display"
        Public Const titleCustomerWithDots = "title.customer.with.dots"

        Public Const titleDealer = "title.dealer"
        Public Const titleDealerCashSummary = "title.dealer.cash.summary"
        Public Const titleDealerOptionSummary = "title.dealer.option.summary"
        Public Const titleDealFeedNewTransaction = "title.deal.feed.new.transaction"
        Public Const titleDealFeed = "title.deal.feed"
        Public Const titleDealerOptionMatrix = "title.dealer.option.matrix"

        Public Const titleEmployeeWithDots = "title.employee.with.dots"
        ''' <summary>
        ''' The language-title constants, such as titleEnglish, titleFrench and titleHungary, hold
        ''' the same strings as column 2 of LanguageCodes, so either source reaches the same
        ''' resource entry.
        ''' </summary>
        Public Const titleEnglish = "title.english"
        Public Const titleError = "title.error"

        Public Const titleFileOpen = "title.file.open"
        Public Const titleFrench = "title.french"

        Public Const titleGeneral = "title.general"
        Public Const titleGerman = "title.german"
        Public Const titleGroupTradingSummary = "title.group.trading.summary"
        Public Const titleHungary = "title.hungary"

        Public Const titleMultipleOrderSummary = "title.multiple.order.summary"

        Public Const titleHebrew = "title.hebrew"
        Public Const titleVietnamese = "title.vietnamese"
        Public Const titleTurkish = "title.turkish"
        Public Const titleItalian = "title.italian"
        Public Const titlePortuguese = "title.portuguese"
        Public Const titleSwedish = "title.swedish"
        Public Const titleHindi = "title.hindi"
        Public Const titleHistoricCashQuotes = "title.historic.cash.quotes"
        Public Const titleHistoricOptionQuotes = "title.historic.option.quotes"

        Public Const titleInformation = "title.information"

        Public Const titleJapanese = "title.japanese"

        Public Const titleKorean = "title.korean"

        Public Const titleLanguage = "title.language"
        Public Const titleLogon = "title.logon"

        Public Const titleMainMenu = "title.main.menu"
        Public Const titleMainMenuClassic = "title.main.menu.classic"
        Public Const titleMainMenuOffice2003 = "title.main.menu.office.2003"
        Public Const titleMainMenuOfficeXP = "title.main.menu.office.xp"
        Public Const titleMainMenuWindowsXP = "title.main.menu.windows.xp"
        Public Const titleMarginLevelStyle = "title.margin.level.style"

        Public Const titleNewWorkspace = "title.new.workspace"
        Public Const titleNotice = "title.notice"

        Public Const titleOfficeWithDots = "title.office.with.dots"
        Public Const titleOpenPositions = "title.open.positions"
        Public Const titleGroupOpenPositions = "title.group.open.positions"
        Public Const titleCreateOrder = "title.create.order"
        ''' <summary>
        ''' titleCreateOrder_ and titleCreateGroupOrder_ hold the plain keys with '._' appended, so
        ''' they are separate entries from titleCreateOrder and titleCreateGroupOrder.
        ''' </summary>
        Public Const titleCreateOrder_ = "title.create.order._"
        Public Const titleCreateGroupOrder = "title.create.group.order"
        Public Const titleCreateGroupOrder_ = "title.create.group.order._"
        Public Const titleCloseGroupOrder = "title.close.group.order"
        Public Const titleChangeGroupOrder = "title.change.group.order"

        Public Const titleOptionQuotes = "title.option.quotes"
        Public Const titleOptionQuotesSheet = "title.option.quotes.sheet"
        ''' <summary>
        ''' Twelve call and twelve put expiry-title keys, one per month, using the same three-letter
        ''' month segments as the short month keys.
        ''' </summary>
        Public Const titleOptionCallsExpiringJan = "title.option.calls.expiring.jan"
        Public Const titleOptionCallsExpiringFeb = "title.option.calls.expiring.feb"
        Public Const titleOptionCallsExpiringMar = "title.option.calls.expiring.mar"
        Public Const titleOptionCallsExpiringApr = "title.option.calls.expiring.apr"
        Public Const titleOptionCallsExpiringMay = "title.option.calls.expiring.may"
        Public Const titleOptionCallsExpiringJun = "title.option.calls.expiring.jun"
        Public Const titleOptionCallsExpiringJul = "title.option.calls.expiring.jul"
        Public Const titleOptionCallsExpiringAug = "title.option.calls.expiring.aug"
        Public Const titleOptionCallsExpiringSep = "title.option.calls.expiring.sep"
        Public Const titleOptionCallsExpiringOct = "title.option.calls.expiring.oct"
        Public Const titleOptionCallsExpiringNov = "title.option.calls.expiring.nov"
        Public Const titleOptionCallsExpiringDec = "title.option.calls.expiring.dec"
        Public Const titleOptionPutsExpiringJan = "title.option.puts.expiring.jan"
        Public Const titleOptionPutsExpiringFeb = "title.option.puts.expiring.feb"
        Public Const titleOptionPutsExpiringMar = "title.option.puts.expiring.mar"
        Public Const titleOptionPutsExpiringApr = "title.option.puts.expiring.apr"
        Public Const titleOptionPutsExpiringMay = "title.option.puts.expiring.may"
        Public Const titleOptionPutsExpiringJun = "title.option.puts.expiring.jun"
        Public Const titleOptionPutsExpiringJul = "title.option.puts.expiring.jul"
        Public Const titleOptionPutsExpiringAug = "title.option.puts.expiring.aug"
        Public Const titleOptionPutsExpiringSep = "title.option.puts.expiring.sep"
        Public Const titleOptionPutsExpiringOct = "title.option.puts.expiring.oct"
        Public Const titleOptionPutsExpiringNov = "title.option.puts.expiring.nov"
        Public Const titleOptionPutsExpiringDec = "title.option.puts.expiring.dec"
        Public Const titleOptions = "title.options"
        Public Const titleOptionsSummary = "title.options.summary"
        Public Const titleOrder = "title.order"
        Public Const titleOrderForm = "title.order.form"

        Public Const titlePleaseWait = "title.please.wait"
        Public Const titlePreferences = "title.preferences"
        Public Const titlePriceChangeAlert = "title.price.change.alert"
        Public Const titleProfiles = "title.profiles"

        Public Const titleReports = "title.reports"
        Public Const titleRoutes = "title.routes"
        Public Const titleRussian = "title.russian"

        Public Const titleSearch = "title.search"
        Public Const titleSecurityAlert = "title.security.alert"
        Public Const titleSelectBars = "title.select.bars"
        Public Const titleSound = "title.sound"
        Public Const titleSpanish = "title.spanish"
        Public Const titleStyles = "title.styles"
        Public Const titleStyleWin = "title.style.window"

        Public Const titleStyleBuySellButtons = "title.style.buy.sell.buttons"
        Public Const titleStyleGrid = "title.style.grid"
        Public Const titleStyleCashControl = "title.cash.control"
        Public Const titleStylePriceChange = "title.style.price.change"

        Public Const titleTabs = "title.tabs"
        Public Const titleTradingDefaults = "title.trading.defaults"

        Public Const titleWarning = "title.warning"
        Public Const titlePleaseConfirm = "title.please.confirm"
        Public Const titleOpenOrderReminder = "title.open.order.reminder"

        Public Const titleTabTitleEditDialog = "title.tab.title.edit.dialog"
        Public Const titleWindowTitleEditDialog = "title.window.title.edit.dialog"

        '-- Trading Views
        Public Const titleOrderView = "title.order.view"
        Public Const titleOptionMap = "title.option.map"
        Public Const titleInstrumentFinder = "title.instrument.finder"

        Public Const titleOrderConfirmed = "title.order.confirmed"

        ' chat
        Public Const titleChat = "title.chat"
        Public Const titleStyleChatControl = "title.chat.control"
        Public Const titleSubscriptionRequest = "title.subscription.request.titlecase"
        Public Const titleUnsubscriptionNotification = "title.unsubscription.notification.titlecase"

        Public Const titleChart = "title.chart.titlecase"
        ''' <summary>
        ''' titleDevLang and titleNumericLang match the 'devlang' and 'numericlang' rows of
        ''' LanguageCodes, whose column 2 points at these same keys.
        ''' </summary>
        Public Const titleDevLang = "title.devlang"
        Public Const titleNumericLang = "title.numericlang"

        Public Const titleOptionQuantTradeRecommendationsUpdated = "title.optionquantfx.trade.recommendations.updated"
    End Class

    ''' <summary>
    ''' Tooltip keys, all beginning 'ttip.'. Several names repeat Captions names; buttonApply, for
    ''' example, exists in both classes with the keys 'button.apply' and 'ttip.button.apply', so the
    ''' class qualifier decides whether a caption or a tooltip text is read.
    ''' </summary>
    Public Class Tooltips
        Public Const accountSelectorCustomer = "ttip.account.selector.customer"
        Public Const accountSelectorOffice = "ttip.account.selector.office"
        Public Const accountSelectorOfficeEmployee = "ttip.account.selector.office.employee"
        Public Const accountSelectorAdminEmployee = "ttip.account.selector.admin.employee"
        Public Const accountSelectorEmployee = "ttip.account.selector.employee"
        Public Const buttonApply = "ttip.button.apply"
        Public Const buttonSelectColor = "ttip.button.select.color"
        Public Const buttonResetToDefault = "ttip.button.reset.to.default"
        Public Const buttonSelectFont = "ttip.button.select.font"
        Public Const buttonBrowseFile = "ttip.button.browse.file"
        Public Const buttonBrowseFolder = "ttip.button.browse.folder"

        Public Const buttonOKPreferences = "ttip.button.ok.preferences"
        Public Const buttonReloadWorkspace = "ttip.button.reload.workspace"

        Public Const buttonOpenPosUpdate = "ttip.button.open.pos.update"

        Public Const buttonPlayAudio = "ttip.button.play.audio"
        ''' <summary>
        ''' cuttonStopAudio holds 'ttip.button.stop.audio', the stop counterpart to
        ''' buttonPlayAudio's key.
        ''' </summary>
        Public Const cuttonStopAudio = "ttip.button.stop.audio"
        Public Const buttonPrint = "ttip.button.print"
        Public Const buttonPrintPreview = "ttip.button.print.preview"

        Public Const buttonResetPreferences = "ttip.button.reset.preferences"
        Public Const buttonResetAllPreferences = "ttip.button.reset.all.preferences"

        Public Const flexStrikesAllowed = "ttip.flex.strikes.allowed"

        Public Const gridOptionAboveTheMoney = "ttip.grid.option.above.the.money"
        Public Const gridOptionBelowTheMoney = "ttip.grid.option.below.the.money"
        ''' <summary>
        ''' Option-matrix tooltip keys parallel the column keys for total quantity, total delta and
        ''' net quantity but carry the 'ttip.grid.' stem, so tooltip and header texts are separate
        ''' entries.
        ''' </summary>
        Public Const gridOptionMatrixTotalQty = "ttip.grid.option.matrix.total.qty"
        Public Const gridOptionMatrixTotalDelta = "ttip.grid.option.matrix.total.delta"
        Public Const gridOptionMatrixNetQty = "ttip.grid.option.matrix.net.qty"

        Public Const menuFileOpen = "ttip.menu.file.open"
        Public Const menuFileSave = "ttip.menu.file.save"

        ''' <summary>
        ''' These three duration tooltips sit beside the Captions order-duration labels with similar
        ''' names but hold 'ttip.order.' keys of their own.
        ''' </summary>
        Public Const orderGoodUntilCancel = "ttip.order.good.until.cancel"
        Public Const orderEndOfDay = "ttip.order.end.of.day"
        Public Const orderGoodToWeek = "ttip.order.good.to.week"

        Public Const stbarConnection = "ttip.stbar.connection.status"
        Public Const stbarActivityInd = "ttip.stbar.activity.indicator"
        Public Const stbarServerTimestamp = "ttip.stbar.server.timestamp"
        Public Const stbarOrderPreferenceIndicator = "ttip.stbar.order.preference.indicator"
        Public Const stbarChatStatusIndicator = "ttip.stbar.chat.status.indicator"

        Public Const toolBarButtonNew = "ttip.tool.bar.button.new"
        Public Const toolBarButtonHistoricalQuotesCash = "ttip.tool.bar.button.historical.quotes.cash"
        Public Const toolBarButtonHistoricalQuotesOptions = "ttip.tool.bar.button.historical.quotes.options"
        Public Const toolBarButtonRerportContractSpec = "ttip.tool.bar.button.report.contract.spec"
    End Class

    Public Class Keywords
    End Class

    ''' <summary>
    ''' Error-message keys. Most begin 'error.', but unknownResponse, invalidExpiration and
    ''' invalidProductRoute hold keys with other prefixes. The lookup uses each string as it is, so
    ''' search the resources for the exact text.
    ''' </summary>
    Public Class Errors

        Public Const fileNotFound = "error.file.not.found"

        Public Const cannotCancelPendingAlreadyFilled = "error.cannot.cancel.pending.already.filled"
        Public Const cannotLaunchTool = "error.cannot.launch.tool"
        Public Const cannotLoadWorkspace = "error.cannot.load.workspace"
        Public Const cannotPlaceUnmatchedCashTransaction = "error.cannot.place.unmatched.cash.transaction"
        Public Const cannotSaveWorkspace = "error.cannot.save.workspace"
        Public Const cannotSaveConfiguration = "error.cannot.save.configuration"
        Public Const cannotLoadCongifuration = "error.cannot.load.configuration"
        Public Const cannotLogout = "error.cannot.logout"
        Public Const cannotTerminate = "error.cannot.terminate"

        Public Const failureUnauthorized = "error.failure.unauthorized"
        Public Const initializationFailed = "error.initialization.failed"
        Public Const toolbarInitializationFailed = "error.toolbar.initialization.failed"
        Public Const insufficientFunds = "error.insufficient.funds"
        Public Const invalidAccountNumber = "error.invalid.account.number"
        Public Const invalidBuyPutIndicator = "error.invalid.buy.put.indicator"
        Public Const invalidOfficeNumber = "error.invalid.office.number"
        Public Const invalidCertificate = "error.invalid.certificate"
        Public Const invalidCommission = "error.invalid.commission"
        Public Const invalidCurrency = "error.invalid.currency"
        Public Const invalidDate = "error.invalid.date"
        Public Const invalidDecimals = "error.invalid.decimals"
        Public Const invalidFee = "error.invalid.fee"
        Public Const invalidLimitQtyForClose = "error.invalid.limit.qty.close"
        Public Const invalidPassword = "error.invalid.password"
        Public Const invalidPositionType = "error.invalid.position.type"
        Public Const invalidPrice = "error.invalid.price"
        Public Const invalidProtocol = "error.invalid.protocol"
        Public Const invalidQuantity = "error.invalid.quantity"
        Public Const invalidRequestedPriceRange = "error.invalid.request.price.range"
        Public Const invalidSessionLogout = "error.invalid.session.logout"
        Public Const invalidStopLimitPrice = "error.invalid.stop.limit.price"
        Public Const invalidStopQtyForClose = "error.invalid.stop.qty.close"
        Public Const invalidStrike = "error.invalid.strike"
        Public Const invalidStrikeSize = "error.invalid.strike.size"
        Public Const invalidUnitTrade = "error.invalid.unit.trade"
        Public Const invalidTraderType = "error.invalid.trader.type"
        Public Const invalidUserName = "error.invalid.user.name"
        Public Const invalidUserNamePassword = "error.invalid.user.name.password"
        Public Const invalidCalendar = "error.invalid.calendar"
        Public Const invalidVersionDownloadNew = "error.invalid.version.download.new"
        Public Const invalidInstalledFilesFolder = "error.invalid.installed.files.folder"

        Public Const requestRefused = "error.request.refused"
        Public Const invalidValue = "error.invalid.value"
        Public Const marginDeficitDiscrepency = "error.margin.deficit.discrepency"
        Public Const orderFailed = "error.order.failed"
        Public Const priceUnAvailable = "error.price.unavailable.titlecase"
        Public Const pricesFailed = "error.prices.failed"
        Public Const processRunning = "error.process.running"
        Public Const reportException = "error.report.exception"
        Public Const reportTimeout = "error.report.timeout"
        Public Const serverIsNotResponding = "error.server.is.not.responding"
        Public Const settingsUpdated = "error.settings.updated"
        Public Const tradingIsDisabled = "error.trading.is.disabled"
        Public Const technicalDificulties = "error.technical.difficulties"
        Public Const timeOut = "error.time.out"
        Public Const unknownExecutable = "error.unknown.executable"
        Public Const unknownOrderResult = "error.unknown.order.result"
        Public Const valueIsRequired = "error.value.is.required"
        Public Const valueCannotBeNegative = "error.value.cannot.be.negative"
        Public Const valueGreaterThanMaxAllowed = "error.value.greater.than.max.allowed"

        Public Const connectError = "error.connecting"
        Public Const errorParsingVersionNumber = "error.parsing.version.number"

        Public Const noLPConfigured = "error.no.lp.configured"
        Public Const txnTimeout = "error.transaction.timeout" ' no quote received from lp (price level or state) 
        Public Const txnRejectedByLP = "error.transaction.rejected.by.lp"
        Public Const providerNotConnected = "error.provider.not.connected"
        Public Const providerUnavailable = "error.provider.unavailable" ' lp is in filtered state
        Public Const cannotPlaceTradesOnMultisiteAccount = "error.cannot.place.trades.on.multisite.account" ' for INALL-2728

        Public Const authenticationErrorMessage = "error.message.authentication.error"

        Public Const registrationError = "error.registration"
        Public Const streamError = "error.stream.error"
        Public Const unhandledException = "error.unhandled.exception"

        Public Const groupChatError = "error.group.chat.error"

        Public Const invalidLotSizeUserSettingsNotApplied = "error.invalid.lot.size.user.settings.not.applied"
        Public Const failedToOpenOptionOrder = "error.failed.to.open.option.order"
        Public Const failedToOpenSpotLimitOrder = "error.failed.to.open.spot.limit.order"

        ' Risk Manager
        Public Const RiskManagerErrorReadingPositions = "error.error.reading.positions.sentencecase"
        Public Const LanguageUpdateFailed = "error.language.update.failed.sentencecase"
        Public Const StrategyNotAvailable = "error.strategy.not.available.sentencecase"
        Public Const ErrorCalculatingPosition = "error.calculating.position.sentencecase"

        Public Const unknownResponse = "response.code.unknown"

        Public Const invalidExpiration = "invalid.expiration" ' for jira# inall 5868 
        Public Const invalidProductRoute = "invalid.product.route"
        Public Const contractMismatch = "error.contract.mismatch"
    End Class

    Public Class Warnings
    End Class

    ''' <summary>
    ''' Message keys for prompts and notices. They share no single prefix:
    ''' 'do.you.want.to.cancel.this.order', 'order.was.cancelled' and keys starting 'message.' all
    ''' appear, so each must be found by its full string.
    ''' </summary>
    Public Class Messages
        ' general
        Public Const doYouWantToCancelThisOrder = "do.you.want.to.cancel.this.order"
        Public Const doYouWantToCloseCancelSelectedOrders = "do.you.want.to.close.cancel.selected.orders"
        Public Const doYouWantToResubmitBecausePriceChanged = "do.you.want.to.resubmit.cause.price.changed"
        Public Const doYouWantToSaveWorkspace = "do.you.want.to.save.workspace"
        Public Const haveYouCheckedYour = "message.have.you.checked.your"
        Public Const missingPremiumChartsLoginInfo = "message.missing.premium.charts.login.info"
        Public Const noOfferThisExpiry = "no.offer.this.expiry"
        Public Const orderWasCancelled = "order.was.cancelled"
        Public Const orderCouldntBeCancelled = "order.couldnt.be.cancelled"
        Public Const transactionsClosedDueToCutloss = "transactions.closed.due.to.cutloss"
        Public Const loginWasCancelled = "message.login.cancelled"

        Public Const additionalDetails = "message.additional.details"

        ' chat 
        Public Const allowIncomingPresenceSubscriptionRequest = "message.allow.incoming.prsence.subscription.request"
        Public Const hasRemovedYouFromTheirRoster = "message.has.removed.you.from.their.roster"

        ' Risk Manager
        Public Const RiskManagerMsgCanNotGetNumber = "message.cannotgetnumberofpositions.sentencecase"
        Public Const RiskManagerMsgReadingPositions = "message.readingpositions.sentencecase"
        Public Const RiskManagerMsgCalculatingSimulatedPositions = "message.calculatingsimulatedpositions.sentencecase"
        Public Const RiskManagerMsgCalculatingActualPositions = "message.calculatingactualpositions.sentencecase"
        Public Const RiskManagerMsgCalculatingRisk = "message.calculatingrisks.sentencecase"
        Public Const MsgColumnNotFound = "message.columnnotfound.sentencecase"
        Public Const RiskManagerMsgCouldNotHaveSimulated = "message.could.not.have.simulated.sentencecase"
        Public Const NoStrategiesAvailable = "message.no.strategies.available.sentencecase"
        Public Const SelectAtLeastOneStrategy = "message.select.at.least.one.strategy.sentencecase"

        ' Pricing Tools
        Public Const ChooseCustomerForPricingAnalysis = "message.choose.customer.pricing.analysis.titlecase"
        Public Const ChooseSymbolMonthForPricingAnalysis = "message.choose.symbol.month.pricing.analysis.titlecase"
        Public Const ChooseSymbolTenorForPricingAnalysis = "message.choose.symbol.tenor.pricing.analysis.titlecase"
        Public Const ChooseCustomerForRiskAnalysis = "message.choose.customer.risk.analysis.titlecase"
        Public Const ChooseSymbolForRiskAnalysis = "message.choose.symbol.risk.analysis.titlecase"

        ' trading view 
        Public Const ExecuteTrade = "message.execute.trade"
        Public Const ExecuteTrades = "message.execute.trades"

        ' Option Quant FX 
        Public Const optionQuantNewTradeRecommendations = "message.optionquantfx.new.trade.recommendations"
        Public Const optionQuantCheckWindow = "message.optionquantfx.check.window"
        Public Const optionQuantOpenWindow = "message.optionquantfx.open.window"
    End Class

    ''' <summary>
    ''' Keys whose resource text drives formatting rather than wording; as resources, they can hold
    ''' a different value in each language. formatListSeparator is the one BuildList reads.
    ''' </summary>
    Public Class Other
        ' ALL #1821
        Public Const decimalPlaceCharacter = "other.decimal.place.character"

        Public Const filterOpenSaveWorkspaceFile = "other.filter.open.save.workspace.file"
        Public Const filterOpenAudioFile = "other.filter.open.audio.file"
        Public Const formatDateAndTimePicker = "other.format.date.and.time.picker"

        ' ALL-1816 use a single custom date format for all option quote columns
        Public Const formatOptionDateTimePattern = "other.format.option.date.time.pattern"
        ''' <summary>
        ''' The option date and time pattern keys come in long, short, date-only and sheet variants.
        ''' Each is a separate entry whose text is read through GetValue like any caption.
        ''' </summary>
        Public Const formatOptionDateTimePatternShort = "other.format.option.date.time.pattern.short"
        Public Const formatOptionDatePattern = "other.format.option.date.pattern"
        Public Const formatOptionSheetDatePattern = "other.format.option.sheet.date.pattern"
        Public Const formatOptionSheetDatePatternHoursMinutes = "other.format.option.sheet.date.pattern.hhmm"

        ''' <summary>
        ''' Read by BuildList once for each gap between items. In the developer language, the
        ''' separator placed between items is this key string itself.
        ''' </summary>
        Public Const formatListSeparator = "other.format.list.separator"
        Public Const formatTimeSufixGMT = "other.format.time.sufix.gmt"
    End Class

    ''' <summary>
    ''' Four numbered disclaimer keys; their order lives only in the trailing number of each key.
    ''' </summary>
    Public Class Paragraph
        ' multisite disclaimer
        Public Const chartQuoteDisclaimer1 = "paragraph.chart.quote.disclaimer.1"
        Public Const chartQuoteDisclaimer2 = "paragraph.chart.quote.disclaimer.2"
        Public Const chartQuoteDisclaimer3 = "paragraph.chart.quote.disclaimer.3"
        Public Const chartQuoteDisclaimer4 = "paragraph.chart.quote.disclaimer.4"
    End Class

    ''' <summary>
    ''' Unlike the other nested classes, these constants are .NET custom numeric format strings, not
    ''' resource keys; passed to GetValue, they would be looked up as names.
    ''' </summary>
    Public Class Formats
        ''' <summary>
        ''' '0.00 %': the % multiplies by 100 and adds the culture's percent symbol, and the
        ''' culture's decimal separator is used. 0.1234 gives '12.34 %', and 0.005 gives '0.50 %'
        ''' because the leading 0 is kept.
        ''' </summary>
        Public Const percent2Decimals = "0.00 %"
        ''' <summary>
        ''' Two sections: the first serves positive numbers and zero, the second negatives, whose
        ''' literal '-' takes the place of the automatic sign. 0.05 gives '+5.00%', -0.05 gives
        ''' '-5.00%', and 0 gives '+.00%' since no digit is forced before the decimal point.
        ''' </summary>
        Public Const percent2DecimalsWithSign = "+.00%;-.00%"
        ''' <summary>
        ''' At least one integer digit and no decimals after scaling by 100: 0.456 gives '46%', 1.5
        ''' gives '150%' and 0 gives '0%'. The fraction is rounded, not cut off.
        ''' </summary>
        Public Const optionProbPercent = "##0%"
    End Class

    ''' <summary>
    ''' Keys for the strategy guide's help texts, grouped per strategy with sections such as
    ''' strategy view, implementation, upside potential, breakeven at expiry, downside risk, margin
    ''' and comment. Not every strategy has every section; the short put calendar spread group, for
    ''' example, has no breakeven or downside-risk key. Callers therefore cannot assume a full set
    ''' per strategy, and keys are looked up exactly as written.
    ''' </summary>
    Public Class Help

        ' Help text
        ' messages copied from WebTrader

        ' Strategy View Text
        Public Const ShortStrangleStrategyView = "help.shortstrangle.strategyview.sentencecase"
        Public Const ShortStrangleStrategyImplementation = "help.shortstrangle.strategyimplementation.sentencecase"
        Public Const ShortStrangleUpsidePotential = "help.shortstrangle.upsidepotential.sentencecase"
        Public Const ShortStrangleBreakevenPointAtExpiry = "help.shortstrangle.breakevenpointatexpiry.sentencecase"
        Public Const ShortStrangleDownsideRisk = "help.shortstrangle.downsiderisk.sentencecase"
        Public Const ShortStrangleMargin = "help.shortstrangle.margin.sentencecase"
        Public Const ShortStrangleComment = "help.shortstrangle.comment.sentencecase"

        ''' <summary>
        ''' Most keys here take the shape 'help.', strategy, section, '.sentencecase', as in
        ''' 'help.shortstraddle.margin.sentencecase'.
        ''' </summary>
        Public Const ShortStraddleStrategyView = "help.shortstraddle.strategyview.sentencecase"
        Public Const ShortStraddleStrategyImplementation = "help.shortstraddle.strategyimplementation.sentencecase"
        Public Const ShortStraddleUpsidePotential = "help.shortstraddle.upsidepotential.sentencecase"
        Public Const ShortStraddleBreakevenPointAtExpiry = "help.shortstraddle.breakevenpointatexpiry.sentencecase"
        Public Const ShortStraddleDownsideRisk = "help.shortstraddle.downsiderisk.sentencecase"
        Public Const ShortStraddleMargin = "help.shortstraddle.margin.sentencecase"
        Public Const ShortStraddleComment = "help.shortstraddle.comment.sentencecase"

        Public Const ShortPutCalendarSpreadStrategyView = "help.shortputcalendarspread.strategyview.sentencecase"
        Public Const ShortPutCalendarSpreadStrategyImplementation = "help.shortputcalendarspread.strategyimplementation.sentencecase"
        Public Const ShortPutCalendarSpreadUpsidePotential = "help.shortputcalendarspread.upsidepotential.sentencecase"
        Public Const ShortPutCalendarSpreadMargin = "help.shortputcalendarspread.margin.sentencecase"
        Public Const ShortPutCalendarSpreadComment = "help.shortputcalendarspread.comment.sentencecase"

        Public Const ShortCallCalendarSpreadStrategyView = "help.shortcallcalendarspread.strategyview.sentencecase"
        Public Const ShortCallCalendarSpreadStrategyImplementation = "help.shortcallcalendarspread.strategyimplementation.sentencecase"
        Public Const ShortCallCalendarSpreadUpsidePotential = "help.txt.shortcallcalendarspread.upsidepotential.sentencecase"
        Public Const ShortCallCalendarSpreadMargin = "help.shortcallcalendarspread.margin.sentencecase"
        Public Const ShortCallCalendarSpreadComment = "help.shortcallcalendarspread.comment.sentencecase"

        Public Const ShortPutSpreadStrategyView = "help.shortputspread.strategyview.sentencecase"
        Public Const ShortPutSpreadStrategyImplementation = "help.shortputspread.strategyimplementation.sentencecase"
        Public Const ShortPutSpreadUpsidePotential = "help.shortputspread.upsidepotential.sentencecase"
        Public Const ShortPutSpreadDownsideRisk = "help.shortputspread.downsiderisk.sentencecase"
        Public Const ShortPutSpreadRiskComment = "help.shortputspread.comment.sentencecase"

        Public Const ShortCallSpreadStrategyView = "help.shortcallspread.strategyview.sentencecase"
        Public Const ShortCallSpreadStrategyImplementation = "helpt.shortcallspread.strategyimplementation.sentencecase"
        Public Const ShortCallSpreadUpsidePotential = "help.shortcallspread.upsidepotential.sentencecase"
        Public Const ShortCallSpreadDownsideRisk = "help.shortcallspread.downsiderisk.sentencecase"
        Public Const ShortCallSpreadRiskComment = "help.shortcallspread.comment.sentencecase"

        Public Const ShortPutUnlimitedRiskStrategyView = "help.shortputlunlimitedrisk.strategyview.sentencecase"
        Public Const ShortPutUnlimitedRiskStrategyImplementation = "help.shortputunlimitedrisk.strategyimplementation.sentencecase"
        Public Const ShortPutUnlimitedRiskUpsidePotential = "help.shortputunlimitedrisk.upsidepotential.sentencecase"
        Public Const ShortPutUnlimitedRiskBreakevenPointAtExpiry = "help.shortputunlimitedrisk.breakevenpointatexpiry.sentencecase"
        Public Const ShortPutUnlimitedRiskDownsideRisk = "help.shortputunlimitedrisk.downsiderisk.sentencecase"
        Public Const ShortPutUnlimitedRiskMargin = "help.shortputunlimitedrisk.margin.sentencecase"
        Public Const ShortPutUnlimitedRiskComment = "help.shortputunlimitedrisk.comment.sentencecase"

        Public Const ShortCallUnlimitedRiskStrategyView = "help.shortcallunlimitedrisk.strategyview.sentencecase"
        Public Const ShortCallUnlimitedRiskStrategyImplementation = "help.shortcallunlimitedrisk.strategyimplementation.sentencecase"
        Public Const ShortCallUnlimitedRiskUpsidePotential = "help.shortcallunlimitedrisk.upsidepotential.sentencecase"
        Public Const ShortCallUnlimitedRiskBreakevenPointAtExpiry = "help.shortcallunlimitedrisk.breakevenpointatexpiry.sentencecase"
        Public Const ShortCallUnlimitedRiskDownsideRisk = "help.shortcallunlimitedrisk.downsiderisk.sentencecase"
        Public Const ShortCallUnlimitedRiskMargin = "help.shortcallunlimitedrisk.margin.sentencecase"
        Public Const ShortCallUnlimitedRiskComment = "help.shortcallunlimitedrisk.comment.sentencecase"

        Public Const LongStrangleStrategyView = "help.longstrangle.strategyview.sentencecase"
        Public Const LongStrangleStrategyImplementation = "help.longstrangle.strategyimplementation.sentencecase"
        Public Const LongStrangleUpsidePotential = "help.longstrangle.upsidepotential.sentencecase"
        Public Const LongStrangleBreakevenPointAtExpiry = "help.longstrangle.breakevenpointatexpiry.sentencecase"
        Public Const LongStrangleDownsideRisk = "help.longstrangle.downsiderisk.sentencecase"
        Public Const LongStrangleMargin = "help.longstrangle.margin.sentencecase"
        Public Const LongStrangleComment = "help.longstrangle.comment.sentencecase"

        Public Const LongStraddleStrategyView = "help.longstraddle.strategyview.sentencecase"
        Public Const LongStraddleStrategyImplementation = "help.longstraddle.strategyimplementation.sentencecase"
        Public Const LongStraddleUpsidePotential = "help.longstraddle.upsidepotential.sentencecase"
        Public Const LongStraddleBreakevenPointAtExpiry = "help.longstraddle.breakevenpointatexpiry.sentencecase"
        Public Const LongStraddleDownsideRisk = "help.longstraddle.downsiderisk.sentencecase"
        Public Const LongStraddleMargin = "help.longstraddle.margin.sentencecase"
        Public Const LongStraddleComment = "help.longstraddle.comment.sentencecase"

        Public Const LongPutCalendarSpreadStrategyView = "help.longputlcalendarspread.strategyview.sentencecase"
        Public Const LongPutCalendarSpreadStrategyImplementation = "help.longputcalendarspread.strategyimplementation.sentencecase"
        Public Const LongPutCalendarSpreadUpsidePotential = "help.longputcalendarspread.upsidepotential.sentencecase"
        Public Const LongPutCalendarSpreadBreakevenPointAtExpiry = "help.longputcalendarspread.breakevenpointatexpiry.sentencecase"
        Public Const LongPutCalendarSpreadDownsideRisk = "help.longputcalendarspread.downsiderisk.sentencecase"
        Public Const LongPutCalendarSpreadMargin = "help.longputcalendarspread.margin.sentencecase"
        Public Const LongPutCalendarSpreadComment = "help.longputcalendarspread.comment.sentencecase"

        Public Const LongCallCalendarSpreadStrategyView = "help.longcallcalendarspread.strategyview.sentencecase"
        Public Const LongCallCalendarSpreadStrategyImplementation = "help.longcallcalendarspread.strategyimplementation.sentencecase"
        Public Const LongCallCalendarSpreadUpsidePotential = "help.longcallcalendarspread.upsidepotential.sentencecase"
        Public Const LongCallCalendarSpreadBreakevenPointAtExpiry = "help.longcallcalendarspread.breakevenpointatexpiry.sentencecase"
        Public Const LongCallCalendarSpreadComment = "help.longcallcalendarspread.comment.sentencecase"

        Public Const LongPutSpreadStrategyView = "help.longputspread.strategyview.sentencecase"
        Public Const LongPutSpreadStrategyImplementation = "help.longputspread.strategyimplementation.sentencecase"
        Public Const LongPutSpreadUpsidePotential = "help.longputspread.upsidepotential.sentencecase"
        Public Const LongPutSpreadDownsideRisk = "help.longputspread.downsiderisk.sentencecase"
        Public Const LongSpreadPutComment = "help.longputspread.comment.sentencecase"
        ''' <summary>
        ''' StrategyGuideSite is the only key here outside the strategy-and-section pattern, though
        ''' it sits among the long put spread keys.
        ''' </summary>
        Public Const StrategyGuideSite = "help.strategy.guide.site"

        Public Const LongCallSpreadStrategyView = "help.longcallspread.strategyview.sentencecase"
        Public Const LongCallSpreadStrategyImplementation = "help.longcallspread.strategyimplementation.sentencecase"
        Public Const LongCallSpreadUpsidePotential = "help.longcallspread.upsidepotential.sentencecase"
        Public Const LongCallSpreadDownsideRisk = "help.longcallspread.downsiderisk.sentencecase"
        Public Const LongCallSpreadComment = "help.longcallspread.comment.sentencecase"

        ''' <summary>
        ''' The long put and long call groups list their sections in a different order from the
        ''' groups above; declaration order has no effect on lookups.
        ''' </summary>
        Public Const LongPutComment = "help.longput.comment.sentencecase"
        Public Const LongPutMargin = "help.longput.margin.sentencecase"
        Public Const LongPutDownsideRisk = "help.longput.downsiderisk.sentencecase"
        Public Const LongPutBreakevePointAtExpiry = "help.longput.breakevenpoinatexpiry.sentencecase"
        Public Const LongPutUpsidePotential = "help.longput.upsidepotential.sentencecase"
        Public Const LongPutStrategyImplementation = "help.longput.strategyimplementation.sentencecase"
        Public Const LongPutStrategyView = "help.longput.strategyview.sentencecase"
        Public Const LongCallComment = "help.longcall.comment.sentencecase"

        Public Const LongCallMargin = "help.longcall.margin.sentencecase"
        Public Const LongCallDownsideRisk = "help.longcall.downsiderisk.sentencecase"
        Public Const LongCallBreakevePointAtExpiry = "help.longcall.breakevenpoinatexpiry.sentencecase"
        Public Const LongCallUpsidePotential = "help.longcall.upsidepotential.sentencecase"
        Public Const LongCallStrategyView = "help.longcall.strategyview.sentencecase"
        Public Const LongCallStrategyImplementation = "help.longcall.strategyimplementation.sentencecase"

    End Class

End Class
