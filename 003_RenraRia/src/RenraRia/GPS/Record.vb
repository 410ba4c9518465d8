Imports RenraRia
Imports System.IO
Imports System.Runtime.InteropServices

Namespace RenraRia.GPS

    ''' <summary>
    ''' Represents one GPS record/navigation/location.
    ''' </summary>
    <DebuggerDisplay("RenraRia.GPS.Record({CameraGroups}/{Time.DayOfYear}): Latitude = {Latitude}; Longitude = {Longitude}; Altitude = {Altitude}"),
    Serializable,
        StructLayout(LayoutKind.Sequential, Pack:=2)>
    Public Structure Record
        ''' <summary>
        ''' One bit for each of the camera groups.
        ''' </summary>
        Public CameraGroups As UInt32

        ''' <summary>
        ''' The exact date and time of the GPS record.
        ''' </summary>
        Public Time As DateTime

        ''' <summary>
        ''' The latitude of this record.
        ''' </summary>
        Public Latitude As Double

        ''' <summary>
        ''' The longitude of this record.
        ''' </summary>
        Public Longitude As Double

        ''' <summary>
        ''' The altitude of this record.
        ''' </summary>
        Public Altitude As Single

        ''' <summary>
        ''' Returns itself.
        ''' </summary>
        Public Function Self() As Record
            Return Me
        End Function

        ''' <summary>
        ''' Reads this record.
        ''' </summary>
        Public Sub Read(Reader As BinaryReader)
            CameraGroups = Reader.ReadUInt32()
            Time = DateTime.FromBinary(Reader.ReadInt64())
            Latitude = Reader.ReadDouble()
            Longitude = Reader.ReadDouble()
            Altitude = Reader.ReadSingle()
        End Sub

        ''' <summary>
        ''' Creates and reads a record.
        ''' </summary>
        Public Shared Function Create(Reader As BinaryReader) As Record
            Create.Read(Reader)
        End Function

        ''' <summary>
        ''' Write this record.
        ''' </summary>
        Public Sub Write(Writer As BinaryWriter)
            Writer.Write(CameraGroups)
            Writer.Write(Time.ToBinary())
            Writer.Write(Latitude)
            Writer.Write(Longitude)
            Writer.Write(Altitude)
        End Sub

    End Structure

    ''' <summary>
    ''' Represents one base index.
    ''' </summary>
    <DebuggerDisplay("RenraRia.GPS.BaseIndex({CameraGroups}/{DayOfYear}): Position = {Position}; Length = {Length}"),
     Serializable,
        StructLayout(LayoutKind.Sequential, Pack:=2)>
    Public Structure BaseIndex
        ''' <summary>
        ''' One bit for each of the camera groups.
        ''' </summary>
        Public CameraGroups As UInt32

        ''' <summary>
        ''' Day of the year of the indexes.
        ''' </summary>
        Public DayOfYear As Integer

        ''' <summary>
        ''' The position of the first index in the index file.
        ''' </summary>
        Public Position As Long

        ''' <summary>
        ''' The length of the indexes in the file.
        ''' </summary>
        Public Length As Long

        ''' <summary>
        ''' Only available when the indexes/records are loaded.
        ''' </summary>
        <NonSerialized> Public Records() As Record

        ''' <summary>
        ''' Only available when the indexes/records are loaded.
        ''' </summary>
        <NonSerialized> Public ActionIndex() As Integer

        ''' <summary>
        ''' Returns if this base index is empty.
        ''' </summary>
        Public Function IsEmpty() As Boolean
            Return (Length = 0)
        End Function

    End Structure

    ''' <summary>
    ''' Represent the favorites of the cameras.
    ''' </summary>
    Public Class CameraFavorite

#Region "Nested Types"

        ''' <summary>
        ''' Represent the favorites of the cameras.
        ''' </summary>
        Partial Public Class Favorite

            ''' <summary>
            ''' The name of the favorite.
            ''' </summary>
            Public Name As String

            ''' <summary>
            ''' The ID of the favorite. See <see cref="GetProfileID"/> about handling profiles IDs.
            ''' </summary>
            Public ID As UInt32 = 0

            ''' <summary>
            ''' A collection of profiles that contains the settings of this favorite.
            ''' </summary>
            Public Profiles() As String

            ''' <summary>
            ''' Gets a value that indicates whether the specified profile belongs to this favorite.
            ''' </summary>
            Public Function Contains(Profile As String) As Boolean
                If Profiles Is Nothing Then Return False
                Return Array.FindIndex(Profiles, Function(x) String.Equals(x, Profile, StringComparison.OrdinalIgnoreCase)) > -1
            End Function

        End Class

#End Region

        ''' <summary>
        ''' Key of a favorite section: number of the camera group (bit position of the ID, 1 based).
        ''' </summary>
        Public Const VerFileAge As String = "CameraGroupNumber"

        ''' <summary>
        ''' Key of a favorite section: the profiles (cameras) of the group.
        ''' </summary>
        Public Const ProfileIni As String = "CameraGroupName"

        ''' <summary>
        ''' Raw data of the loaded camera favorites file.
        ''' </summary>
        Protected _INI As INI.FileBase

        ''' <summary>
        ''' All loaded favorites.
        ''' </summary>
        Protected _Favorites As New List(Of Favorite)


        ''' <summary>
        ''' Reads the specified INI file.
        ''' </summary>
        ''' <param name="FilePath">The path of the favorites file.</param>
        Public Sub New(FilePath As String)
            If Not IO.File.Exists(FilePath) Then Exit Sub

            ' Read the lines of the INI file.
            Me._INI = New INI.FileBase(FilePath)

            Dim p As Integer
            Dim CurSection As INI.Section, TmpFavorite As Favorite
            For i As Integer = 1 To Me._INI.Count - 1

                CurSection = Me._INI(i) ' Select the current section.
                TmpFavorite = New Favorite ' Create a new instance of Favorite.
                p = CurSection.KeyExt(VerFileAge, 0)

                ' Set up the new instance of the Favorite.
                With TmpFavorite
                    .Name = CurSection.Name
                    If p > 0 Then
                        With TmpFavorite
                            ' Set the ID of the favorite.
                            .ID = CUInt(1 << (p - 1))
                        End With
                    End If

                    ' Read the current profiles of the favorite.
                    .Profiles = CurSection.KeyArray(ProfileIni)
                End With
                Me._Favorites.Add(TmpFavorite)

                ' Nothing the current section.
                CurSection = Nothing
            Next

        End Sub

        ''' <summary>
        ''' Gets a value that indicates whether the specified profile is in any favorite.
        ''' </summary>
        ''' <param name="Profile">The name of the profile.</param>
        ''' <returns>True, if the specified profile is in any favorite; otherwise, False.</returns>
        Public Function ContainsProfile(Profile As String) As Boolean
            Return (Me._Favorites.FindIndex(Function(ByVal arg As Favorite) arg.Contains(Profile)) > -1)
        End Function

        ''' <summary>
        ''' Gets the ID of the profile. Because a profile could not contain another one, more profiles need to be check.
        ''' </summary>
        ''' <param name="Profile">The name of the profile.</param>
        ''' <returns>The ID of the profile; otherwise, zero.</returns>
        Public Function GetProfileID(Profile As String) As UInt32
            GetProfileID = 0
            For Each FavoriteItem As Favorite In Me._Favorites.FindAll(Function(ByVal arg As Favorite) arg.Contains(Profile))
                GetProfileID = (GetProfileID Or FavoriteItem.ID)
            Next
        End Function

    End Class

End Namespace
