Option Strict On

Imports System.Windows.Forms

Namespace RenraRia.Grid
Partial Friend Class DataGridViewRationalFieldEditingControl
    Inherits RationalField
End Class
End Namespace
