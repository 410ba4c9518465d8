' Collects error entries in a lock-guarded array that grows by one slot per entry, and raises
' events whenever entries are added, trimmed or cleared. Raise passes each new entry through the
' handler currently on top of a handler stack, and records it only when that handler returns True.
' ErrorSingle holds one entry, and its Raise overloads copy values into the shared
' RenraRia.Debug.Root container. Root exists only while Debug.Switch is On, so that forwarding
' happens only then.
Imports System.Text

''' <summary>
''' Stellt Fehlermeldungen eines Containers bereit.
''' </summary>
<DebuggerDisplay("ErrorContainer({mv_Name}): Count={mv_lError}, Handler={mv_HandlerStack.Length}")> _
Public Class ErrorContainer
  Public Event OnError(ByVal aError As ErrorSingle)
  Public Event OnResize()
  Public Event OnClear()

  ''' <summary>
  ''' The array is always resized to exactly mv_lError slots, so its length matches Count except
  ''' briefly inside the locked blocks.
  ''' </summary>
  Private mv_aError() As ErrorSingle = {}
  Private mv_lError As Integer = 0

  'Private Objekt-Variablen
  Private mv_Name As String = ""

  'Objekt-Enum
  Private mv_ErrExtern As Integer = 0

  'Event Handler
  Private mv_HandlerStack() As ErrHandler = {}

  'Kettentrennen Delegate
  Public Delegate Function ErrHandler(ByVal aError As ErrorSingle) As Boolean
  ''' <summary>
  ''' The default handler returns True, so Raise records every entry until InstallErrhandler
  ''' replaces it.
  ''' </summary>
  Private RunErrHandler As ErrHandler = AddressOf null_ErrHandler

  ''' <summary>
  ''' Guards mv_aError and mv_lError together. Events are raised outside this lock, except in
  ''' Add(ErrorContainer).
  ''' </summary>
  Private mv_ThreadSync As Object = New Object()

  Public Sub New()
  End Sub

  Public Sub New(ByVal asName As String)
    mv_Name = asName
  End Sub

  'Null handler function
  Private Function null_ErrHandler(ByVal aError As ErrorSingle) As Boolean
    Return True
  End Function

  ''' <summary>
  ''' Pops the handler stack by restoring the handler saved at index mv_ErrExtern-1 and dropping
  ''' that slot. For example, after installing h1 and then h2, the stack is [null, h1]; one call
  ''' makes h1 active and leaves [null]. With nothing installed the call does nothing.
  ''' </summary>
  Public Sub ClearErrhandler()
    If mv_ErrExtern > 0 Then
      mv_ErrExtern -= 1
      RunErrHandler = mv_HandlerStack(mv_ErrExtern)
      ReDim Preserve mv_HandlerStack(mv_HandlerStack.GetUpperBound(0) - 1)
    End If
  End Sub

  ''' <summary>
  ''' Pushes the active handler before replacing it, so each install must be undone by one
  ''' ClearErrhandler call, in reverse order.
  ''' </summary>
  Public Sub InstallErrhandler(ByVal ehandler As ErrHandler)
    ReDim Preserve mv_HandlerStack(mv_ErrExtern)
    mv_HandlerStack(mv_ErrExtern) = RunErrHandler
    RunErrHandler = ehandler
    mv_ErrExtern += 1
  End Sub

  Public Property Name As String
    Get
      Return mv_Name
    End Get
    Set(value As String)
      mv_Name = value
    End Set
  End Property

  ''' <summary>
  ''' Listeners get OnError and OnResize before the handler decides. A handler returning False
  ''' therefore suppresses only the recording, and the events have already fired.
  ''' </summary>
  Public Overloads Sub Raise(ByVal aiNumber As Integer, Optional ByVal asDescription As String = "", Optional ByVal asCreator As String = "", Optional ByVal avCause As Object = "")
    Dim lobjError As New ErrorSingle(aiNumber, asDescription, asCreator, avCause)

    RaiseEvent OnError(lobjError)
    RaiseEvent OnResize()

    If (RunErrHandler(lobjError)) Then
      ' Adds a new entry with the same values to RenraRia.Debug.Root while the switch holds a
      ' container there.
      lobjError.Raise()

      SyncLock mv_ThreadSync
        ReDim Preserve mv_aError(mv_lError)
        mv_aError(mv_lError) = lobjError
        mv_lError += 1
      End SyncLock
    End If
  End Sub

  ''' <summary>
  ''' Skips the handler stack entirely. The same instance is forwarded to Root and then stored here,
  ''' and OnResize fires before OnError.
  ''' </summary>
  Public Overloads Sub Raise(ByVal aError As ErrorSingle)
    aError.Raise(aError)

    SyncLock mv_ThreadSync
      ReDim Preserve mv_aError(mv_lError)
      mv_aError(mv_lError) = aError
      mv_lError += 1
    End SyncLock

    RaiseEvent OnResize()
    RaiseEvent OnError(aError)
  End Sub

  Public Sub Add(ByVal aiNumber As Integer, ByVal asDescription As String, ByVal asCreator As String, ByVal avCause As Object)
    SyncLock mv_ThreadSync
      ReDim Preserve mv_aError(mv_lError)
      mv_aError(mv_lError) = New ErrorSingle(aiNumber, asDescription, asCreator, avCause)
      mv_lError += 1
    End SyncLock

    RaiseEvent OnResize()
  End Sub

  Public Sub Add(ByVal aError As ErrorSingle)
    SyncLock mv_ThreadSync
      ReDim Preserve mv_aError(mv_lError)
      mv_aError(mv_lError) = aError
      mv_lError += 1
    End SyncLock

    RaiseEvent OnResize()
  End Sub

  ''' <summary>
  ''' Reserves room for every incoming entry up front and then copies them by index. OnResize fires
  ''' once per copied entry while the lock is still held.
  ''' </summary>
  Public Sub Add(ByVal aErrorCont As ErrorContainer)
    If aErrorCont.Count > 0 Then
      SyncLock mv_ThreadSync
        ReDim Preserve mv_aError(mv_lError + aErrorCont.Count - 1)

        For liCount As Integer = 0 To aErrorCont.Count - 1
          mv_aError(mv_lError) = aErrorCont(liCount)
          mv_lError += 1
          RaiseEvent OnResize()
        Next liCount
      End SyncLock
    End If
  End Sub

  Public Function Count() As Integer
    Return mv_lError
  End Function

  ''' <summary>
  ''' OnClear is raised only when there was something to clear.
  ''' </summary>
  Public Sub Clear()
    If mv_lError > 0 Then
      For Each lError As ErrorSingle In mv_aError
        lError = Nothing
      Next

      SyncLock mv_ThreadSync
        mv_lError = 0
        mv_aError = {}
      End SyncLock

      RaiseEvent OnClear()
    End If
  End Sub

  ''' <summary>
  ''' Only shrinks the list, keeping the first aiNewSize entries. With Count 5, Resize(2) keeps
  ''' entries 0 and 1, and Resize(0) leaves an empty array. Sizes of Count or larger, and negative
  ''' sizes, are ignored.
  ''' </summary>
  Public Sub Resize(ByVal aiNewSize As Integer)
    If (aiNewSize > -1) And (aiNewSize < mv_lError) Then
      SyncLock mv_ThreadSync
        mv_lError = aiNewSize
        ReDim Preserve mv_aError(mv_lError - 1)
      End SyncLock

      RaiseEvent OnResize()
    End If
  End Sub

  ''' <summary>
  ''' Returns the internal array itself, so changing its elements changes this container.
  ''' </summary>
  Public Function Errors() As ErrorSingle()
    Return mv_aError
  End Function

  ''' <summary>
  ''' An out-of-range index yields Nothing instead of throwing.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal aiIndex As Integer) As ErrorSingle
    Get
      Item = Nothing
      If aiIndex >= 0 AndAlso aiIndex < mv_lError Then
        Return mv_aError(aiIndex)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Produces one line per entry, using ErrorSingle.ToString with the same flag.
  ''' </summary>
  Overloads Function ToString(Optional ByVal abHex As Boolean = False) As String
    Dim lsError As New Text.StringBuilder

    For Each lError As ErrorSingle In mv_aError
      lsError.AppendLine(lError.ToString(abHex))
    Next

    Return lsError.ToString
  End Function
