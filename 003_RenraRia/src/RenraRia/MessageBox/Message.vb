Imports System.Windows.Forms
Imports RenraRia.MessageBox

Namespace RenraRia.MessageBox
''' <summary>
''' Specialized MessageBox that allows for custom icons and custom buttons.
''' </summary>
Public Module Message

  ''' <summary>
  ''' The Application Icon to display in the Title for the Message Dialogs.
  ''' </summary>
  Public ApplicationIcon As Drawing.Icon = SystemIcons.Application

  ''' <summary>
  ''' Occurs when message is shown.
  ''' </summary>
  Public Event MessageShow As EventMessage

  Sub OnEventMessage(ByVal Dialog As dlgMessage, ByVal e As MessageEventArgs)
    ' With no handlers attached, RaiseEvent does nothing and the visibility step still runs.
    RaiseEvent MessageShow(Dialog, e)
    ' Handlers see the dialog before this step. Only a visible message makes the dialog top-level
    ' and pumps pending window messages so it can react before the caller continues.
    If (e.Visible) Then
      Dialog.TopLevel = True
      Application.DoEvents()
    End If
  End Sub

  ''' <summary>
  ''' Displays a message in a dialog, or returns a result.
  ''' </summary>
  ''' <param name="Message">A System.String that specifies the text to display.</param>
  ''' <param name="Title">Text to display in the title bar of the message dialog.</param>
  Public Function Show(ByVal Message As String, Optional ByVal Title As String = "", _
            Optional ByVal eIcon As eIcon = RenraRia.MessageBox.eIcon.None, _
            Optional ByVal Buttons As eButton = RenraRia.MessageBox.eButton.Ok, _
            Optional ByVal DefaultButton As eButton = RenraRia.MessageBox.eButton.None, _
            Optional ByVal FormTitle As String = "") As eButton
    Using Dialog As New dlgMessage(Message, Title, eIcon, Buttons, DefaultButton, FormTitle, Nothing)
      Dialog.ShowDialog()
      ' The result is read before Using disposes the dialog, so it must not be read after End
      ' Using.
      Return Dialog.DialogResultEx
    End Using
  End Function

  Public Function ThreadSaveShow(ByVal Invoker As Control, ByVal Caller As IWin32Window, ByVal Message As String, Optional ByVal Title As String = "", _
            Optional ByVal eIcon As eIcon = RenraRia.MessageBox.eIcon.None, _
            Optional ByVal Buttons As eButton = RenraRia.MessageBox.eButton.Ok, _
            Optional ByVal DefaultButton As eButton = RenraRia.MessageBox.eButton.None, _
            Optional ByVal FormTitle As String = "") As eButton
    ' A null Invoker means the dialog is shown on the calling thread, which must then be able to
    ' show UI.
    If (Invoker Is Nothing) Then
      Return Show(Caller, Message, Title, eIcon, Buttons, DefaultButton, FormTitle)
    Else
      ' Invoke runs Show on the thread that owns Invoker and blocks this thread until the dialog
      ' closes. The Func type selects the Show overload that takes an owner first. Invoke returns
      ' Object, so the result is cast back to eButton.
      Return DirectCast(Invoker.Invoke(New Func(Of System.Windows.Forms.IWin32Window, String, String, RenraRia.MessageBox.eIcon, RenraRia.MessageBox.eButton, _
                    RenraRia.MessageBox.eButton, String, RenraRia.MessageBox.eButton)(AddressOf Show), Caller, Message, Title, eIcon, Buttons, DefaultButton, FormTitle), RenraRia.MessageBox.eButton)
    End If
  End Function

  ''' <summary>
  ''' Displays a message in a dialog, or returns a result.
  ''' </summary>
  ''' <param name="Message">A System.String that specifies the text to display.</param>
  ''' <param name="Title">Text to display in the title bar of the message dialog.</param>
  Public Function Show(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Message As String, Optional ByVal Title As String = "", _
            Optional ByVal eIcon As eIcon = RenraRia.MessageBox.eIcon.None, _
            Optional ByVal Buttons As eButton = RenraRia.MessageBox.eButton.Ok, _
            Optional ByVal DefaultButton As eButton = RenraRia.MessageBox.eButton.None, _
            Optional ByVal FormTitle As String = "") As eButton

    Using Dialog As New dlgMessage(Message, Title, eIcon, Buttons, DefaultButton, FormTitle, Owner)
      If (Not Owner Is Nothing) Then
        ' If ShowDialog with this owner throws InvalidOperationException, the dialog is shown
        ' again without an owner, so the caller still gets a result.
        Try
          Dialog.ShowDialog(Owner)
        Catch ex As InvalidOperationException
          Dialog.ShowDialog()
        End Try
      Else
        Dialog.ShowDialog()
      End If
      Return Dialog.DialogResultEx
    End Using
  End Function

  ''' <summary>
  ''' Displays a message in a dialog, or returns a result.
  ''' </summary>
  ''' <param name="Message">A System.String that specifies the text to display.</param>
  ''' <param name="Title">Text to display in the title bar of the message dialog.</param>
  Public Function ShowPopup(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal Opacity As Single,
                            ByVal Message As String, Optional ByVal Title As String = "", _
            Optional ByVal eIcon As eIcon = RenraRia.MessageBox.eIcon.None, _
            Optional ByVal Buttons As eButton = RenraRia.MessageBox.eButton.Ok, _
            Optional ByVal DefaultButton As eButton = RenraRia.MessageBox.eButton.None, _
            Optional ByVal FormTitle As String = "") As eButton

    Using Dialog As New dlgMessage(Message, Title, eIcon, Buttons, DefaultButton, FormTitle, Owner, Opacity)
      If (Not Owner Is Nothing) Then
        ' ViewParent is set only when an owner is given. Without one, the popup is shown unowned.
        Dialog.ViewParent = Owner
        Try
          ' Same fallback as Show: an InvalidOperationException from the owned call leads to an
          ' unowned retry.
          Dialog.ShowDialog(Owner)
        Catch ex As InvalidOperationException
          Dialog.ShowDialog()
        End Try
      Else
        Dialog.ShowDialog()
      End If
      Return Dialog.DialogResultEx
    End Using
  End Function

  ''' <summary>
  ''' Displays a message in a dialog, or returns a result.
  ''' </summary>
  ''' <param name="Message">A System.String that specifies the text to display.</param>
  ''' <param name="Title">Text to display in the title bar of the message dialog.</param>
  Public Function ShowPopup(ByVal Opacity As Single, ByVal Message As String, Optional ByVal Title As String = "", _
            Optional ByVal eIcon As eIcon = RenraRia.MessageBox.eIcon.None, _
            Optional ByVal Buttons As eButton = RenraRia.MessageBox.eButton.Ok, _
            Optional ByVal DefaultButton As eButton = RenraRia.MessageBox.eButton.None, _
            Optional ByVal FormTitle As String = "") As eButton
    ' A popup without an owner is always shown unowned. Opacity is passed to the dialog unchanged.
    Using Dialog As New dlgMessage(Message, Title, eIcon, Buttons, DefaultButton, FormTitle, Nothing, Opacity)
      Dialog.ShowDialog()
      Return Dialog.DialogResultEx
    End Using
  End Function

  ''' <summary>
  ''' Event data is read-only after construction. The single-argument constructor leaves Icon, Title
  ''' and Parent as Nothing, both buttons as None, and IsPopup as False.
  ''' </summary>
  Public Class MessageEventArgs
    Inherits System.EventArgs

    Private _Visible As Boolean = False
    Private _Icon As Drawing.Icon = Nothing
    Private _Buttons As eButton = eButton.None
    Private _DefaultButton As eButton = eButton.None
    Private _Title As String = Nothing
    Private _IsPopup As Boolean = False
    Private _Parent As IWin32Window = Nothing

    ''' <param name="_Visible">Boolean</param>
    Public Sub New(ByVal _Visible As Boolean)
      Me._Visible = _Visible
    End Sub

    ''' <param name="_Visible">Boolean</param>
    ''' <param name="_Title">String</param>
    Public Sub New(ByVal _Visible As Boolean, ByVal _Icon As Drawing.Icon, _
                   ByVal _Buttons As eButton, ByVal _DefaultButton As eButton, _
                   ByVal _Title As String, ByVal _IsPopup As Boolean,
                   ByVal _Parent As IWin32Window)
      Me._Visible = _Visible
      Me._Icon = _Icon
      Me._Buttons = _Buttons
      Me._DefaultButton = _DefaultButton
      Me._Title = _Title
      Me._IsPopup = _IsPopup
      Me._Parent = _Parent
    End Sub

    Public ReadOnly Property Visible() As Boolean
      Get
        Visible = _Visible
      End Get
    End Property
    Public ReadOnly Property Icon() As Drawing.Icon
      Get
        Icon = _Icon
      End Get
    End Property
    Public ReadOnly Property Buttons() As eButton
      Get
        Buttons = _Buttons
      End Get
    End Property
    Public ReadOnly Property DefaultButton() As eButton
      Get
        DefaultButton = _DefaultButton
      End Get
    End Property
    Public ReadOnly Property Title() As String
      Get
        Title = _Title
      End Get
    End Property
    Public ReadOnly Property IsPopup() As Boolean
      Get
        IsPopup = _IsPopup
      End Get
    End Property
    Public ReadOnly Property Parent() As IWin32Window
      Get
        Parent = _Parent
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Handlers receive the dialog itself, so they can change it before it is shown.
  ''' </summary>
  Public Delegate Sub EventMessage(ByVal Dialog As dlgMessage, ByVal e As MessageEventArgs)

End Module
End Namespace
