' Keeps one shared INI file and a cached section with the empty name that holds the lens data.
' Assigning PropertyFile replaces the file and rebuilds the cache, and LensData builds the cache
' from the file on first use. Errors while finding or adding the section are caught and ignored,
' so LensData can return Nothing.
Namespace RenraRia.Camera
''' <summary>Holds the settings file and its lens data section.</summary>
Friend Module LensDataSettings
   Private _Section As INI.Section
   Private _PropertyFile As New INI.FileBase
   ''' <summary>The settings file; never returns Nothing.</summary>
   Public Property PropertyFile() As INI.FileBase
      Get
         If _PropertyFile Is Nothing Then
            _PropertyFile = New INI.FileBase
            Return _PropertyFile
         End If
         Return _PropertyFile
      End Get
      Set(ByVal value As INI.FileBase)
         _PropertyFile = value
         If _PropertyFile Is Nothing Then
            ' Assigning Nothing gives a fresh file and a new section that is not added to that
            ' file.
            _PropertyFile = New INI.FileBase
            _Section = New INI.Section
         Else
            With _PropertyFile
               Try
                  If Not .SectionExists("") Then .SectionAdd("", True)
                  _Section = .Item("", True)
               Catch ex As Exception
               End Try
            End With
         End If
      End Set
   End Property
   ''' <summary>Returns the lens data section, creating it if needed.</summary>
   Public Function LensData() As INI.Section
      ' The setter refreshes the cache whenever the file is replaced.
      If _Section IsNot Nothing Then Return _Section
      With PropertyFile
         Try
            If Not .SectionExists("") Then .SectionAdd("", True)
            _Section = .Item("", True)
         Catch ex As Exception
         End Try
      End With
      Return _Section
   End Function
End Module
End Namespace
