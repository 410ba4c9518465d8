' Shows one Exif tag from a Tiff object in a text box and writes the user's edits back to it.
' Setting ExifInfo, ExifTag or either colour property runs ExifUpdate, which finds the tag's IFD,
' formats its value (prefix, postfix, fraction conversion, array element) and colours the text by
' whether the tag exists. OnTextChanged marks the box dirty and bolds its font for user typing
' only, because every internal write to Text is wrapped in the _Intern flag. OnLeave then deletes,
' adds or updates the tag from the edited text and raises ValueChanged. Localized messages live in
' a shared string array, read from an INI section when one is available and otherwise taken from
' built-in strings.
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Types


Partial Public Class ExifTextBox
     Inherits TextBox
     Implements ILocalizationResource

     ''' <summary>
     ''' Shared source of localized INI sections, set by LoadResources during type initialization;
     ''' while it is Nothing, only the built-in strings are used.
     ''' </summary>
     Private Shared WithEvents _LocalizationBase As LanguageResourceBase
     ''' <summary>
     ''' Culture whose strings are in _Resources. It stays Nothing until a section load succeeds or
     ''' a ByRef fallback through GetLocalResources assigns the matched prefix or "".
     ''' </summary>
     Private Shared _CurrentCultureName As String
     ''' <summary>
     ''' Section key for the INI lookups. Shared initializers run in declaration order, so this must
     ''' stay above _Resources, whose initializer already reads it.
     ''' </summary>
     Private Shared ReadOnly _ResourceClassName As String = GetType(ExifTextBox).FullName
     ''' <summary>
     ''' Indexed by ResourceIndex. Filled once when the type initializes, and replaced by
     ''' SetCultureData or SetCurrentCultureName.
     ''' </summary>
     Private Shared _Resources As String() = LoadResources()

     ''' <summary>
     ''' Set by OnTextChanged for user edits and cleared only by ExifUpdate; OnLeave writes back
     ''' only while it is True.
     ''' </summary>
     Public Property Dirty As Boolean = False
     ''' <summary>
     ''' The existing non-ASCII tag being shown, kept for OnLeave to update or delete. It stays
     ''' Nothing for missing tags and for ASCII tags, so OnLeave takes its add path for those.
     ''' </summary>
     Protected _Tag As IFDTag = Nothing
     Protected _Tiff As Tiff = Nothing
     ''' <summary>
     ''' Resolved by ExifUpdate from the tag number; OnLeave reuses it to find or create the parent
     ''' IFD.
     ''' </summary>
     Protected _IFDPos As IFDPos = IFDPos.Unknown
     Protected _ExifTag As ExifTag = ExifTag.VersionID
     Protected _ForeColorExist As Color = Color.Green
     Protected _ForeColorNoExist As Color = Color.Red
     Protected _StandardForeColor As Color = MyBase.ForeColor
     ''' <summary>
     ''' Backing value for the shadowed ReadOnly property; OnLeave does nothing while it is True.
     ''' </summary>
     Protected _ReadOnly As Boolean = False
     ''' <summary>
     ''' Guard raised around programmatic writes to Text, so that OnTextChanged neither marks the
     ''' box dirty nor bolds the font for them.
     ''' </summary>
     Protected _Intern As Boolean = False
     ''' <summary>
     ''' Clone of the tag taken by OnLeave before it changes anything; ExifUpdate resets it to
     ''' Nothing.
     ''' </summary>
     Protected _OldValue As IFDTag
     ''' <summary>
     ''' Element shown and edited for multi-value tags in single-line mode. Any value below 0 or not
     ''' below the tag length shows the NoRepresentPossible message instead.
     ''' </summary>
     Public Property ArrayIndex As Integer = -1
     ''' <summary>
     ''' Text put before a displayed value. On leave, its first occurrence is removed without regard
     ''' to case, except for ISOSpeedRatings.
     ''' </summary>
     Public Property PreFix As String = ""
     Public Property PostFix As String = ""
     Public Property Convert As ConvertionType = ConvertionType.Normal
     ''' <summary>
     ''' Number of decimals for the Double and Exposure conversions; a negative value shows the
     ''' unrounded double.
     ''' </summary>
     Public Property RoundDecimals As Integer = -1
     ''' <summary>
     ''' True while Font holds the bold copy made by OnTextChanged; ExifUpdate disposes that copy
     ''' and restores the default font.
     ''' </summary>
     Protected _bFontChanged As Boolean = False

     ''' <summary>
     ''' Order must match the arrays returned by GetLocalResources, and the names double as keys in
     ''' the INI section.
     ''' </summary>
     Public Enum ResourceIndex
          NoRepresentPossible
          ErrorTagDelete
          ErrorTagAdd
     End Enum

     ''' <summary>
     ''' Chooses how fraction values are shown. Exposure shows values of 1 or more, or with a
     ''' numerator above 1, as decimals (as a rounded reciprocal below 0.1) and all others as
     ''' fractions.
     ''' </summary>
     Public Enum ConvertionType
          Normal
          [Double]
          Rational
          Exposure
     End Enum

     ' The following method returns a string array with the used localized resources.
     Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef CurrentCulture As String) As String()
          ' Only this two-character culture prefix has its own built-in strings; every other
          ' culture gets the default set and CurrentCulture "".
          If Microsoft.VisualBasic.Strings.Left(CultureName, 2) = "ßŤ" Then
               ' German
               CurrentCulture = "ßŤ"

               Return {"Ungültige Exif-Daten vorhanden, keine Konvertierung möglich.",
                       "Fehler beim Löschen des Exif-Tag.",
                       "Fehler beim Hinzufügen des Exif-Tag."}
          Else
               ' Default
               CurrentCulture = ""

               Return {"Invalid Exif data exists, convertion impossible.",
                       "Error deleting the Exif tag.",
                       "Error adding the Exif tag."}
          End If
     End Function

     ''' <summary>
     ''' Runs once from the _Resources initializer. It tries the INI section for the application
     ''' culture, giving the built-in strings of that culture as the third argument, and otherwise
     ''' returns the built-ins while recording the matched culture through the ByRef argument.
     ''' </summary>
     Private Shared Function LoadResources() As String()
          ' Side effect: the shared localization source is captured here, before any instance
          ' exists.
          _LocalizationBase = LocalizationBase.LanguageResource
          Dim Section As INI.Section
          Dim CultureName As String = My.Application.Culture.Name

          If _LocalizationBase IsNot Nothing Then
               Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
               If Section IsNot Nothing Then
                    ' The culture is recorded before the section is parsed, so it is set even if
                    ' parsing returns Nothing.
                    _CurrentCultureName = CultureName
                    Return LanguageResourceBase.LoadLocalizationFromSection(Section,
                                                                            [Enum].GetNames(GetType(ResourceIndex)),
                                                                            GetLocalResources(CultureName, Nothing))
               End If
          End If

          Return GetLocalResources(CultureName, _CurrentCultureName)
     End Function

     ' You must implement a property or function that returns the different 
     ' names of the resources used at.
     Public Shared Function ResourceNames() As String()
          ' Same names, in the same order, that index _Resources and key the INI entries.
          Return [Enum].GetNames(GetType(ResourceIndex))
     End Function

     '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
     ' The following functions are implemented by the ILocalizationResource interface.
     '--------------------------------------------------------------------------------------------------------------------- 
     Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
          Return _ResourceClassName
     End Function

     Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
          ' The two built-in cultures: the specific prefix and "" for the default strings.
          Return {"ßŤ", ""}
     End Function

     Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
          ' A recorded culture wins; otherwise the prefix is derived from the application culture
          ' in the same way as in GetLocalResources.
          If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
          If My.Application.Culture.Name.StartsWith("ßŤ") = True Then
               Return "ßŤ"
          Else
               Return ""
          End If
     End Function

     Private Function GetCultureData(ByVal CultureName As String, ByRef Resources As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
          ' Resources and Values are parallel arrays in ResourceIndex order.
          Resources = [Enum].GetNames(GetType(ResourceIndex))

          If _Resources Is Nothing Then
               Values = GetLocalResources(GetCurrentCultureName(), Nothing)
          Else
               ' Hands out a copy, so a caller that changes Values cannot alter the shared
               ' strings.
               Values = CType(_Resources.Clone(), String())
          End If

          Return True
     End Function

     ''' <summary>
     ''' Starts from the built-in strings for CultureName and overwrites each entry whose name
     ''' parses as a ResourceIndex name; other names are skipped. For example, Resources
     ''' {"ErrorTagAdd"} with Values {"X"} replaces only entry 2. Values must be at least as long as
     ''' Resources.
     ''' </summary>
     Private Function SetCultureData(ByVal CultureName As String, ByVal Resources As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
          Dim AllResources As String() = [Enum].GetNames(GetType(ResourceIndex))
          Dim Index As ResourceIndex
          Dim NewResources As String() = GetLocalResources(CultureName, Nothing)

          For i As Integer = 0 To Resources.GetUpperBound(0)
               If [Enum].TryParse(Of ResourceIndex)(Resources(i), Index) = True Then NewResources(Index) = Values(i)
          Next

          ' Culture and strings are replaced together, so GetCurrentCultureName matches the
          ' strings now in use.
          _CurrentCultureName = CultureName
          _Resources = NewResources

          Return True
     End Function

     ''' <summary>
     ''' Tries the INI section for CultureName, parsing it against the default built-ins. If there
     ''' is no section or the parse yields Nothing, it falls back to the built-ins of CultureName,
     ''' and the ByRef argument sets _CurrentCultureName to the matched prefix or "".
     ''' </summary>
     Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
          If _LocalizationBase IsNot Nothing Then
               Dim NewSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
               If NewSection IsNot Nothing Then
                    _Resources = LanguageResourceBase.LoadLocalizationFromSection(NewSection,
                                                                                  [Enum].GetNames(GetType(ResourceIndex)),
                                                                                  GetLocalResources("", Nothing))
                    If _Resources IsNot Nothing Then
                         ' The culture is recorded only after a successful parse.
                         _CurrentCultureName = CultureName
                    Else
                         _Resources = GetLocalResources(CultureName, _CurrentCultureName)
                    End If
               Else
                    _Resources = GetLocalResources(CultureName, _CurrentCultureName)
               End If
          Else
               _Resources = GetLocalResources(CultureName, _CurrentCultureName)
          End If
     End Sub
     '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


     Public Property ExifInfo As Tiff
          Get
               Return _Tiff
          End Get
          Set(ByVal value As Tiff)
               _Tiff = value
               ' Reloading the display also clears Dirty, so an edit not yet written by OnLeave is
               ' discarded.
               ExifUpdate()
          End Set
     End Property

     Public Shadows Property [ReadOnly] As Boolean
          Get
               Return _ReadOnly
          End Get
          Set(ByVal value As Boolean)
               _ReadOnly = value
               ' Setting True also resets the colour to WindowText, so ExifUpdate assigns its own
               ' colours after the ReadOnly call wherever it wants them to show.
               If value = True Then Me.ForeColor = SystemColors.WindowText
               MyBase.ReadOnly = value
          End Set
     End Property

     Public Property ExifTag As ExifTag
          Get
               Return _ExifTag
          End Get
          Set(ByVal value As ExifTag)
               _ExifTag = value
               ' Changing the tag rebuilds the display from the current Tiff right away.
               ExifUpdate()
          End Set
     End Property

     ''' <summary>
     ''' Rebuilds text, colour and editability from the current Tiff and ExifTag. With no Tiff, the
     ''' box is empty and read-only. An existing tag is formatted and shown in the exists colour.
     ''' For a missing tag, FNumber and ExposureTime are derived from their APEX tags when present,
     ''' other tags show nothing, and the box stays editable in the does-not-exist colour.
     ''' </summary>
     Private Sub ExifUpdate()
          Dim Parent As IFD
          Dim Tag As IFDTag

          ' Any edit in progress is dropped; OnLeave starts from whatever this call finds.
          _OldValue = Nothing
          _Tag = Nothing
          _Dirty = False

          If _bFontChanged = True Then
               ' The bold font is replaced before it is disposed, so the control never keeps a
               ' disposed Font.
               Dim f As Font = Font
               Font = Windows.Forms.Control.DefaultFont
               f.Dispose()
               _bFontChanged = False
          End If

          If _Tiff Is Nothing Then
               _Intern = True
               MyBase.Text = ""
               _Intern = False

               SuspendLayout()
               [ReadOnly] = True
               ' With no image the text is empty and shown in the default colour.
               MyBase.ForeColor = Windows.Forms.Control.DefaultForeColor
               [ReadOnly] = True
               ResumeLayout()

               Exit Sub
          End If

          ' Maps the tag number to its IFD position; -1 is treated as the first page's IFD.
          _IFDPos = IFDTag.ParentIFD(_ExifTag)
          If CInt(_IFDPos) = -1 Then _IFDPos = IFDPos.Page0

          Select Case _IFDPos
               ' Every position other than -255 is looked up in the Tiff. Positions equal to -255,
               ' a missing IFD or a missing tag all fall through to the derived display at the
               ' end.
               Case Is <> -255  ' Parent IFD exists in general
                    Parent = _Tiff.GetIFDByDef(_IFDPos)

                    If Parent Is Nothing Then Exit Select

                    Tag = Parent.Tag(_ExifTag)
                    If Tag Is Nothing Then Exit Select

                    Select Case Tag.ValueType
                         Case TIFF_IFDType.ASCII  ' ASCII text (String)
                              _Intern = True
                              ' ASCII values may carry NUL terminators, which are trimmed. Prefix
                              ' and postfix are not applied, and _Tag stays Nothing.
                              MyBase.Text = CType(Tag.Value, String).TrimEnd(Chr(0))
                              [ReadOnly] = False
                              MyBase.ForeColor = _ForeColorExist
                              _Intern = False

                              Exit Sub
                         Case Else
                              ' Non-ASCII tags are remembered so that OnLeave can update them in
                              ' place.
                              _Tag = Tag
                    End Select

                    ' Length is the element count of the value, which selects the scalar or the
                    ' array display.
                    Select Case Tag.Length
                         ' A tag with no elements counts as existing: the text is empty, but the
                         ' box is editable and shows the exists colour.
                         Case 0

                              _Intern = True
                              MyBase.Text = ""
                              _Intern = False

                              [ReadOnly] = False
                              MyBase.ForeColor = _ForeColorExist

                              Exit Sub

                         Case 1

                              _Intern = True

                              Dim v As Object = Tag.Value

                              ' Fractions are formatted according to Convert; every other value is
                              ' handled by the tag-specific branch below.
                              If TypeOf v Is Bruch Then

                                   Select Case _Convert
                                        Case ConvertionType.Normal
                                             MyBase.Text = _PreFix & v.ToString & _PostFix
                                        Case ConvertionType.Double

                                             If _RoundDecimals >= 0 Then
                                                  MyBase.Text = _PreFix & Math.Round(DirectCast(v, Bruch).ToDouble, _RoundDecimals).ToString & _PostFix
                                             Else
                                                  MyBase.Text = _PreFix & DirectCast(v, Bruch).ToDouble.ToString & _PostFix
                                             End If

                                        Case ConvertionType.Rational
                                             MyBase.Text = _PreFix & DirectCast(v, Bruch).ToStringEx(True) & _PostFix
                                        Case ConvertionType.Exposure
                                             With DirectCast(v, Bruch)

                                                  ' Example: 3/100 has numerator 3, so it goes to the
                                                  ' decimal path and, being below 0.1, shows as "33".
                                                  ' 3/10 shows as "0.3", and 1/250 fails both tests
                                                  ' and shows in fraction form.
                                                  If .ToDouble >= 1 OrElse (TypeOf v Is Bruch_INT AndAlso DirectCast(v, Bruch_INT).Numerator > 1) OrElse (TypeOf v Is Bruch_UINT AndAlso DirectCast(v, Bruch_UINT).Numerator > 1) Then
                                                       If .ToDouble < 0.1 Then
                                                            ' The reciprocal is rounded to whole numbers, so
                                                            ' 3/100 gives Math.Round(33.33, 0), which is 33.
                                                            MyBase.Text = _PreFix & "" & Math.Round(1 / DirectCast(v, Bruch).ToDouble, 0).ToString & _PostFix
                                                       Else
                                                            If _RoundDecimals >= 0 Then
                                                                 MyBase.Text = _PreFix & Math.Round(DirectCast(v, Bruch).ToDouble, _RoundDecimals).ToString & _PostFix
                                                            Else
                                                                 MyBase.Text = _PreFix & DirectCast(v, Bruch).ToDouble.ToString & _PostFix
                                                            End If
                                                       End If
                                                  Else
                                                       MyBase.Text = _PreFix & DirectCast(v, Bruch).ToStringEx(True) & _PostFix
                                                  End If

                                             End With
                                   End Select
                              Else

                                   ' ISOSpeedRatings needs special handling; other non-fraction
                                   ' values use plain ToString.
                                   Select Case _ExifTag
                                        Case ExifTag.ISOSpeedRatings
                                             Try
                                                  ' A value of &HFFFF (65535) or more means the real
                                                  ' sensitivity is held in other tags, as in Exif when
                                                  ' it does not fit a SHORT. SensitivityType from the
                                                  ' Exif IFD selects which of those tags is shown.
                                                  If CInt(v) >= &HFFFF Then
                                                       Dim e As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)

                                                       If e IsNot Nothing AndAlso e.TagExists(ExifTag.SensitivityType) Then
                                                            ' Types 4 to 7 show the first of their candidate
                                                            ' tags that is present, in the order tested, each
                                                            ' with a suffix naming its kind. The tags are read
                                                            ' from the ISO tag's own parent IFD.
                                                            Select Case CInt(e.Tag(ExifTag.SensitivityType).Value)
                                                                 Case 0
                                                                      MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.ISOSpeedRatings).Value.ToString & _PostFix
                                                                 Case 1
                                                                      MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.StandardOutputSensitivity).Value.ToString & "-R value"
                                                                 Case 2
                                                                      MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.RecommendedExposureIndex).Value.ToString & "-E constant"
                                                                 Case 3
                                                                      MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.ISOSpeed).Value.ToString & " sensitivity / accuracy"
                                                                 Case 4
                                                                      If Parent.TagExists(ExifTag.StandardOutputSensitivity) Then
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.StandardOutputSensitivity).Value.ToString & "-R value"
                                                                      Else
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.RecommendedExposureIndex).Value.ToString & "-E constant"
                                                                      End If
                                                                 Case 5
                                                                      If Parent.TagExists(ExifTag.StandardOutputSensitivity) Then
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.StandardOutputSensitivity).Value.ToString & "-R value"
                                                                      Else
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.ISOSpeed).Value.ToString & " sensitivity / accuracy"
                                                                      End If
                                                                 Case 6
                                                                      If Parent.TagExists(ExifTag.RecommendedExposureIndex) Then
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.RecommendedExposureIndex).Value.ToString & "-E constant"
                                                                      Else
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.ISOSpeed).Value.ToString & ""
                                                                      End If
                                                                 Case 7
                                                                      If Parent.TagExists(ExifTag.StandardOutputSensitivity) Then
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.StandardOutputSensitivity).Value.ToString & "-R value"
                                                                      ElseIf Parent.TagExists(ExifTag.RecommendedExposureIndex) Then
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.RecommendedExposureIndex).Value.ToString & "-E constant"
                                                                      Else
                                                                           MyBase.Text = _PreFix & CType(Tag.Parent, IFD).Tag(ExifTag.ISOSpeed).Value.ToString & " sensitivity / accuracy"
                                                                      End If
                                                                 Case Else
                                                                      MyBase.Text = _PreFix & v.ToString & _PostFix
                                                            End Select
                                                       End If
                                                  Else
                                                       MyBase.Text = _PreFix & v.ToString & _PostFix
                                                  End If
                                             Catch ex As Exception
                                                  MyBase.Text = _PreFix & v.ToString & _PostFix
                                             End Try

                                        Case Else
                                             MyBase.Text = _PreFix & v.ToString & _PostFix
                                   End Select

                              End If

                              _Intern = False

                              ' ReadOnly is assigned before the colour, because setting it to True
                              ' would reset the colour.
                              [ReadOnly] = False
                              MyBase.ForeColor = _ForeColorExist

                              Exit Sub

                         ' Tags with more than one element.
                         Case Else
                              ' In multiline mode all elements are shown and ArrayIndex is
                              ' ignored. Prefix and postfix are not applied here.
                              If Multiline = True Then
                                   [ReadOnly] = False

                                   ' One string per element; the upper bound is Length - 1.
                                   Dim s(CInt(Tag.Length - 1)) As String
                                   Dim Value As Object = Tag.Value

                                   ' Each fraction element is formatted with the same Convert
                                   ' rules as the scalar case.
                                   If TypeOf Value Is Bruch() Then
                                        Dim Fractions As Bruch() = CType(Tag.Value, Bruch())

                                        For i As Integer = 0 To s.GetUpperBound(0)
                                             Select Case _Convert
                                                  Case ConvertionType.Normal
                                                       s(i) = Fractions.GetValue(i).ToString
                                                  Case ConvertionType.Double
                                                       If _RoundDecimals >= 0 Then
                                                            s(CInt(i)) = Math.Round(CType(Fractions.GetValue(i), Bruch).ToDouble, _RoundDecimals).ToString
                                                       Else
                                                            s(CInt(i)) = CType(Fractions.GetValue(i), Bruch).ToDouble.ToString
                                                       End If
                                                  Case ConvertionType.Rational
                                                       s(CInt(i)) = CType(Fractions.GetValue(i), Bruch).ToStringEx(True)
                                                  Case ConvertionType.Exposure
                                                       With CType(Fractions.GetValue(i), Bruch)
                                                            If .ToDouble >= 1 OrElse (TypeOf Fractions.GetValue(i) Is Bruch_INT AndAlso CType(Fractions.GetValue(i), Bruch_INT).Numerator > 1) OrElse (TypeOf Fractions.GetValue(i) Is Bruch_UINT AndAlso CType(Fractions.GetValue(i), Bruch_UINT).Numerator > 1) Then
                                                                 If .ToDouble < 0.1 Then
                                                                      s(CInt(i)) = "" & Math.Round(1 / CType(Fractions.GetValue(i), Bruch).ToDouble, 0).ToString
                                                                 Else
                                                                      If _RoundDecimals >= 0 Then
                                                                           s(CInt(i)) = Math.Round(CType(Fractions.GetValue(i), Bruch).ToDouble, _RoundDecimals).ToString
                                                                      Else
                                                                           s(CInt(i)) = CType(Fractions.GetValue(i), Bruch).ToDouble.ToString
                                                                      End If
                                                                 End If
                                                            Else
                                                                 s(CInt(i)) = CType(Fractions.GetValue(i), Bruch).ToStringEx(True)
                                                            End If
                                                       End With
                                             End Select
                                        Next
                                   ElseIf TypeOf Value Is [Array] Then
                                        With CType(Tag.Value, [Array])
                                             For i As Integer = 0 To s.GetUpperBound(0)
                                                  s(i) = .GetValue(i).ToString
                                             Next
                                        End With
                                   End If

                                   MyBase.ForeColor = _ForeColorExist

                                   _Intern = True
                                   ' Elements are joined with no separator, so {1, 2, 3} shows as
                                   ' "123".
                                   MyBase.Text = String.Join("", s)
                                   _Intern = False

                                   Exit Sub
                              End If

                              ' Single-line mode can show one element only. For example, with
                              ' Length 3, an ArrayIndex of -1 or 3 shows the message and makes the
                              ' box read-only.
                              If _ArrayIndex <= -1 OrElse Tag.Length <= _ArrayIndex Then
                                   ' Because ReadOnly is set to True here, the message appears in
                                   ' WindowText rather than in either tag colour.
                                   [ReadOnly] = True

                                   _Intern = True
                                   MyBase.Text = _Resources(CInt(ResourceIndex.NoRepresentPossible))
                                   _Intern = False

                                   Exit Sub
                              End If

                              [ReadOnly] = False
                              MyBase.ForeColor = _ForeColorExist

                              _Intern = True
                              ' The selected element is formatted like the scalar case, with
                              ' prefix and postfix added.
                              Dim v As [Array] = CType(Tag.Value, [Array])
                              If TypeOf v Is Bruch() Then

                                   Select Case _Convert
                                        Case ConvertionType.Normal
                                             MyBase.Text = _PreFix & v.GetValue(_ArrayIndex).ToString & _PostFix
                                        Case ConvertionType.Double
                                             If _RoundDecimals >= 0 Then
                                                  MyBase.Text = _PreFix & Math.Round(CType(v.GetValue(_ArrayIndex), Bruch).ToDouble, _RoundDecimals).ToString & _PostFix
                                             Else
                                                  MyBase.Text = _PreFix & CType(v.GetValue(_ArrayIndex), Bruch).ToDouble.ToString & _PostFix
                                             End If
                                        Case ConvertionType.Rational
                                             MyBase.Text = _PreFix & CType(v.GetValue(_ArrayIndex), Bruch).ToStringEx(True) & _PostFix
                                        Case ConvertionType.Exposure
                                             With CType(v.GetValue(_ArrayIndex), Bruch)

                                                  ' The type tests here are on the array type, because
                                                  ' v is the whole array.
                                                  If .ToDouble >= 1 OrElse (TypeOf v Is Bruch_INT() AndAlso CType(v.GetValue(_ArrayIndex), Bruch_INT).Numerator > 1) OrElse (TypeOf v Is Bruch_UINT() AndAlso CType(v.GetValue(_ArrayIndex), Bruch_UINT).Numerator > 1) Then
                                                       If .ToDouble < 0.1 Then
                                                            MyBase.Text = _PreFix & "" & Math.Round(1 / CType(v.GetValue(_ArrayIndex), Bruch).ToDouble, 0).ToString & _PostFix
                                                       Else
                                                            If _RoundDecimals >= 0 Then
                                                                 MyBase.Text = _PreFix & Math.Round(CType(v.GetValue(_ArrayIndex), Bruch).ToDouble, _RoundDecimals).ToString & _PostFix
                                                            Else
                                                                 MyBase.Text = _PreFix & CType(v.GetValue(_ArrayIndex), Bruch).ToDouble.ToString & _PostFix
                                                            End If
                                                       End If
                                                  Else
                                                       MyBase.Text = _PreFix & CType(v.GetValue(_ArrayIndex), Bruch).ToStringEx(True) & _PostFix
                                                  End If

                                             End With
                                   End Select
                              Else
                                   MyBase.Text = _PreFix & v.GetValue(_ArrayIndex).ToString & _PostFix
                              End If

                              _Intern = False

                              Exit Sub

                    End Select

          End Select

          ' Reached when the IFD or the tag is missing. The text is derived from related APEX tags
          ' where possible, otherwise it is empty.
          _Intern = True

          Select Case _ExifTag
               Case ExifTag.FNumber
                    With _Tiff.GetIFDByDef(Me._IFDPos)
                         If .TagExists(ExifTag.ApertureValue) = True Then
                              ' APEX aperture: f-number = 2^(Av/2). For example, Av 5 gives 2^2.5
                              ' = 5.657, which shows as "f5.7".
                              MyBase.Text = "f" & Math.Round(2 ^ (DirectCast(.Tag(ExifTag.ApertureValue).Value, Bruch).ToDouble / 2), 1).ToString
                         Else
                              MyBase.Text = ""
                         End If
                    End With
               Case ExifTag.ExposureTime
                    With _Tiff.GetIFDByDef(Me._IFDPos)
                         If .TagExists(ExifTag.ShutterSpeedValue) = True Then
                              ' APEX shutter speed: t = 2^-Tv seconds. For example, Tv 8 gives
                              ' 1/256, which is below 0.1 and shows as "1 / 256".
                              Dim Exposure As Double = 2 ^ (-DirectCast(.Tag(ExifTag.ShutterSpeedValue).Value, Bruch).ToDouble)

                              Select Case True
                                   Case Exposure = 0#
                                        MyBase.Text = Math.Round(Exposure, 1).ToString & ""
                                   ' Times above one second show as decimals rounded to one place.
                                   Case Exposure > 1
                                        MyBase.Text = Math.Round(Exposure, 1).ToString & ""
                                   Case Else
                                        Dim f As New Bruch_INT(Exposure)
                                        If Exposure < 0.1 Then
                                             MyBase.Text = "1 / " & Math.Round(1 / Exposure, 0).ToString & ""
                                        ElseIf f.Numerator > 1 Then
                                             MyBase.Text = Math.Round(Exposure, 2).ToString & ""
                                        Else
                                             MyBase.Text = "1 / " & Math.Round(1 / Exposure, 0).ToString & ""
                                        End If
                              End Select
                         Else
                              MyBase.Text = ""
                         End If
                    End With
               Case Else
                    MyBase.Text = ""
          End Select

          _Intern = False

          ' With no tag remembered, OnLeave takes its add path for whatever the user types.
          _Tag = Nothing

          SuspendLayout()
          [ReadOnly] = False
          ' The box stays editable so that the user can create the missing tag.
          MyBase.ForeColor = _ForeColorNoExist
          ResumeLayout()
     End Sub

     Public Property ForeColorByTagExists As Color
          Get
               Return _ForeColorExist
          End Get
          Set(ByVal value As Color)
               _ForeColorExist = value
               ' Also rebuilds the display, which clears Dirty.
               ExifUpdate()
          End Set
     End Property

     Public Property ForeColorByTagDoesNotExist As Color
          Get
               Return _ForeColorNoExist
          End Get
          Set(ByVal value As Color)
               _ForeColorNoExist = value
               ExifUpdate()
          End Set
     End Property

     ''' <summary>
     ''' Writes the edit back once focus leaves. Nothing happens while the box is read-only or not
     ''' dirty. Empty text deletes the tag; other text, with its decorations stripped, adds a
     ''' missing tag or updates the remembered one. ValueChanged is raised only after a write
     ''' succeeds, and Dirty is not cleared here.
     ''' </summary>
     Protected Overrides Sub OnLeave(ByVal e As EventArgs)
          Try
               If _ReadOnly = True Then Exit Sub

               Dim ExifKey As String = Nothing

               If _Dirty = True Then
                    If _Tag Is Nothing Then
                         _OldValue = Nothing
                    Else
                         ' The pre-edit value is cloned before any tag is changed.
                         _OldValue = CType(_Tag.Clone, IFDTag)
                    End If

                    '*** Exif-Untertags löschen, wenn der Text leer ist
                    Dim Text As String = MyBase.Text
                    If String.IsNullOrEmpty(Text) = True Then

                         ' There is nothing to delete, but listeners are still told that the value
                         ' changed.
                         If _Tag Is Nothing Then
                              RaiseEvent ValueChanged()
                              Exit Sub
                         End If

                         Select Case True

                              Case TypeOf _Tag.Parent Is IFD

                                   ' Deleting the ISO value also removes every related sensitivity
                                   ' tag, so no stale ones remain.
                                   If ExifTag = ExifTag.ISOSpeedRatings Then

                                        With CType(_Tag.Parent, IFD)
                                             .TagDelete(_Tag.Tag)
                                             .TagDelete(ExifTag.ISOSpeed)
                                             .TagDelete(ExifTag.ISOSpeedLatitudeyyy)
                                             .TagDelete(ExifTag.ISOSpeedLatitudezzz)
                                             .TagDelete(ExifTag.StandardOutputSensitivity)
                                             .TagDelete(ExifTag.RecommendedExposureIndex)
                                             .TagDelete(ExifTag.SensitivityType)
                                        End With

                                   Else

                                        With CType(_Tag.Parent, IFD)
                                             .TagDelete(_Tag.Tag)
                                        End With

                                   End If

                              Case TypeOf _Tag.Parent Is MakerNotes

                                   ' MakerNotes tags live in the IFD that belongs to the
                                   ' MakerNotes. If the delete fails, a message is shown and
                                   ' ValueChanged is not raised.
                                   With CType(_Tag.Parent, MakerNotes).IFD
                                        Try
                                             .TagDelete(_Tag.Tag)
                                        Catch
                                             RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ErrorTagDelete), Nothing, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                             Exit Sub
                                        End Try
                                   End With

                              Case TypeOf _Tag.Parent Is IFDTag

                                   ' A tag can belong to another tag whose value is an IFD; any
                                   ' other parent value is reported as an error.
                                   With CType(_Tag.Parent, IFDTag)
                                        Select Case TypeOf .Value Is IFD

                                             Case True

                                                  With CType(.Value, IFD)
                                                       .TagDelete(_Tag.Tag)
                                                  End With

                                             Case Else
                                                  RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ErrorTagDelete), Nothing, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                                  Exit Sub
                                        End Select
                                   End With

                              ' A parent of any other type cannot be deleted from.
                              Case Else
                                   RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ErrorTagDelete), Nothing, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                   Exit Sub
                         End Select

                         RaiseEvent ValueChanged()
                         Exit Sub

                    Else
                         If ExifTag = ExifTag.ISOSpeedRatings Then

                              ' Splits a "(kind)" suffix from the number. For example, "400 (2=R
                              ' value)" gives ExifKey "2=R VALUE" and Text "400". Text without ")"
                              ' is kept whole.
                              If Text.Contains(")") = True Then
                                   ExifKey = Text.Split("("c)(1).Trim(")"c, " "c, Chr(9)).ToUpper
                                   Text = Text.Split("("c)(0).Trim(" "c, Chr(9))
                              End If

                         Else

                              ' Replace starting at 1 with count 1 removes only the first match,
                              ' without regard to case, and Trim then drops surrounding spaces.
                              ' For example, PreFix "f" turns "F2.8" into "2.8".
                              If String.IsNullOrEmpty(_PreFix) = False Then Text = Replace(Text, _PreFix, "", 1, 1, CompareMethod.Text).Trim
                              If String.IsNullOrEmpty(_PostFix) = False Then Text = Replace(Text, _PostFix, "", 1, 1, CompareMethod.Text).Trim

                         End If
                    End If

                    ' The tag did not exist, or was ASCII, when the display was built.
                    If _Tag Is Nothing Then

                         Dim Parent As IFD = _Tiff.GetIFDByDef(_IFDPos)

                         ' Only the Exif and GPS IFDs can be created on demand; a missing IFD at
                         ' any other position is reported and nothing is written.
                         If Parent Is Nothing Then
                              Select Case _IFDPos
                                   Case IFDPos.ExifIFD
                                        _Tiff.ExifCreate()
                                        Parent = _Tiff.GetIFDByDef(_IFDPos)

                                   Case IFDPos.GPSIFD
                                        _Tiff.GPSCreate()
                                        Parent = _Tiff.GetIFDByDef(_IFDPos)

                                   Case Else
                                        RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ErrorTagAdd), Nothing, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        Exit Sub
                              End Select
                         End If

                         Select Case ExifTag
                              Case ExifTag.ISOSpeedRatings
                                   With Parent
                                        ' Every existing ISO-related tag is removed first, so the
                                        ' tags added below are the only ones left.
                                        .TagDelete(_ExifTag)
                                        .TagDelete(ExifTag.ISOSpeed)
                                        .TagDelete(ExifTag.ISOSpeedLatitudeyyy)
                                        .TagDelete(ExifTag.ISOSpeedLatitudezzz)
                                        .TagDelete(ExifTag.StandardOutputSensitivity)
                                        .TagDelete(ExifTag.RecommendedExposureIndex)
                                        .TagDelete(ExifTag.SensitivityType)
                                   End With

                                   ' Val reads the leading number, so "400abc" gives 400 and text
                                   ' without a number gives 0.
                                   Dim i As Integer = CInt(Val(Text))
                                   Select Case True
                                        ' Zero or less adds nothing, leaving all ISO tags removed.
                                        Case i <= 0
                                        Case i >= &HFFFF
                                             ' The ISO tag is capped at 65535, and the actual
                                             ' value goes into the tag chosen by ExifKey, or into
                                             ' StandardOutputSensitivity when there is no key.
                                             _Tag = Parent.TagAdd(_ExifTag, CUShort(&HFFFF), IFDTag.TiffValueType(_ExifTag))

                                             If String.IsNullOrEmpty(ExifKey) = False Then
                                                  Select Case ExifKey

                                                       Case "SENSITIVITY / ACCURACY"
                                                            With Parent
                                                                 .TagAdd(ExifTag.SensitivityType, 1, TIFF_IFDType.SHORT)
                                                                 .TagAdd(ExifTag.StandardOutputSensitivity, i, TIFF_IFDType.LONG)
                                                            End With

                                                       Case "2=R VALUE"
                                                            With Parent
                                                                 .TagAdd(ExifTag.SensitivityType, 2, TIFF_IFDType.SHORT)
                                                                 .TagAdd(ExifTag.RecommendedExposureIndex, i, TIFF_IFDType.LONG)
                                                            End With

                                                       Case "3=E CONSTANT"
                                                            With Parent
                                                                 .TagAdd(ExifTag.SensitivityType, 3, TIFF_IFDType.SHORT)
                                                                 .TagAdd(ExifTag.ISOSpeed, Text, TIFF_IFDType.LONG)
                                                            End With

                                                  End Select
                                             Else
                                                  Parent.TagAdd(ExifTag.SensitivityType, 1, TIFF_IFDType.SHORT)
                                                  Parent.TagAdd(ExifTag.StandardOutputSensitivity, i, TIFF_IFDType.LONG)
                                             End If
                                        Case Else
                                             ' For example, 400 stores ISOSpeedRatings 400,
                                             ' SensitivityType 1 and StandardOutputSensitivity
                                             ' 400. CUShort cannot overflow here, because i is
                                             ' between 1 and 65534.
                                             _Tag = Parent.TagAdd(_ExifTag, CUShort(i), IFDTag.TiffValueType(_ExifTag))
                                             Parent.TagAdd(ExifTag.SensitivityType, 1, TIFF_IFDType.SHORT)
                                             Parent.TagAdd(ExifTag.StandardOutputSensitivity, i, TIFF_IFDType.LONG)
                                   End Select

                              Case Else
                                   ' The stripped text is passed unchanged, with the value type
                                   ' that TiffValueType gives for this tag.
                                   _Tag = Parent.TagAdd(_ExifTag, Text, IFDTag.TiffValueType(_ExifTag))
                         End Select

                    Else

                         Select Case ExifTag

                              Case ExifTag.ISOSpeedRatings
                                   Dim Value As Integer = CInt(Val(Text))
                                   ' The related tags are removed from the IFD at _IFDPos, while
                                   ' the ISO tag itself is kept and given a new value.
                                   Dim IFD As IFD = _Tiff.GetIFDByDef(_IFDPos)
                                   With IFD
                                        .TagDelete(ExifTag.ISOSpeed)
                                        .TagDelete(ExifTag.ISOSpeedLatitudeyyy)
                                        .TagDelete(ExifTag.ISOSpeedLatitudezzz)
                                        .TagDelete(ExifTag.StandardOutputSensitivity)
                                        .TagDelete(ExifTag.RecommendedExposureIndex)
                                        .TagDelete(ExifTag.SensitivityType)
                                   End With

                                   Select Case True
                                        ' Zero or less leaves the ISO tag unchanged, and the
                                        ' related tags stay removed.
                                        Case Value <= 0
                                        Case Value < &HFFFF
                                             ' A multi-value tag with a valid ArrayIndex changes
                                             ' just that element; otherwise the whole value is
                                             ' replaced.
                                             Select Case _Tag.Length
                                                  Case Is > 1
                                                       If _ArrayIndex > -1 Then
                                                            _Tag.SetValue(Value, _ArrayIndex)
                                                       Else
                                                            _Tag.SetValue(Value)
                                                       End If
                                                  Case Else
                                                       _Tag.SetValue(Text)
                                             End Select
                                             IFD.TagAdd(ExifTag.SensitivityType, 1, TIFF_IFDType.SHORT)
                                             IFD.TagAdd(ExifTag.StandardOutputSensitivity, Value, TIFF_IFDType.LONG)
                                        ' At 65535 or more, the ISO tag holds the cap and the
                                        ' value moves to the tag chosen by ExifKey.
                                        Case Else
                                             Select Case _Tag.Length
                                                  Case Is > 1
                                                       If _ArrayIndex > -1 Then
                                                            _Tag.SetValue(CUShort(&HFFFF), _ArrayIndex)
                                                       Else
                                                            _Tag.SetValue(CUShort(&HFFFF))
                                                       End If
                                                  Case Else
                                                       _Tag.SetValue(CUShort(&HFFFF))
                                             End Select

                                             If String.IsNullOrEmpty(ExifKey) = False Then
                                                  Select Case ExifKey

                                                       Case "SENSITIVITY / ACCURACY"
                                                            With IFD
                                                                 .TagAdd(ExifTag.SensitivityType, 1, TIFF_IFDType.SHORT)
                                                                 .TagAdd(ExifTag.StandardOutputSensitivity, Value, TIFF_IFDType.LONG)
                                                            End With

                                                       Case "2=R VALUE"
                                                            With IFD
                                                                 .TagAdd(ExifTag.SensitivityType, 2, TIFF_IFDType.SHORT)
                                                                 .TagAdd(ExifTag.RecommendedExposureIndex, Value, TIFF_IFDType.LONG)
                                                            End With

                                                       Case "3=E CONSTANT"
                                                            With IFD
                                                                 .TagAdd(ExifTag.SensitivityType, 3, TIFF_IFDType.SHORT)
                                                                 .TagAdd(ExifTag.ISOSpeed, Value, TIFF_IFDType.LONG)
                                                            End With

                                                  End Select
                                             Else
                                                  IFD.TagAdd(ExifTag.SensitivityType, 1, TIFF_IFDType.SHORT)
                                                  IFD.TagAdd(ExifTag.StandardOutputSensitivity, Value, TIFF_IFDType.LONG)
                                             End If
                                   End Select

                              Case Else
                                   ' For other tags, the text replaces one element when ArrayIndex
                                   ' selects it, or the whole value otherwise.
                                   Select Case _Tag.Length

                                        Case Is > 1
                                             If _ArrayIndex > -1 Then
                                                  _Tag.SetValue(Text, _ArrayIndex)
                                             Else
                                                  _Tag.SetValue(Text)
                                             End If

                                        Case Else
                                             _Tag.SetValue(Text)

                                   End Select

                         End Select

                    End If

                    ' Raised only when the write path completes; paths that show an error exit
                    ' before this.
                    RaiseEvent ValueChanged()
               End If

          Finally
               ' Runs on every exit, including the early Exit Sub paths, so the base Leave
               ' handling always happens.
               MyBase.OnLeave(e)
          End Try
     End Sub

     ''' <summary>
     ''' User edits set Dirty. The first one also swaps in a bold copy of the font, which ExifUpdate
     ''' later disposes. Internal writes change neither. The base TextChanged event is raised in
     ''' every case.
     ''' </summary>
     Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
          Try
               If _Intern Then Exit Sub
               _Dirty = True
               If _bFontChanged Then Exit Sub
               ' The flag is set before the font is replaced, so a bold font is created only once
               ' per load.
               _bFontChanged = True
               Font = New Font(Font, FontStyle.Bold)

          Finally
               MyBase.OnTextChanged(e)
          End Try
     End Sub

     ''' <summary>
     ''' Raised by OnLeave after the tag has been written, or when empty text leaves no tag to
     ''' delete. Error paths do not raise it.
     ''' </summary>
     Public Event ValueChanged()
End Class