End Class

''' <summary>
''' Beinhaltet Fehlermeldungen.
''' </summary>
<DebuggerDisplay("ErrorSingle({mv_lError}): {mv_sCreator} - {mv_sDescription}")> _
Public Class ErrorSingle
  'Private Objekt-Variablen
  Private mv_lError As Integer = 0
  Private mv_sDescription As String = ""
  Private mv_sCreator As String = ""
  Private mv_vCause As Object = Nothing

  'Internal Methods
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Erzeugt eine Fehlermeldung.
  ''' </summary>
  Public Sub New(ByVal aiNumber As Integer, Optional ByVal asDescription As String = "", Optional ByVal asCreator As String = "", Optional ByVal avCause As Object = Nothing)
    mv_lError = aiNumber
    mv_sDescription = asDescription
    mv_sCreator = asCreator
    mv_vCause = avCause
  End Sub

  ''' <summary>
  ''' Wertet einen Fehler aus.
  ''' </summary>
  Public Overloads Sub Raise(ByVal aiNumber As Integer, Optional ByVal asDescription As String = "", Optional ByVal asCreator As String = "", Optional ByVal avCause As Object = Nothing)
    mv_lError = aiNumber
    mv_sDescription = asDescription
    mv_sCreator = asCreator
    mv_vCause = avCause

    ' Root is Nothing while the switch is Off, and TypeOf on Nothing is False, so nothing is added
    ' then.
    If TypeOf RenraRia.Debug.Root Is ErrorContainer Then
      RenraRia.Debug.Root.Add(aiNumber, asDescription, asCreator, avCause)
    End If
  End Sub

  ''' <summary>
  ''' Adds the passed instance itself to Root, not this instance or a copy.
  ''' </summary>
  Public Overloads Sub Raise(ByRef aError As ErrorSingle)
    If TypeOf RenraRia.Debug.Root Is ErrorContainer Then
      RenraRia.Debug.Root.Add(aError)
    End If
  End Sub

  ''' <summary>
  ''' Adds a new entry built from this instance's current values, so later changes to this instance
  ''' do not affect Root.
  ''' </summary>
  Public Overloads Sub Raise()
    If TypeOf RenraRia.Debug.Root Is ErrorContainer Then
      RenraRia.Debug.Root.Add(mv_lError, mv_sDescription, mv_sCreator, mv_vCause)
    End If
  End Sub

  'Public properties
  Public Property Number As Integer
    Get
      Return mv_lError
    End Get
    Set(value As Integer)
      mv_lError = value
    End Set
  End Property

  Public Property Description As String
    Get
      Return mv_sDescription
    End Get
    Set(value As String)
      mv_sDescription = value
    End Set
  End Property

  Public Property Creator As String
    Get
      Return mv_sCreator
    End Get
    Set(value As String)
      mv_sCreator = value
    End Set
  End Property

  Public Property Cause As Object
    Get
      Return mv_vCause
    End Get
    Set(value As Object)
      mv_vCause = value
    End Set
  End Property

  ''' <summary>
  ''' With abHex True, the creator and cause are appended, but the number stays decimal. Only
  ''' ToStringHex formats the number as hexadecimal, so 255 becomes "FF".
  ''' </summary>
  Overloads Function ToString(Optional ByVal abHex As Boolean = False) As String
    If abHex = False Then
      Return Number.ToString & vbTab & Description.ToString
    ElseIf abHex = True Then
      Return Number.ToString & vbTab & Description.ToString & vbTab & Creator.ToString & ")" & Convert.ToString(Cause) & "("
    End If
    Return Nothing
  End Function

  Overloads Function ToStringHex() As String
    Return Number.ToString("X") & vbTab & Description.ToString & vbTab & Creator.ToString & ")" & Convert.ToString(Cause) & "("
  End Function
End Class

Namespace RenraRia
  Public Module Debug
    Public Enum SwitchPosition
      [Off] = 0
      [On] = 1
    End Enum

    Private mv_Debug As SwitchPosition = SwitchPosition.[Off]

    ''' <summary>
    ''' Setting Off discards Root along with all its entries. Setting On creates an empty container
    ''' only when none exists, so switching On twice keeps the collected entries.
    ''' </summary>
    Public Property Switch As SwitchPosition
      Get
        Return mv_Debug
      End Get
      Set(value As SwitchPosition)
        mv_Debug = value

        Select Case value
          Case SwitchPosition.[Off]
            Root = Nothing
          Case SwitchPosition.[On]

            If Root Is Nothing Then
              Dim lobj As New ErrorContainer()

              Root = lobj
            End If
        End Select
      End Set
    End Property

    Public Root As ErrorContainer = Nothing
  End Module
End Namespace
