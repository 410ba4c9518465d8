' Each routine passes a template value through ReplaceTagVars and writes the result into one EXIF
' or IPTC field of the image. When the result contains UnknownValue, the field's current content
' is read back with TranslateExif2String or TranslateIPTC2String and put in its place, so a
' template can build on what is already stored. If the result is UnknownValue alone, the field is
' not written. It is also not written if the current content comes back as a Date. For IPTC fields
' that read back as string arrays, the existing entries and the new text are merged into one
' array. The first overload takes field and kind from a Batch.ValueSet, and the other two take the
' field name directly for EXIF or IPTC.
Imports IxteRio.General
Imports WinForms = System.Windows.Forms
Imports RenraRia.EXIF
Imports RenraRia.IPTC
Imports RenraRia.Picture


Partial Public Class frmProcess
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Writes one ValueSet entry. MetaType decides whether Tiff or IPTCObj is read and written, and
    ''' any other kind falls through both Select blocks without writing.
    ''' </summary>
    Private Overloads Sub ProcessValue(ByVal IPTCObj As IPTC, ByVal Tiff As Tiff, ByVal vs As Batch.ValueSet, ByVal FilePath As String)

        Dim Value As String = ReplaceTagVars(vs.Value, Tiff, Nothing, FilePath)

        ' Only values that contain UnknownValue need the current content; all others go straight
        ' to the write at the end.
        If Value.Contains(UnknownValue) Then
            Select Case Value
                Case UnknownValue
                    ' The template asks for nothing but the current value, so the field is left as
                    ' it is.
                    Exit Sub
                Case Else
                    Dim mValue As String = UnknownValue
                    Dim strValue As Object = Nothing

                    Select Case vs.MetaType
                        Case Batch.MetaType.EXIF
                            strValue = TranslateExif2String(Tiff, vs.Variable, -1)
                            ' An empty field makes the placeholder vanish. Template UnknownValue +
                            ' CrLf + "x" becomes CrLf + "x", and then "x" after the trim below.
                            If strValue Is Nothing Then
                                mValue = ""
                            ElseIf TypeOf strValue Is String Then
                                mValue = CStr(strValue)
                            ElseIf TypeOf strValue Is Date Then
                                Exit Sub
                            End If
                        Case Batch.MetaType.IPTC
                            strValue = TranslateIPTC2String(IPTCObj, vs.Variable, -1)
                            If strValue Is Nothing Then
                                mValue = ""
                            ElseIf TypeOf strValue Is String Then
                                mValue = CStr(strValue)
                            ElseIf TypeOf strValue Is Date Then
                                Exit Sub
                            ElseIf TypeOf strValue Is String() Then
                                'Split string array

                                ' The placeholder stands for the existing entries, which are kept, so it
                                ' is dropped with the line breaks at the ends of the new value. The
                                ' existing entries and the new value are joined with null characters
                                ' and then split again. Existing {"a","b"} plus "(placeholder)" + CrLf
                                ' + "c" gives {"a","b","c"}.
                                Value = Value.Replace(UnknownValue, "").Trim(ControlChars.Lf, ControlChars.Cr)
                                Value = String.Join(vbNullChar, CType(strValue, String())) & vbNullChar & Value
                                TranslateString2IPTC(IPTCObj, vs.Variable, Value.Split(ControlChars.NullChar))

                                Exit Sub
                            End If
                    End Select

                    Value = Value.Replace(UnknownValue, mValue)
                    ' Only leading and trailing CR and LF are removed. This drops the line break
                    ' left at an end when the existing value was empty, while inner breaks stay.
                    Value = Value.Trim(ControlChars.Lf, ControlChars.Cr)
            End Select
        End If

        ' Reached directly when there was no UnknownValue, so the whole field is overwritten with
        ' the template result.
        Select Case vs.MetaType
            Case Batch.MetaType.EXIF
                TranslateString2Exif(Tiff, vs.Variable, Value)
            Case Batch.MetaType.IPTC
                TranslateString2IPTC(IPTCObj, vs.Variable, Value)
        End Select

    End Sub

    ''' <summary>
    ''' EXIF-only form of the same steps, with Bits naming the tag that is both read and written.
    ''' </summary>
    Private Overloads Sub ProcessValue(ByVal Tiff As Tiff, ByVal Bits As String, ByVal Value As String, ByVal FilePath As String)

        Dim vName As String = ReplaceTagVars(Value, Tiff, Nothing, FilePath)

        If vName.Contains(UnknownValue) Then
            Select Case vName
                Case UnknownValue
                    Exit Sub
                Case Else
                    Dim mValue As String = UnknownValue
                    Dim strValue As Object = Nothing

                    strValue = TranslateExif2String(Tiff, Bits, -1)

                    If strValue Is Nothing Then
                        mValue = ""
                    ElseIf TypeOf strValue Is String Then
                        mValue = CStr(strValue)
                    ElseIf TypeOf strValue Is Date Then
                        Exit Sub
                    End If

                    vName = vName.Replace(UnknownValue, mValue)
                    vName = vName.Trim(ControlChars.Lf, ControlChars.Cr)
            End Select
        End If

        TranslateString2Exif(Tiff, Bits, vName)

    End Sub

    ''' <summary>
    ''' IPTC-only form, with Bits naming the dataset. Unlike the EXIF form, it also handles fields
    ''' that hold several entries.
    ''' </summary>
    Private Overloads Sub ProcessIPTCValue(ByVal IPTCObj As IPTC, ByVal Tiff As Tiff, ByVal Bits As String, ByVal Value As String, ByVal FilePath As String)

        Dim vName As String = ReplaceTagVars(Value, Tiff, Nothing, FilePath)

        If vName.Contains(UnknownValue) Then
            Select Case vName
                Case UnknownValue
                    Exit Sub
                Case Else
                    Dim mValue As String = UnknownValue
                    Dim strValue As Object = Nothing

                    strValue = TranslateIPTC2String(IPTCObj, Bits, -1)

                    If strValue Is Nothing Then
                        mValue = ""
                    ElseIf TypeOf strValue Is String Then
                        mValue = CStr(strValue)
                    ElseIf TypeOf strValue Is Date Then
                        Exit Sub
                    ElseIf TypeOf strValue Is String() Then
                        'Split string array

                        vName = vName.Replace(UnknownValue, "").Trim(ControlChars.Lf, ControlChars.Cr)
                        ' This is the same merge as in the ValueSet form. Existing entries come
                        ' first, and the new text becomes the last entry once the string is split
                        ' on the null character.
                        vName = String.Join(vbNullChar, CType(strValue, String())) & vbNullChar & vName
                        TranslateString2IPTC(IPTCObj, Bits, vName.Split(ControlChars.NullChar))

                        Exit Sub
                    End If

                    vName = vName.Replace(UnknownValue, mValue)
                    ' As in the other forms, the trim only touches the ends, so line breaks
                    ' between old and new text are kept.
                    vName = vName.Trim(ControlChars.Lf, ControlChars.Cr)
            End Select
        End If

        ' Writes the finished text, or the unchanged template if it held no UnknownValue.
        TranslateString2IPTC(IPTCObj, Bits, vName)

    End Sub

End Class
