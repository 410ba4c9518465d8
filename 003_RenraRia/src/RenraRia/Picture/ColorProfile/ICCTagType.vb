Namespace RenraRia.Picture.ColorProfile

    Public Class ICCTagType

        Private _Name As String

        Public Sub New(Name As String)
            _Name = Name
        End Sub

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get

                Select Case _Name
                    Case Nothing
                        Return ""
                    Case "$ģȢ̡"
                        Return ""
                    Case "gūɰͬ"
                        Return ""
                    Case "gůɰͮ"
                        Return ""
                    Case "gűɮ͵"
                        Return ""
                    Case "gŶɰͷ"
                        Return ""
                    Case "`Ţɶ͠"
                        Return "`Ţɶ͠"
                    Case "`Ŧɱ͢"
                        Return ""
                    Case "`Ūɡ͵"
                        Return "`Ūɡ͵"
                    Case "`ŷɫͬ"
                        Return ""
                    Case "iťɶ̳"
                        Return "iűɷ̳з"
                    Case "iťɶ̰"
                        Return "hŶɶ̹"
                    Case "iłɀ̡"
                        Return ""
                    Case "iŁɃ̡"
                        Return ""
                    Case "iŦɣͲ"
                        Return ""
                    Case "iůɷ͢"
                        Return ""
                    Case "iųɧ͵"
                        Return ""
                    Case "jŠɮ̳"
                        Return ""
                    Case "tŢɰ͠"
                        Return ""
                    Case "tŰɧͰ"
                        Return ""
                    Case "tŰɫͥ"
                        Return ""
                    Case "vŠɱ̳"
                        Return ""
                    Case "wťȱ̳"
                        Return ""
                    Case "wŪɥ̡"
                        Return ""
                    Case "pŦɺ͵"
                        Return "pŦɺ͵"
                    Case "qťȱ̳"
                        Return ""
                    Case "qŪȳ̷"
                        Return ""
                    Case "qŪȱ̳"
                        Return ""
                    Case "qŪȴ̵"
                        Return ""
                    Case "qŪȲ̹"
                        Return ""
                    Case "rŪɧͶ"
                        Return ""
                    Case "\Śɘ̡"
                        Return "[śɛ"
                    Case Else
                        Return ")" & _Name & "("
                End Select
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Select Case _Name
                    Case Nothing
                        Return ""
                    Case "$ģȢ̡"
                        Return ""
                    Case "gūɰͬ"
                        Return ""
                    Case "gůɰͮ"
                        Return ""
                    Case "gűɮ͵"
                        Return ""
                    Case "gŶɰͷ"
                        Return ""
                    Case "`Ţɶ͠"
                        Return "Aťɷͧѯ"
                    Case "`Ŧɱ͢"
                        Return ""
                    Case "`Ūɡ͵"
                        Return ""
                    Case "`ŷɫͬ"
                        Return "^Ŧɫ͵"
                    Case "iťɶ̳"
                        Return ""
                    Case "iťɶ̰"
                        Return ""
                    Case "iłɀ̡"
                        Return ""
                    Case "iŁɃ̡"
                        Return ""
                    Case "iŦɣͲ"
                        Return ""
                    Case "iůɷ͢"
                        Return ""
                    Case "iųɧ͵"
                        Return ""
                    Case "jŠɮ̳"
                        Return ""
                    Case "tŢɰ͠"
                        Return ""
                    Case "tŰɧͰ"
                        Return ""
                    Case "tŰɫͥ"
                        Return "P"
                    Case "vŠɱ̳"
                        Return ""
                    Case "wťȱ̳"
                        Return ""
                    Case "wŪɥ̡"
                        Return ""
                    Case "pŦɺ͵"
                        Return "PŦɺ͵"
                    Case "qťȱ̳"
                        Return ""
                    Case "qŪȳ̷"
                        Return ""
                    Case "qŪȱ̳"
                        Return ""
                    Case "qŪȴ̵"
                        Return ""
                    Case "qŪȲ̹"
                        Return ""
                    Case "rŪɧͶ"
                        Return ""
                    Case "\Śɘ̡"
                        Return ""
                    Case Else
                        Return ")" & _Name & "("
                End Select
            End Get
        End Property

    End Class

End Namespace
