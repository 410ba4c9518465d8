Namespace RenraRia.Picture
''' <summary>
''' Will be used in the near future ... if I continue developing XMP. It holds a record written in 8BIM format.
''' </summary>
Public Class Adobe8BIM
  ''' <summary>Byte order of Photoshop resources (big-endian).</summary>
  Protected Const BE As String = "MM"
   ''' <summary>Used for creating XML, but don't judge.</summary>
   Private mv_Major As Byte, mv_Minor As Byte, mv_TagNr As Integer
   ''' <summary>No special usage.</summary>
   Public Name As String = ""
   ''' <summary>The bytes ... whatever ...</summary>
   Public Data As Binary
   ''' <summary>Constructor with no parameters.</summary>
   Sub New()
      Data = New Binary(, BE)
   End Sub
   ''' <summary>Constructor with basic parameters.</summary>
   Sub New(ByVal Major As Byte, ByVal Minor As Byte, ByVal Name As String, ByVal Data As Binary)
      mv_Major = Major : mv_Minor = Minor : mv_TagNr = (CInt(mv_Major) << 8) + mv_Minor
      Me.Name = Name : Me.Data = Data : Me.Data.ByteOrder = BE
   End Sub
   ''' <summary>Constructor with tag.</summary>
   Sub New(ByVal Major As Byte, ByVal Minor As Byte)
      mv_Major = Major : mv_Minor = Minor : mv_TagNr = (CInt(mv_Major) << 8) + mv_Minor
      Data = New Binary(, BE)
   End Sub
   ''' <summary>The major and minor byte as a string for use in XML.</summary>
   Public Property Tag() As String
      Get
         Return Right("000" & Hex(mv_TagNr), 4)
      End Get
      Set(ByVal Value As String)
         If Len(Value) = 4 AndAlso IsNumeric("&H" & Value) Then
            mv_Major = CByte("&H" & Value.Substring(0, 2))
            mv_Minor = CByte("&H" & Value.Substring(2, 2))
            mv_TagNr = (CInt(mv_Major) << 8) + mv_Minor
         End If
      End Set
   End Property
   ''' <summary>The Major and Minor byte in <c>Integer</c> format.</summary>
   Public Property TagNr() As Integer
      Get
         Return mv_TagNr
      End Get
      Set(ByVal Value As Integer)
         mv_TagNr = Value : mv_Minor = Value And &HFF : mv_Major = (Value >> 8) And &HFF
      End Set
   End Property
   ''' <summary>The major byte. Just another way to access the data.</summary>
   Public Property Major() As Byte
      Get
         Return mv_Major
      End Get
      Set(ByVal Value As Byte)
         mv_Major = Value : mv_TagNr = (CInt(mv_Major) << 8) + mv_Minor
      End Set
   End Property
   ''' <summary>The minor byte. Just another way to access the data.</summary>
   Public Property Minor() As Byte
      Get
         Return mv_Minor
      End Get
      Set(ByVal Value As Byte)
         mv_Minor = Value : mv_TagNr = (CInt(mv_Major) << 8) + mv_Minor
      End Set
   End Property
   ''' <summary>The length of the complete record.</summary>
   Public Function Length() As Integer
      Dim lLength As Integer = 7 + Name.Length
      If (lLength And 1) = 1 Then lLength += 1
      lLength += 4 + Data.Count
      If (lLength And 1) = 1 Then lLength += 1
      Return lLength
   End Function
   ''' <summary>Returns the Record as a Binary.</summary>
   Public Function Data8BIM() As Binary
      Dim B As New Binary(, BE) : B.Resize(Length())
      B.setString(0, "8BIM") : B.setByte(4, mv_Major) : B.setByte(5, mv_Minor)
      Dim lLen As Integer = Name.Length And &HFF
      B.setByte(6, CByte(lLen)) : B.setString(7, Left(Name, lLen))
      Dim I As Integer
      If (lLen And 1) = 1 Then
         I = 7 + lLen
      Else
         I = 8 + lLen
      End If
      B.setUInteger(I, CUInt(Data.Count)) : I += 4
      B.setByteArray(I, Data.getByteArray)
      Return B
   End Function
   ''' <summary>Sets the record from the Binary <c>value</c>.</summary>
   Public WriteOnly Property Set8BIM() As Binary
      Set(ByVal value As Binary)
         If "8BIM".Equals(value.getString(0, 4)) Then
            mv_Major = value.getByte(4) : mv_Minor = value.getByte(5) : mv_TagNr = (CInt(mv_Major) << 8) + mv_Minor
            Dim lLen As Integer = value.getByte(6), I As Integer
            Name = value.getString(7, lLen)
            If (lLen And 1) = 1 Then
               I = 7 + lLen
            Else
               I = 8 + lLen
            End If
            lLen = value.getInteger(I) : I += 4
            Data = value.getSubBinary(I, lLen, BE, "8BIM")
         End If
      End Set
   End Property
   ''' <summary>
   ''' Reads the 8BIM records from <c>Data</c> starting at offset <c>FromOffset</c>.
   ''' </summary>
   ''' <param name="FromOffset">Optional; the default zero means from the beginning.</param>
   ''' <returns>The list of read records.</returns>
   Public Overloads Shared Function Read(ByVal Data As Binary, Optional ByVal FromOffset As Integer = 0) As List(Of Adobe8BIM)
      Dim DLen As Integer = Data.Count, I As Integer = 0
      Dim l8BIMs As New List(Of Adobe8BIM) : Data.ByteOrder = BE
      While Data.getString(FromOffset, 4) = "8BIM"
         Dim l8BIM As New Adobe8BIM(Data.getByte(FromOffset + 4), Data.getByte(FromOffset + 5))
         FromOffset += 6 : I = Data.getByte(FromOffset) : FromOffset += 1
         With l8BIM
            If I > 0 Then
               .Name = Data.getString(FromOffset, I)
               FromOffset += I
            End If
            If (I And 1) = 0 Then FromOffset += 1
            I = CInt(Data.getUInteger(FromOffset)) : FromOffset += 4
            If I > 0 Then
               With Data
                  l8BIM.Data = .getSubBinary(FromOffset, I)
               End With
            Else
               l8BIM.Data = New Binary(, BE, "APP13")
            End If
            FromOffset += I
         End With
         l8BIMs.Add(l8BIM)
         If (FromOffset And 1) = 1 Then FromOffset += 1
         If FromOffset >= DLen Then
            Exit While
         End If
      End While
      l8BIMs.TrimExcess()
      Return l8BIMs
   End Function
End Class
End Namespace
