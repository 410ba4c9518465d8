Imports System.IO
Imports System.Runtime.InteropServices

Namespace Mapi
''' <summary>
''' Klasse zum Verschicken von MAIL's per Mailclient (z.B. "Outlook").
''' </summary>
Public Class Mail
    ''' <summary>
    ''' Field order and types mirror the native message structure passed to MAPISendMail;
    ''' reordering, inserting or retyping fields corrupts the call.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class MAPIMessage
        <MarshalAs(UnmanagedType.U4)> Public Reserved As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public Subject As String
        <MarshalAs(UnmanagedType.LPStr)> Public Text As String
        <MarshalAs(UnmanagedType.LPStr)> Public MessageType As String
        <MarshalAs(UnmanagedType.LPStr)> Public DateReceived As String
        <MarshalAs(UnmanagedType.LPStr)> Public ConversationID As String
        <MarshalAs(UnmanagedType.U4)> Public Flags As MAPIMessageFlags
        Public Originator As IntPtr
        <MarshalAs(UnmanagedType.U4)> Public RecipientsCount As Integer
        Public Recipients As IntPtr
        <MarshalAs(UnmanagedType.U4)> Public FileCount As Integer
        Public Files As IntPtr
    End Class
    ''' <summary>
    ''' Field order mirrors the native attachment descriptor; GetAttachments writes these back to
    ''' back into one unmanaged block.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class MAPIFileDesc
        <MarshalAs(UnmanagedType.U4)> Public Reserved As Integer
        <MarshalAs(UnmanagedType.U4)> Public Flags As Integer
        Public Position As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public Path As String
        <MarshalAs(UnmanagedType.LPStr)> Public Name As String
        Public Type As IntPtr
    End Class
    ''' <summary>
    ''' Klasse zur Beschreibung der Empfänger.
    ''' </summary>
    ''' <remarks>
    ''' Die Klasse wird sowohl als Parameter als auch als Rückgabewert von MAPI-Funktionen genutzt. Deshalb
    ''' müssen deren Funktionen als public deklariert sein.
    ''' </remarks>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class MAPIRecipDesc
        Implements ICloneable
        ''' <summary>
        ''' Field order mirrors the native recipient descriptor; GetRecipients writes these back to
        ''' back into one unmanaged block.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public Reserved As Integer
        ''' <summary>
        ''' Enthält die Kodierung für den Empfänger (visible to, Carbon-Copy, ...)
        ''' </summary>
        Public RecipClass As MAPIAdressType
        ''' <summary>
        ''' Der reale, bzw. anzuzeigende Name des Empfängers
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public Name As String
        ''' <summary>
        ''' Die eindeutige E-Mail-Adresse des Empfängers.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public Address As String
        <MarshalAs(UnmanagedType.U4)> Public eIDSize As Integer
        ''' <summary>
        ''' Zeiger auf die Empfängerstruktur (intern, nicht belegen)
        ''' </summary>
        Public EntryID As IntPtr
        ''' <summary>
        ''' Erzeugen einer Kopie
        ''' </summary>
        ''' <returns>Ein geklonter MapiRecipDesc</returns>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' Shallow copy: EntryID is copied as a pointer value, so both instances point at the
            ' same unmanaged block.
            Dim mrdCopy As New MAPIRecipDesc
            With mrdCopy
                .Reserved = Reserved
                .RecipClass = RecipClass
                .Name = Name
                .Address = Address
                .eIDSize = eIDSize
                .EntryID = EntryID
            End With
            Return mrdCopy
        End Function
    End Class

#Region "Enums"
    Public Enum MAPIAdressType As Integer
        MAPI_ORIG = 0   ' Original-Absender
        MAPI_TO = 1     ' An
        MAPI_CC = 2     ' Kopie
        MAPI_BCC = 3    ' Blind Carbon Copy
    End Enum
    Public Enum MAPILogonFlags As Integer
        ''' <summary>
        ''' Startet den Mailclient bei MAPILogon zum Login
        ''' </summary>
        MAPI_LOGON_UI = &H1
        ''' <summary>
        ''' Öffnet eine neue Session
        ''' </summary>
        MAPI_NEW_SESSION = &H2
        ''' <summary>
        ''' Neue Nachrichten werden sofort gedownloadet
        ''' </summary>
        MAPI_FORCE_DOWNLOAD = &H1000
        ''' <summary>
        ''' Zeigt einen Passwort-Dialog wenn nötig
        ''' </summary>
        MAPI_PASSWORD_UI = &H20000
    End Enum
    ''' <summary>
    ''' Flags combine bitwise; SendMail sets MAPI_RECEIPT_REQUESTED Or MAPI_UNREAD, which is
    ''' &amp;H3.
    ''' </summary>
    Public Enum MAPIMessageFlags As Integer
        MAPI_UNREAD = &H1               ' ungelesen
        MAPI_RECEIPT_REQUESTED = &H2    ' Lesebestätigung angefordert
        MAPI_SENT = &H4                 ' wird gesendet oder wurde gesendet
    End Enum
    ''' <summary>
    ''' LogInFailure and LogOnFailure share 3, so ToString on 3 may return either name.
    ''' </summary>
    Public Enum MAPIResult As Integer
        Success = 0
        UserAbort = 1
        Failure = 2
        LogInFailure = 3
        LogOnFailure = 3
        DiskFull = 4
        InsufficientMemory = 5
        BlkToo_Small = 6
        TooManySessions = 8
        TooManyFiles = 9
        TooManyRecipients = 10
        AttachmentNotFound = 11
        AttachmentOpenFailure = 12
        AttachmentWriteFailure = 13
        UnknownRecipient = 14
        BadReciptype = 15
        NoMessages = 16
        InvalidMessage = 17
        TextTooLarge = 18
        InvalidSession = 19
        TypeNotSupported = 20
        AmbiguousRecipient = 21
        MessageInUse = 22
        NetworkFailure = 23
        InvalidEditfields = 24
        InvalidRecips = 25
        NotSupported = 26
    End Enum
