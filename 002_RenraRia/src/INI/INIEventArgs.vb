' Carries the details of a change in the INI object model to event handlers: the kind of object
' that raised it, the action, and the key or section involved. Each constructor fills a different
' subset, and the Key, Section and NewSection it leaves unset stay Nothing, so handlers should
' test them before use. Name is captured once, when the arguments are built.
Namespace INI
''' <summary>
''' Immutable after construction: every property is read-only and only the constructors write the
''' backing fields.
''' </summary>
Public Class INIEventArgs
    Inherits EventArgs


    '// Init
    Sub New(eventCreator As EventCreator, eventAction As EventAction, eventSection As Section, newEventSection As Section)
        _Creator = eventCreator
        _Action = eventAction
        _Section = eventSection
        _NewSection = newEventSection

        ' Name is read from the old section, so eventSection must not be Nothing; the new section
        ' is only stored.
        _Name = _Section.Name
    End Sub

    ''' <summary>
    ''' For events that concern no particular key or section; Name may stay Nothing.
    ''' </summary>
    Sub New(eventCreator As EventCreator, eventAction As EventAction, Optional eventName As String = Nothing)
        _Creator = eventCreator
        _Action = eventAction
        _Name = eventName
    End Sub


    ''' <summary>
    ''' Creator is fixed to Key; Name is copied now, so renaming the key later does not change this
    ''' value.
    ''' </summary>
    Sub New(eventKey As Key, eventAction As EventAction)
        _Key = eventKey
        _Action = eventAction
        _Creator = EventCreator.Key

        _Name = eventKey.Name
    End Sub

    ''' <summary>
    ''' Creator is fixed to Section and Name is copied from the section at this moment.
    ''' </summary>
    Sub New(eventSection As Section, eventAction As EventAction)
        _Section = eventSection
        _Action = eventAction
        _Creator = EventCreator.Section

        _Name = _Section.Name
    End Sub


    '// Access
    Public ReadOnly Property Creator() As EventCreator
        Get
            Return _Creator
        End Get
    End Property
    Private _Creator As EventCreator
    Public ReadOnly Property Key() As Key
        Get
            Return _Key
        End Get
    End Property
    Private _Key As Key = Nothing
    Public ReadOnly Property Section() As Section
        Get
            Return _Section
        End Get
    End Property
    Private _Section As Section = Nothing
    Public ReadOnly Property Action() As EventAction
        Get
            Return _Action
        End Get
    End Property
    Private _Action As EventAction
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    Private _Name As String = Nothing
    Public ReadOnly Property NewSection() As Section
        Get
            Return _NewSection
        End Get
    End Property
    Private _NewSection As Section = Nothing


    '// Parts
    Public Enum EventAction
        Add
        Create
        Remove
        Delete

        Modified

        SearchSection
        SearchKey

        Move
        Sort

        AutoLoad
        AutoSave

        SaveIntervalModified
        AutoLoadModified
        AutoSaveModified
    End Enum
    ''' <summary>
    ''' The Key and Section constructors choose their value themselves; the other constructors take
    ''' it from the caller.
    ''' </summary>
    Public Enum EventCreator
        INIBase
        INIFile
        Section
        Key
    End Enum

End Class
End Namespace
