' Stores contact records and declares a contract for collections of them. Contact holds name,
' note, image and organization fields, plus separate Work and Home LocationData blocks with
' postal, phone and web strings. Container is an abstract base that derived classes implement to
' open a file of contacts, find contacts by index or display name, count, remove, create, save and
' reload them. Each string property starts as an empty string rather than Nothing.
Imports System.Drawing

Namespace RenraRia.Data.Address
Public Class Contact

   Public Class LocationData

      Public Sub New()
      End Sub

      Public Overridable Property Street As String = ""
      Public Overridable Property ExtendedAddress As String = ""
      Public Overridable Property PostalCode As String = ""
      Public Overridable Property PostOfficeBox As String = ""
      Public Overridable Property City As String = ""
      Public Overridable Property Region As String = ""
      Public Overridable Property Country As String = ""
      Public Overridable Property AddressLabel As String = ""
      Public Overridable Property Phone As String = ""
      Public Overridable Property Fax As String = ""
      Public Overridable Property MobilePhone As String = ""
      Public Overridable Property EMail As String = ""
      Public Overridable Property URL As String = ""

      ''' <summary>
      ''' Builds a new base LocationData and copies all thirteen string properties into it, so later
      ''' edits to the copy's properties leave this instance unchanged.
      ''' </summary>
      Public Overridable Function Clone() As LocationData

         Dim n As New LocationData()

         With n
            .Street = Street
            .ExtendedAddress = ExtendedAddress
            .PostalCode = PostalCode
            .PostOfficeBox = PostOfficeBox
            .City = City
            .Region = Region
            .Country = Country
            .AddressLabel = AddressLabel
            .Phone = Phone
            .Fax = Fax
            .MobilePhone = MobilePhone
            .EMail = EMail
            .URL = URL
         End With

         Return n

      End Function

   End Class

   ''' <summary>
   ''' Each Contact starts with its own empty Work and Home blocks, so their fields can be read
   ''' without a null check until a setter replaces them.
   ''' </summary>
   Protected _Work As LocationData = New LocationData
   Protected _Home As LocationData = New LocationData

   Public Sub New()
   End Sub

   ''' <summary>
   ''' The getter returns the stored instance itself, so edits made through Work change this
   ''' contact; call Clone for an independent copy.
   ''' </summary>
   Public Property Work As LocationData
      Get
         Return _Work
      End Get
      Set(value As LocationData)
         _Work = value
      End Set
   End Property

   Public Property Home As LocationData
      Get
         Return _Home
      End Get
      Set(value As LocationData)
         _Home = value
      End Set
   End Property

   Public Overridable Property DisplayName As String = ""
   Public Overridable Property HonoricPrefix As String = ""
   Public Overridable Property HonoricSuffix As String = ""
   Public Overridable Property LastName As String = ""
   Public Overridable Property FirstName As String = ""
   Public Overridable Property AdditionalName As String = ""

   Public Overridable Property Note As String = ""

   ''' <summary>
   ''' Unlike the string fields, Photo and Logo start as Nothing, so callers must check them before
   ''' use.
   ''' </summary>
   Public Overridable Property Photo As Image = Nothing
   Public Overridable Property Logo As Image = Nothing
   Public Overridable Property Organization As String = ""
   Public Overridable Property Office As String = ""
   Public Overridable Property Section As String = ""
   Public Overridable Property JobTitle As String = ""
   Public Overridable Property JobRole As String = ""

End Class

Public MustInherit Class Container

   Public MustOverride Function Open(FileName As String) As Boolean
   ''' <summary>
   ''' The two overloads let a caller find a contact either by its position or by its DisplayName.
   ''' </summary>
   Public MustOverride Function GetContact(Index As Integer) As Contact
   Public MustOverride Function GetContact(DisplayName As String) As Contact
   Public MustOverride Function HasContact(DisplayName As String) As Boolean
   Public MustOverride Function Count() As Integer
   Public MustOverride Sub Clear()
   Public MustOverride Function IndexOf(Item As Contact) As Integer
   Public MustOverride Function Remove(Item As Contact) As Boolean
   Public MustOverride Function CreateContact() As Contact
   ''' <summary>
   ''' FileName defaults to an empty string; each derived class decides what saving without a name
   ''' means.
   ''' </summary>
   Public MustOverride Function Save(Optional FileName As String = "") As Boolean
   Public MustOverride Sub Reload()

End Class

End Namespace