#End Region

    ''' <summary>
    ''' CharSet.Ansi marshals every string as ANSI, so characters outside the system code page are
    ''' not kept.
    ''' </summary>
    <DllImport("MAPI32.DLL", EntryPoint:="MAPISendMail", CharSet:=CharSet.Ansi)> _
    Protected Friend Shared Function MAPISendMail(
              ByVal Session As UIntPtr,
              ByVal hWnd As UIntPtr,
            <[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal Message As MAPIMessage,
            <MarshalAs(UnmanagedType.U4)> ByVal Flags As Integer,
            <MarshalAs(UnmanagedType.U4)> ByVal Reserved As Integer) As <MarshalAs(UnmanagedType.U4)> MAPIResult
    End Function
    <DllImport("MAPI32.DLL", EntryPoint:="MAPILogon", CharSet:=CharSet.Ansi)> _
    Protected Friend Shared Function MAPILogon(
              ByVal hWnd As UIntPtr,
            <MarshalAs(UnmanagedType.LPStr)> ByVal ProfileName As String,
            <MarshalAs(UnmanagedType.LPStr)> ByVal Password As String,
            <MarshalAs(UnmanagedType.U4)> ByVal Flags As MAPILogonFlags,
              ByVal Reserved As Integer,
        ByRef Session As UIntPtr) As <MarshalAs(UnmanagedType.U4)> Integer
    End Function
    <DllImport("MAPI32.DLL", EntryPoint:="MAPILogoff", CharSet:=CharSet.Ansi)> _
    Protected Friend Shared Function MAPILogoff(
              ByVal Session As UIntPtr,
              ByVal hWnd As UIntPtr,
            <MarshalAs(UnmanagedType.U4)> ByVal Flags As Integer,
            <MarshalAs(UnmanagedType.U4)> ByVal Reserved As Integer) As <MarshalAs(UnmanagedType.U4)> MAPIResult
    End Function
    ''' <summary>
    ''' The recipient buffer returned here belongs to MAPI and is released with MAPIFreeBuffer.
    ''' </summary>
    <DllImport("MAPI32.DLL", EntryPoint:="MAPIResolveName", CharSet:=CharSet.Ansi)> _
    Protected Friend Shared Function MAPIResolveName(
              ByVal Session As UIntPtr,
              ByVal hWnd As UIntPtr,
            <MarshalAs(UnmanagedType.LPStr)> ByVal Name As String,
            <MarshalAs(UnmanagedType.U4)> ByVal Flags As Integer,
            <MarshalAs(UnmanagedType.U4)> ByVal Reserved As Integer,
        <Out()> ByRef MapiRecipDesc As UIntPtr) As <MarshalAs(UnmanagedType.U4)> MAPIResult
    End Function
    <DllImport("MAPI32.DLL", EntryPoint:="MAPIFreeBuffer", CharSet:=CharSet.Ansi)> _
    Protected Friend Shared Function MAPIFreeBuffer(
            <[In]()> ByVal pMapiRecipient As UIntPtr) As <MarshalAs(UnmanagedType.U4)> MAPIResult
    End Function
    Private Const MAPI_LOGON_UI As Integer = &H1   ' the user is prompted to log on.
    ''' <summary>
    ''' Combined with MAPI_LOGON_UI this gives &amp;H8 Or &amp;H1 = 9, the popup value SendPopup
    ''' passes.
    ''' </summary>
    Private Const MAPI_DIALOG As Integer = &H8
    ''' <summary>
    ''' Zero means the mail client dialog opens without a parent window.
    ''' </summary>
    Private _hWnd As UIntPtr = UIntPtr.Zero
    ''' <summary>
    ''' The array index equals the result code, so entries must stay in code order; LastResult reads
    ''' Errors(_Result) directly.
    ''' </summary>
    Private ReadOnly Errors() As String = {
        "0: Erfolg", _
        "1: Benutzerabbruch", _
        "2: Genereller MAPI Fehler", _
        "3: MAPI Login Fehler", _
        "4: Plattenspeicher voll", _
        "5: Zuwenig Speicher", _
        "6: Zugriff verweigert", _
        "7: Unbekannt", _
        "8: Zu viele Sitzungen offen", _
        "9: Zu viele Anhänge", _
        "10: Zu viele Empfänger", _
        "11: Anhang wurde nicht gefunden", _
        "12: Anhang kann nicht geöffnet werden", _
        "13: Anhang kann nicht geschrieben werden", _
        "14: Unbekannte Adresse", _
        "15: Falscher Adresstyp", _
        "16: Keine Nachricthen", _
        "17: Ungültige Nachricht", _
        "18: Text zu lang", _
        "19: Ungültige Sitzung", _
        "20: Typ wird nicht unterstützt", _
        "21: Ein Adressat war doppeldeutig angegeben", _
        "22: Nachricht wird verwendet", _
        "23: Netzwerkfehler", _
        "24: Ungültige Bearbeitungsfelder", _
        "25: Ungültige Adressaten", _
        "26: Wird nicht unterstützt"}
    ''' <summary>
    ''' Recipients and attachments collect across calls and are cleared by every send, whatever its
    ''' result.
    ''' </summary>
    Private _Empfänger As New List(Of MAPIRecipDesc)
    Private _Anhänge As New List(Of String)
    ''' <summary>
    ''' Ergebnis der letzten Operation
    ''' </summary>
    ''' <remarks></remarks>
    Private _Result As MAPIResult = MAPIResult.Success
    ''' <summary>
    ''' -1 means no limit; with 0 any attachment exceeds the limit.
    ''' </summary>
    Private _maxAttachments As Integer = -1
    ''' <summary>
    ''' Stellt eine neue Emailadresse als Empfänger fest.
    ''' </summary>
    ''' <param name="email">Adresse des Empfängers.</param>
    ''' <param name="Name">Optionaler Name des Empfängers</param>
    ''' <returns>True wenn ok, andernfalls False</returns>
    ''' <remarks></remarks>
    Public Function AddTo(ByVal email As String, Optional ByVal Name As String = Nothing) As Boolean
        Return AddRecipient(email, Name, MAPIAdressType.MAPI_TO)
    End Function
    ''' <summary>
    ''' Stellt eine Kopie an die E-Mailadresse eines Empfängers fest.
    ''' </summary>
    ''' <param name="email">Adresse des Empfängers.</param>
    ''' <param name="Name">Optionaler Name des Empfängers</param>
    ''' <returns>True wenn ok, andernfalls False</returns>
    ''' <remarks></remarks>
    Public Function AddCC(ByVal email As String, Optional ByVal Name As String = Nothing) As Boolean
        Return AddRecipient(email, Name, MAPIAdressType.MAPI_CC)
    End Function
    ''' <summary>
    ''' Stellt eine anonyme Kopie an die E-Mailadresse eines Empfängers fest.
    ''' </summary>
    ''' <param name="eMail">Adresse des Empfängers.</param>
    ''' <param name="Name">Optionaler Name des Empfängers</param>
    ''' <returns>True wenn ok, andernfalls False</returns>
    ''' <remarks></remarks>
    Public Function AddBCC(ByVal eMail As String, Optional ByVal Name As String = Nothing) As Boolean
        Return AddRecipient(eMail, Name, MAPIAdressType.MAPI_BCC)
    End Function

    ''' <summary>
    ''' Fügt einen Anhang an die Email.
    ''' </summary>
    ''' <param name="strAttachmentFileName">Dateiname (mit Pfad) der Datei die angehängt werden soll.</param>
    Public Sub AddAttachment(ByVal strAttachmentFileName As String)
        ' The path is not checked here; a missing file is only reported by MAPISendMail.
        _Result = MAPIResult.Success
        _Anhänge.Add(strAttachmentFileName)
    End Sub
    ''' <summary>
    ''' Adds the specified e-mail address to the list of recipients 
    ''' who will receive the e-mail message upon send.
    ''' </summary>
    ''' <param name="eMailAddress">E-mail address of the recipient.</param>
    ''' <param name="Name">Name of the recipient</param>
    ''' <param name="howTo">Type of recipient (carbon copy, blind carbon copy)</param>
    ''' <returns>Boolean indicating success or failure.</returns>
    Private Function AddRecipient(ByVal eMailAddress As String, Optional ByVal Name As String = Nothing, Optional ByVal howTo As MAPIAdressType = MAPIAdressType.MAPI_TO) As Boolean

        _Result = MAPIResult.Success
        ' An empty address adds nothing and returns False, while Result stays Success.
        If String.IsNullOrEmpty(eMailAddress) Then Return False
        Dim recipient As New MAPIRecipDesc

        recipient.RecipClass = howTo
        If String.IsNullOrEmpty(Name) Then
            recipient.Name = eMailAddress
        Else
            recipient.Name = Name
        End If
        recipient.Address = "smtp:" + eMailAddress
        _Empfänger.Add(recipient)

        Return True

    End Function
    ''' <summary>
    ''' Versendet eine E-mail unter Nutzung eines Email-Clients mit Anzeige eines PopUp.
    ''' </summary>
    ''' <param name="Subject">Subject of the e-mail.</param>
    ''' <param name="Body">Body of the e-mail.</param>
    ''' <returns>Boolean indicating success or failure.</returns>
    Public Function SendPopup(ByVal Subject As String, ByVal Body As String) As Boolean
        Return SendMail(Subject, Body, MAPI_DIALOG Or MAPI_LOGON_UI)
    End Function
    ''' <summary>
    ''' Versendet eine E-mail unter Nutzung eines Email-Clients, ohne Anzeige des PopUp und ohne Aktion des Users
    ''' </summary>
    ''' <param name="Subject">Subject of the e-mail.</param>
    ''' <param name="Body">Body of the e-mail.</param>
    ''' <returns>Boolean indicating success or failure.</returns>
    Public Function SendDirect(ByVal Subject As String, ByVal Body As String) As Boolean
        ' Only MAPI_LOGON_UI (1) is passed, so no compose dialog opens, but a logon prompt still
        ' can.
        Return SendMail(Subject, Body, MAPI_LOGON_UI)
    End Function
    ''' <summary>
    ''' Versendet die Mail
    ''' </summary>
    ''' <param name="sSubject">Betreff</param>
    ''' <param name="sBody">Nachricht</param>
    ''' <param name="how">Flag für Popup (9) oder ohne PopUp (1)</param>
    ''' <returns>True, wenn ok</returns>
    Protected Function SendMail(ByVal sSubject As String, ByVal sBody As String, how As Integer) As Boolean
        Dim oMessage As New MAPIMessage
        ' No logon is made beforehand; a zero session leaves session handling to MAPISendMail.
        Dim session As UIntPtr = UIntPtr.Zero

        ' Serializes sends on this instance, because the recipient and attachment lists are shared
        ' between calls.
        SyncLock _ThreadLock
            Threading.Thread.BeginCriticalRegion()
            Try
                oMessage.Subject = sSubject
                oMessage.Text = sBody
                oMessage.Flags = MAPIMessageFlags.MAPI_RECEIPT_REQUESTED Or MAPIMessageFlags.MAPI_UNREAD
                ' Both helpers set the counts ByRef, so each count matches the block its pointer
                ' refers to.
                oMessage.Recipients = GetRecipients(oMessage.RecipientsCount)
                oMessage.Files = GetAttachments(oMessage.FileCount)
                _Result = MAPISendMail(session, _hWnd, oMessage, how, 0)
                Return _Result = MAPIResult.Success
            Finally
                ' Cleanup must run only after MAPISendMail returns, since the unmanaged blocks and
                ' strings must stay valid for the whole call.
                Cleanup(oMessage)
                Threading.Thread.EndCriticalRegion()
            End Try
        End SyncLock

    End Function
    ''' <summary>
    ''' Stellt die Liste der Empfänger zusammen
    ''' </summary>
    ''' <param name="RecipientCount">Anzahl der Empfänger</param>
    ''' <returns>Pointer auf die Liste</returns>
    ''' <remarks>Wird über Result ein Fehler zurückgegeben, so kann der Rückgabewert IntPtr.Zero sein</remarks>
    Private Function GetRecipients(ByRef RecipientCount As Integer) As IntPtr
        Dim EmpfängerSize As Integer
        Dim iptrl As IntPtr             ' Zeigervariable auf die Liste
        Dim lPtr As Long                ' Speicheradresse soweit

        RecipientCount = _Empfänger.Count
        ' No recipients leaves a null pointer and a count of 0; Cleanup skips freeing in that
        ' case.
        If RecipientCount = 0 Then Return IntPtr.Zero
        EmpfängerSize = Marshal.SizeOf(GetType(MAPIRecipDesc))
        ' One contiguous array of descriptors; in a 32-bit process each one is 24 bytes, so 3
        ' recipients take 72 bytes.
        iptrl = Marshal.AllocHGlobal(RecipientCount * EmpfängerSize)
        lPtr = iptrl.ToInt64

        For Each r As MAPIRecipDesc In _Empfänger
            ' False because the freshly allocated memory holds no earlier structure that could be
            ' released.
            Marshal.StructureToPtr(r, CType(lPtr, IntPtr), False)
            lPtr += EmpfängerSize
        Next
        Return iptrl

    End Function
    ''' <summary>
    ''' Stellt die Liste der Attachments zusammen
    ''' </summary>
    ''' <param name="FileCount">Anzahl der Attachments</param>
    ''' <returns>Pointer auf die Liste</returns>
    ''' <remarks>Wird über Result ein Fehler zurückgegeben, so kann der Rückgabewert IntPtr.Zero sein</remarks>
    Private Function GetAttachments(ByRef FileCount As Integer) As IntPtr
        Dim AttachmentSize As Integer
        Dim attachmentFileDesc As MAPIFileDesc
        Dim iptrl As IntPtr
        Dim lPtr As Long

        FileCount = 0

        ' With more attachments than MaxAttachments, none are sent, FileCount stays 0 and Result
        ' is not changed.
        If _Anhänge.Count = 0 OrElse (_maxAttachments > -1 AndAlso _Anhänge.Count > _maxAttachments) Then Return IntPtr.Zero

        ' allocate memory and create structures to hold the attachment structure list
        ' to pass to MAPISendMail.
        FileCount = _Anhänge.Count
        AttachmentSize = Marshal.SizeOf(GetType(MAPIFileDesc))
        iptrl = Marshal.AllocHGlobal(FileCount * AttachmentSize)
        attachmentFileDesc = New MAPIFileDesc
        lPtr = iptrl.ToInt64
        ' The literal is -1 as an Integer, which tells MAPI not to place the attachment inside the
        ' body text.
        attachmentFileDesc.Position = &HFFFFFFFF

        For Each a As String In _Anhänge
            ' The display name is the file name alone, for example "C:\a\b.pdf" gives "b.pdf";
            ' Path keeps the full path.
            attachmentFileDesc.Name = Path.GetFileName(a)
            attachmentFileDesc.Path = a
            ' The same managed descriptor is reused, and each call copies its current strings into
            ' new unmanaged memory.
            Marshal.StructureToPtr(attachmentFileDesc, CType(lPtr, IntPtr), False)
            lPtr = lPtr + AttachmentSize
        Next
        Return iptrl
    End Function
    ''' <summary>
    ''' Freigabe aller benutzten Ressourcen und Datenstrukturen
    ''' </summary>
    ''' <param name="oMessage">Die zu verschickende Nachricht</param>
    Private Sub Cleanup(ByRef oMessage As MAPIMessage)
        'release the resource assigned to Empfänger info when finished
        Dim Reclistsize As Integer = Marshal.SizeOf(GetType(MAPIRecipDesc))
        Dim Recl As Long = 0
        Dim Empfängercount As Integer = 0

        If oMessage.Recipients <> IntPtr.Zero Then
            Recl = CType(oMessage.Recipients, IntPtr).ToInt64

            ' DestroyStructure releases the ANSI strings that StructureToPtr allocated for each
            ' descriptor before the array itself is freed.
            For Empfängercount = 0 To oMessage.RecipientsCount - 1
                Marshal.DestroyStructure(CType(Recl, IntPtr), GetType(MAPIRecipDesc))
                Recl += Reclistsize
            Next

            Marshal.FreeHGlobal(oMessage.Recipients)
        End If

        'release the resource that might have been assigned to attachments
        If oMessage.Files <> IntPtr.Zero Then

            Reclistsize = Marshal.SizeOf(GetType(MAPIFileDesc))

            Recl = CType(oMessage.Files, IntPtr).ToInt64

            For Empfängercount = 0 To oMessage.FileCount - 1
                Marshal.DestroyStructure(CType(Recl, IntPtr), GetType(MAPIFileDesc))
                Recl += Reclistsize
            Next

            Marshal.FreeHGlobal(oMessage.Files)

        End If
        ' Clearing here means the next mail starts with no recipients and no attachments.
        _Empfänger.Clear()
        _Anhänge.Clear()
    End Sub
    ''' <summary>
    ''' Ergebnis der letzten Sendeaktivität als Text
    ''' </summary>
    ''' <returns>Text</returns>
    Public Function LastResult() As String
        ' Codes 1 through 26 map to the German table; 0 gives "Ok".
        If _Result <= 26 Then
            If _Result = 0 Then Return "Ok"
            Return Errors(_Result)
        End If
        ' An undefined code prints as its number, for example 30 gives "MAPI Fehler (30)".
        Return "MAPI Fehler (" & CStr(CType(_Result, MAPIResult).ToString) & ")"
    End Function

    ''' <summary>
    ''' Ergebnis der letzten Operation
    ''' </summary>
    Public ReadOnly Property Result() As MAPIResult
        Get
            Return _Result
        End Get
    End Property
    ''' <summary>
    ''' -1, the default, disables the limit checked in GetAttachments.
    ''' </summary>
    Public Property MaxAttachments() As Integer
        Get
            Return _maxAttachments
        End Get
        Set(value As Integer)
            _maxAttachments = value
        End Set
    End Property
    ''' <summary>
    ''' The lock object is per instance, so two Mail instances can still call MAPI at the same time.
    ''' </summary>
    Private _ThreadLock As New Object
End Class
End Namespace
