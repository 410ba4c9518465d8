Namespace RenraRia.Picture
    ''' <summary>
    ''' Adding a member here forces every format reader that implements this interface to add it
    ''' too.
    ''' </summary>
    Public Interface MetaPicture

        Function Init() As Boolean

        ''' <summary>
        ''' Returns the image width
        ''' </summary>
        Function Width() As Integer

        ''' <summary>
        ''' Returns the image Height
        ''' </summary>
        Function Height() As Integer


        Function HasExif() As Boolean
        Function HasIPTC() As Boolean
        Function HasXMP() As Boolean

        ''' <summary>
        ''' Returns a list of the basic features that this library provides for the given containertypeformat
        ''' </summary>
        Function SupportedFeatures() As SupportedFeatures
        ''' <summary>
        ''' Returns a list of features that the implementation must support. If possible these values are used in the implementation. Features not on this list may be unsupported.
        ''' </summary>
        Function PreferredImageSupport() As SupportedFeatures

        Property IPTCData() As Binary

        Property DPI() As DPI

        ''' <summary>
        ''' Page is passed per call, so a multi page container can answer per page.
        ''' </summary>
        Function BitsPerPixel(Page As Integer) As Integer

        Function [Structure](Optional Level As Integer = 0, Optional IndentText As String = vbTab, Optional Separator As Char = " "c) As String

    End Interface
End Namespace
