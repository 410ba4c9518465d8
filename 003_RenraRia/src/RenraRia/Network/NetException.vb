' Exception raised by network code that can carry a ShareModule.ErrorCodes value. ErrorCode stays
' Success unless the message-and-code constructor is used.
Imports System.Net.Sockets
Imports System.Net.Mail

Namespace RenraRia.Network
	Public Class NetException
		Inherits Exception

		Private _NetErrCode As ShareModule.ErrorCodes = ShareModule.ErrorCodes.Success

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(Message As String)
			MyBase.New(Message)
		End Sub

		Public Sub New(Message As String, ErrCode As ShareModule.ErrorCodes)
			MyBase.New(Message)
			_NetErrCode = ErrCode
		End Sub

		''' <summary>
		''' Keeps the inner exception but leaves ErrorCode at Success.
		''' </summary>
		Public Sub New(Message As String, e As Exception)
			MyBase.New(Message, e)
		End Sub

		Public ReadOnly Property ErrorCode As ShareModule.ErrorCodes
			Get
				Return _NetErrCode
			End Get
		End Property

	End Class

End Namespace
