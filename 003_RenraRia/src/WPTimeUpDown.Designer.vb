Partial Class WPTimeUpDown
    Inherits UpDownBase

    ''' <summary>
    ''' TextBox
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents _TextBox As TextBox

    ''' <summary>
    ''' ButtonsPanel stellt die Schaltflächen dar
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents _Buttons As Control

End Class
