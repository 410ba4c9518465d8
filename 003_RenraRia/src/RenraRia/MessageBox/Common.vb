' Button and icon choices for message boxes.
Namespace RenraRia.MessageBox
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
  Timer = 65536

  ''' <summary>
  ''' Buttons are single bits, so combinations are ORed together: OkCancel is 1 Or 2 = 3, and
  ''' YesNoCancel is 2 Or 4 Or 8 = 14.
  ''' </summary>
  OkCancel = Cancel Or Ok
  AbortRetryIgnore = Ignore Or Retry Or Abort
  YesNo = No Or Yes
  YesNoCancel = Cancel Or No Or Yes
  YesNoAll = All Or No Or Yes
  YesNoAllCancel = All Or Cancel Or No Or Yes
  RetryCancel = Cancel Or Retry
End Enum

Public Enum eIcon
  None
  [Error]
  [Stop]
  Hand
  Exclamation
  Warning
  [Question]
  [Asterisk]
  Information
  Shield
  WinLogo
  Application = 100
  MyApplication = 1000
End Enum
End Namespace
