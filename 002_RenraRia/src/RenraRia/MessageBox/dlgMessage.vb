' Offers Show and ShowPopup overloads that build a dlgMessage from the message, title, icon,
' buttons, default button and key, show it modally and return the chosen button as an eButton.
' ShowPopup differs by passing its Timer value to the dialog instead of 0 and, when an owner is
' given, by also setting ViewParent. OnEventMessage lets MessageShow subscribers see a dialog and
' its MessageEventArgs before the dialog is raised to top level. Button values are bit flags whose
' combinations are sums of single buttons.
Imports RenraRia.Dialog.Routinen
Imports System.Windows.Forms

Namespace RenraRia.MessageBox
Public Module Message
    Public Delegate Sub EventMessage(ByVal Sender As dlgMessage, ByVal e As MessageEventArgs)
    Public Event MessageShow As EventMessage

    ''' <summary>
    ''' MessageShow is raised before any check, so subscribers see every call. When e.Visible is
    ''' False the method returns at once; otherwise the dialog is made top-level and pending window
    ''' messages are processed. e must not be Nothing, since Visible is read right after the event,
    ''' and Sender is used only when Visible is True.
    ''' </summary>
    Public Sub OnEventMessage(ByVal Sender As dlgMessage, ByVal e As MessageEventArgs)
        RaiseEvent MessageShow(Sender, e)
        If e.Visible = False Then Exit Sub
        Sender.TopLevel = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Immutable carrier whose values are set only in the constructors. The one-argument
    ''' constructor leaves the defaults: no icon, eButton.None for both button fields, Nothing for
    ''' title and parent, and IsPopup False.
    ''' </summary>
    Public Class MessageEventArgs
        Inherits EventArgs

        Private _Visible As Boolean = False
        Private _Icon As Drawing.Icon = Nothing
        Private _Buttons As eButton = eButton.None
        Private _DefaultButton As eButton = eButton.None
        Private _Title As String = Nothing
        Private _IsPopup As Boolean = False
        Private _Parent As System.Windows.Forms.IWin32Window = Nothing

        Sub New(ByVal Visible As Boolean)
            _Visible = Visible
        End Sub

        Sub New(ByVal Visible As Boolean, ByVal Icon As Drawing.Icon, ByVal Buttons As eButton, _
                ByVal DefaultButton As eButton, ByVal Title As String, ByVal IsPopup As Boolean, _
                ByVal Parent As System.Windows.Forms.IWin32Window)
            _Visible = Visible
            _Icon = Icon
            _Buttons = Buttons
            _DefaultButton = DefaultButton
            _Title = Title
            _IsPopup = IsPopup
            _Parent = Parent
        End Sub
        Public ReadOnly Property Visible() As Boolean
            Get
                Return _Visible
            End Get
        End Property

        Public ReadOnly Property Icon() As Drawing.Icon
            Get
                Return _Icon
            End Get
        End Property

        Public ReadOnly Property Buttons() As eButton
            Get
                Return _Buttons
            End Get
        End Property

        Public ReadOnly Property DefaultButton() As eButton
            Get
                Return _DefaultButton
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return _Title
            End Get
        End Property

        Public ReadOnly Property IsPopup() As Boolean
            Get
                Return _IsPopup
            End Get
        End Property

        Public ReadOnly Property Parent() As System.Windows.Forms.IWin32Window
            Get
                Return _Parent
            End Get
        End Property
    End Class

    Public Function Show(ByVal Message As String, Optional ByVal Title As String = "", Optional ByVal Icon As eIcon = eIcon.None, Optional ByVal Buttons As eButton = eButton.Ok, Optional ByVal DefaultButton As eButton = eButton.None, Optional ByVal Key As String = "") As eButton
        ' Passes Nothing as owner and 0 as timer. DialogResultEx is read before the Using block
        ' disposes the dialog, because the Return still runs the disposal on exit.
        Using dlg As New dlgMessage(Message, Title, Icon, Buttons, DefaultButton, Key, Nothing, 0)
            dlg.ShowDialog()
            Return dlg.DialogResultEx
        End Using
    End Function

    Public Function Show(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Message As String, Optional ByVal Title As String = "", Optional ByVal Icon As eIcon = eIcon.None, Optional ByVal Buttons As eButton = eButton.Ok, Optional ByVal DefaultButton As eButton = eButton.None, Optional ByVal Key As String = "") As eButton
        Using dlg As New dlgMessage(Message, Title, Icon, Buttons, DefaultButton, Key, Owner, 0)
            If Owner IsNot Nothing Then
                Try
                    ' If showing with the owner throws InvalidOperationException, the dialog is
                    ' shown again without an owner instead of the exception reaching the caller.
                    dlg.ShowDialog(Owner)
                Catch ioe As InvalidOperationException
                    dlg.ShowDialog()
                End Try
            Else
                dlg.ShowDialog()
            End If
            Return dlg.DialogResultEx
        End Using
    End Function

    Public Function ShowPopup(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Timer As Single, _
                              ByVal Message As String, Optional ByVal Title As String = "", _
                              Optional ByVal Icon As eIcon = eIcon.None, Optional ByVal Buttons As eButton = eButton.Ok, _
                              Optional ByVal DefaultButton As eButton = eButton.None, _
                              Optional ByVal Key As String = "") As eButton

        ' Same flow as Show with an owner, except that Timer reaches the dialog constructor and
        ' ViewParent is set before the owner-bound attempt.
        Using dlg As New dlgMessage(Message, Title, Icon, Buttons, DefaultButton, Key, Owner, Timer)
            If Owner IsNot Nothing Then
                dlg.ViewParent = Owner
                Try
                    dlg.ShowDialog(Owner)
                Catch ioe As InvalidOperationException
                    dlg.ShowDialog()
                End Try
            Else
                dlg.ShowDialog()
            End If
            Return dlg.DialogResultEx
        End Using
    End Function
    Public Function ShowPopup(ByVal Timer As Single, _
                              ByVal Message As String, _
                              Optional ByVal Title As String = "", _
                              Optional ByVal Icon As eIcon = eIcon.None, Optional ByVal Buttons As eButton = eButton.Ok, _
                              Optional ByVal DefaultButton As eButton = eButton.None, _
                              Optional ByVal Key As String = "") As eButton

        ' Ownerless variant that differs from the plain Show only in passing the Timer value.
        Using dlg As New dlgMessage(Message, Title, Icon, Buttons, DefaultButton, Key, Nothing, Timer)
            dlg.ShowDialog()
            Return dlg.DialogResultEx
        End Using
    End Function

End Module

''' <summary>
''' Plain codes, not flags: values 0 to 10 run in order and Application stands apart at 100, so they
''' are not meant to be combined.
''' </summary>
Public Enum eIcon
    None = 0

    [Error] = 1
    [Stop] = 2
    Hand = 3

    Exclamation = 4

    Warning = 5

    Question = 6

    Asterisk = 7

    Information = 8

    Shield = 9
    WinLogo = 10

    Application = 100
End Enum

''' <summary>
''' Single buttons are distinct powers of two, so sets combine by addition or Or. For example,
''' YesNoCancel 14 = Yes 4 + No 8 + Cancel 2, and AbortRetryIgnore 224 = 32 + 64 + 128.
''' </summary>
Public Enum eButton
    None = 0
    Ok = 1
    Cancel = 2
    Yes = 4
    No = 8
    All = 16
    Abort = 32
    Retry = 64
    Ignore = 128
    Help = 256
    ''' <summary>
    ''' 65536 is 2 to the 16th, far above Help at 256, so it can be added to any button set without
    ''' overlapping a button bit.
    ''' </summary>
    Timer = 65536

    '### Some combinating'
    OkCancel = 3
    AbortRetryIgnore = 224
    YesNo = 12
    YesNoCancel = 14
    YesNoAll = 28
    YesNoAllCancel = 30
    RetryCancel = 66
End Enum
End Namespace
