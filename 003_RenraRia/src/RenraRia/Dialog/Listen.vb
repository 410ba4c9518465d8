Namespace RenraRia.Dialog
Public Module Listen
  ''' <summary>
  ''' Zeigt einen Dialog, um ein oder mehrere Objekte auswählen zu können.
  ''' </summary>
  ''' <param name="Parent">Das Eltern-Formular des Dialogs.</param>
  ''' <param name="Liste">Das vorzugebende Array.</param>
  ''' <param name="Caption">Der anzuzeigende Titel des Dialogs.</param>
  ''' <param name="InitSelection">Das anfänglich vorzugebende Element; leer lassen, wenn keines vorausgewählt werden soll.</param>
  ''' <returns>Einen String(multi). Ist <c>Nothing</c>, so wurde der Dialog abgebrochen.</returns>
  Public Function ListenAuswahlMultiResult(ByVal Parent As Form,
                                         ByVal Liste() As String,
                                         ByVal Caption As String,
                                         Optional ByVal InitSelection As String = Nothing) As String()
    If Liste Is Nothing OrElse Liste.Length = 0 Then Return Nothing

    Using Dlg As New dlgListAuswahl
      With Dlg
        .Text = Caption
        With .lstListe
          .BeginUpdate()
          .Items.AddRange(Liste)
          .SelectionMode = SelectionMode.MultiExtended
          .EndUpdate()
        End With
        If Not String.IsNullOrEmpty(InitSelection) Then
          With .lstListe
            .SelectedIndex = .FindStringExact(InitSelection)
          End With
        End If
        .txtNew.Visible = False

        .lstListe.Select()
        Dim r = .ShowDialog(Parent)
        Select Case r
          Case DialogResult.OK
            Dim Result(.lstListe.SelectedIndices.Count - 1) As String
            .lstListe.SelectedItems.CopyTo(Result, 0)
            Return Result
          Case Else
            Return Nothing
        End Select
      End With
    End Using
  End Function

  ''' <summary>
  ''' Zeigt einen Dialog, um ein Element aus der Liste auswählen zu können.
  ''' </summary>
  ''' <param name="Parent">Das Eltern-Formular des Dialogs.</param>
  ''' <param name="Liste">Das vorzugebende Array.</param>
  ''' <param name="Caption">Der anzuzeigende Titel des Dialogs.</param>
  ''' <returns>Einen Integer. Ist <c>-1</c> zurückgegeben worden, so wurde <c>Abbruch</c> geklickt oder die Liste war leer.</returns>
  Public Function ListenAuswahlToIndex(ByVal Parent As Form,
                                              ByVal Liste() As String,
                                              ByVal Caption As String) As Integer
    If Liste Is Nothing OrElse Liste.Length = 0 Then Return -1
    Using Dlg As New dlgListAuswahl
      With Dlg
        .Text = Caption
        With .lstListe
          .BeginUpdate()
          .Items.AddRange(Liste)
          .EndUpdate()
        End With

        Dim r = .ShowDialog(Parent)
        Select Case r
          Case DialogResult.OK : Return .lstListe.SelectedIndex
          Case Else : Return -1
        End Select
      End With
    End Using
  End Function

  ''' <summary>
  ''' Zeigt einen Dialog, um ein Element aus der Liste auswählen zu können.
  ''' </summary>
  ''' <param name="Parent">Das Eltern-Formular des Dialogs.</param>
  ''' <param name="Liste">Das vorzugebende Array.</param>
  ''' <param name="Caption">Der anzuzeigende Titel des Dialogs.</param>
  ''' <param name="InitSelection">Das anfänglich vorzugebende Element; leer lassen, wenn keines vorausgewählt werden soll.</param>
  ''' <returns>Einen String. Ist <c>Nothing</c> zurückgegeben worden, so wurde <c>Abbruch</c> geklickt.</returns>
  Public Function ListenAuswahl(ByVal Parent As Form,
                                       ByVal Liste() As Routinen.ListBasics.ColorListItem,
                                       ByVal Caption As String,
                                       Optional ByVal InitAddText As Boolean = False,
                                       Optional ByVal InitSelection As String = Nothing,
                                       Optional ByVal CheckFunction As Func(Of String, Boolean) = Nothing) As String
    If Liste Is Nothing OrElse Liste.Length = 0 Then Return Nothing

    Using Dlg As New dlgListAuswahl
      With Dlg
        .Text = Caption
        .CheckFunction = CheckFunction
        With .lstListe
          .BeginUpdate()
          .Items.AddRange(Liste)
          .EndUpdate()
        End With
        If Not String.IsNullOrEmpty(InitSelection) Then
          With .lstListe
            .SelectedIndex = .FindStringExact(InitSelection)
          End With
          If InitAddText Then
            .txtNew.Text = InitSelection
          End If
        End If
        .txtNew.Visible = InitAddText

        Dim r = .ShowDialog(Parent)
        Select Case r
          Case DialogResult.OK
            If InitAddText Then
              Return .txtNew.Text
            Else
              Return .lstListe.SelectedItem.ToString
            End If
          Case Else
            Return Nothing
        End Select
      End With
    End Using
  End Function

  ''' <summary>
  ''' Zeigt einen Dialog, um ein Element aus der Liste auswählen zu können.
  ''' </summary>
  ''' <param name="Parent">Das Eltern-Formular des Dialogs.</param>
  ''' <param name="Liste">Das vorzugebende Array.</param>
  ''' <param name="Caption">Der anzuzeigende Titel des Dialogs.</param>
  ''' <param name="InitSelection">Das anfänglich vorzugebende Element; leer lassen, wenn keines vorausgewählt werden soll.</param>
  ''' <returns>Einen String. Ist <c>Nothing</c> zurückgegeben worden, so wurde <c>Abbruch</c> geklickt.</returns>
  Public Function ListenAuswahl(ByVal Parent As Form,
                                       ByVal Liste() As String,
                                       ByVal Caption As String,
                                       Optional ByVal InitAddText As Boolean = False,
                                       Optional ByVal InitSelection As String = Nothing,
                                       Optional ByVal CheckFunction As Func(Of String, Boolean) = Nothing) As String
    If (Liste Is Nothing OrElse Liste.Length = 0) AndAlso InitAddText = False Then Return Nothing
    Using Dlg As New dlgListAuswahl
      With Dlg
        .Text = Caption
        .CheckFunction = CheckFunction
        With .lstListe
          .BeginUpdate()
          If Liste IsNot Nothing Then .Items.AddRange(Liste)
          .EndUpdate()
        End With
        If Not String.IsNullOrEmpty(InitSelection) Then
          .lstListe.SelectedIndex = .lstListe.FindStringExact(InitSelection)
          If InitAddText Then
            .txtNew.Text = InitSelection
          End If
        End If

        .txtNew.Visible = InitAddText

        Dim r = .ShowDialog(Parent)
        Select Case r
          Case DialogResult.OK
            If InitAddText Then
              Return .txtNew.Text
            Else
              Return .lstListe.SelectedItem.ToString
            End If
          Case Else : Return Nothing
        End Select
      End With
    End Using
  End Function
End Module
End Namespace
