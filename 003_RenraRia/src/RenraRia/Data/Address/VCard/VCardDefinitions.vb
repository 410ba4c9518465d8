' Enums for vCard fields: name display order, MIME parameter names, privacy class, and telephone,
' e-mail, location and gender kinds, plus an interface for an item tied to a home or work
' destination.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace RenraRia.Data.Address.VCard
Namespace Definition
  Public Enum eDisplayFormat
    LastNameFirstName
    FirstNameLastName
    LastNameFirstNameAdditionalName
    FirstNameAdditionalNameLastName
    OrganizationLastNameFirstName
    LastNameFirstNameOrganization
    NickName
    OrganizationFirstNameLastName
    FirstNameLastNameOrganization
    EMailAddress
    ''' <summary>
    ''' Error is -1, outside the 0 to 9 range of the formats above it, so it never matches a valid
    ''' display format.
    ''' </summary>
    [Error] = -1
  End Enum


  Public Enum MimeParameter
    ENCODING
    VALUE
    CHARSET
    LANGUAGE

    CONTEXT

    TYPE

  End Enum

  Public Enum Security
    [PUBLIC]
    [PRIVATE]

    CONFIDENTIAL
  End Enum


  Public Enum TelefonType
    Standard
    cell
    video
    pager
    bbs
    modem
    car
    isdn
    pcs
  End Enum

  Public Enum EMail
    internet
    x400
  End Enum

  Public Enum Destination
    ''' <summary>
    ''' Unknown is 0, so an unset Destination or Country reads as Unknown.
    ''' </summary>
    Unknown
    home
    work
  End Enum


  Public Enum Country
    Unknown
    dom
    intl
  End Enum

  Public Enum Gender
    Unknown
    Female
    Male
    NoneOrNotApplicable
    Other
  End Enum

  Public Interface VCardItemByLocation
    Function ID() As String
    Function Description() As String
    Function Value() As String
    Property Location As Destination
  End Interface

End Namespace
End Namespace
