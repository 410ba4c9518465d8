' Loads camera definitions from an INI file and matches a TIFF image against them to find a
' profile name. The constructor builds one CameraDefinition per section, each with up to two
' specific name/value keys and the shared ExifTranslate; GetProfile then asks each definition, in
' file order, whether it accepts the image.
Imports System.IO

Namespace RenraRia.Camera
    Public Class CameraProfile

        Protected _INIFile As INI.FileBase = Nothing
        Protected _CameraDefs As New List(Of CameraDefinition)

        Public Sub New(ByVal Filename As String, Optional ByVal ExifTranslate As ExifTranslateTags = Nothing)
            Dim Section As INI.Section
            Dim Keys As List(Of CameraDefinition.Key)
            Dim CameraDef As CameraDefinition
            Dim X As Integer

            Dim StrKeyName As String
            Dim StrKeyValue As String

            ' A missing file leaves the definition list empty, so GetProfile then returns Nothing
            ' for every image.
            If System.IO.File.Exists(Filename) = False Then Exit Sub

            _INIFile = New INI.FileBase(Filename)

            ' Starts at index 1, so the section at index 0 never becomes a camera definition.
            For X = 1 To _INIFile.Count - 1
                Section = _INIFile.Item(X)

                Keys = New List(Of CameraDefinition.Key)

                StrKeyName = Section.KeyExt("Specific1", MaskLite.Decrypt(""))
                StrKeyValue = Section.KeyExt("Specific-Value1", MaskLite.Decrypt(""))

                ' A key is kept only when its value is non-empty; an empty name alone does not
                ' drop it.
                If Not String.IsNullOrEmpty(StrKeyValue) Then
                    Keys.Add(New CameraDefinition.Key With {.Name = StrKeyName, .Value = StrKeyValue})
                End If

                StrKeyName = Section.KeyExt("Specific2", MaskLite.Decrypt(""))
                StrKeyValue = Section.KeyExt("Specific-Value2", MaskLite.Decrypt(""))

                If Not String.IsNullOrEmpty(StrKeyValue) Then
                    Keys.Add(New CameraDefinition.Key With {.Name = StrKeyName, .Value = StrKeyValue})
                End If

                CameraDef = New CameraDefinition(Section.Name, Section.KeyExt(MaskLite.Decrypt("IŢɩͤ"), MaskLite.Decrypt("")), Section.KeyExt(MaskLite.Decrypt("Hūɧͧѭ"), MaskLite.Decrypt("")), Keys.ToArray())
                CameraDef.ExifTranslate = ExifTranslate
                _CameraDefs.Add(CameraDef)

                Section = Nothing
            Next
        End Sub

        Public Function GetProfile(ByVal Tiff As Picture.Tiff) As String
            Dim intCount As Integer = _CameraDefs.Count

            If intCount <> 0 Then
                ' The first matching definition in file order wins, even if later ones also match.
                Dim intIndex As Integer = _CameraDefs.FindIndex(Function(x) x.TestImage(Tiff))

                If intIndex <> -1 Then Return _CameraDefs(intIndex).Name
            End If

            Return Nothing
        End Function

    End Class
End Namespace
