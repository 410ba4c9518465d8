Imports RenraRia.Localization

Partial Public Class frmPrint
    Inherits Form
    Implements ILocalizationResource

#Region "方法事件"

#End Region

#Region "控件事件"

#Region "菜单&按钮区"

#End Region

#End Region

#Region "自定义函数区"

#End Region

#Region "ILocalizationResource"

    ''' <summary>
    ''' The enum's type name is the section key LoadResources requests from the language resource.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = GetType(ResourceIndex).Name

    ''' <summary>
    ''' Built when the type initializes, shared by all instances, and replaced by SetCultureData and
    ''' SetCurrentCultureName.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' The index is the enum's numeric value.
    ''' </summary>
    Public Shared Function ResourceString(index As ResourceIndex) As String
        Return _Resources(index)
    End Function

#End Region

End Class
