' Lets the user pick a file and imports it into the given INI.FileBase through a dlgImport2INI
' form. Dialog opens an OpenFileDialog in a folder remembered between calls, maps the lowercased
' extension to an import type, then shows the import form modally over parent. It returns True
' once that form has been shown, and False on cancel, an unmatched extension or a failed
' ShowDialog.
Imports INI
Imports qs = My.Resources.qSquare

' A class, not a module: a module would lend its Dialog to every file and hide the namespace RenraRia.Dialog there.
Public NotInheritable Class Import2INI
	Public Shared Function Dialog(ByVal INI_ As INI.FileBase, ByVal notImportKeys As String(), ByVal parent As Form) As Boolean
		' Static keeps the last chosen folder for the life of the process, so the first call
		' starts in My Documents.
		Static Dir_ As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
		Dim dlgImporting As Form = Nothing
		Dim d As New OpenFileDialog
		Try ' определим имя файла
			With d
				.Title = dlgImport2INI.ResourceString(dlgImport2INI.ResourceIndex.DlgTitleImportDefinitions)
				.Filter = dlgImport2INI.ResourceString(dlgImport2INI.ResourceIndex.FilterPropertyFiles) & qs.cls_Property & "|" &
          dlgImport2INI.ResourceString(dlgImport2INI.ResourceIndex.FilterTextFiles) & qs.cls_Text & "|" &
          dlgImport2INI.ResourceString(dlgImport2INI.ResourceIndex.FilterAllFiles) & qs.nll_Any
				.DefaultExt = qs.cls_Property
				.RestoreDirectory = True
				.InitialDirectory = Dir_
			End With
			Dim res As DialogResult = d.ShowDialog(parent) ' выбираем файл
			If res = DialogResult.OK Then ' импортируем данные
				Dir_ = System.IO.Path.GetDirectoryName(d.FileName)
				' An extension that matches none of the three cases skips every import form and
				' ends at the final Return False.
				Select Case System.IO.Path.GetExtension(d.FileName).ToLower
					Case qs.typ_PropertyIni
						dlgImporting = New dlgImport2INI(d.FileName, INI_, dlgImport2INI.Type.INI, notImportKeys, True)
						Try
							res = dlgImporting.ShowDialog(parent)
							Return True
						Catch ex As ObjectDisposedException
							Exit Try
						Catch ex As InvalidOperationException
							Exit Try
						End Try
					Case qs.typ_TextFile
						dlgImporting = New dlgImport2INI(d.FileName, INI_, dlgImport2INI.Type.Text, notImportKeys, True)
						Try
							res = dlgImporting.ShowDialog(parent)
							Return True
						Catch ex As ObjectDisposedException
							Exit Try
						Catch ex As InvalidOperationException
							Exit Try
						End Try
					Case qs.typ_CsvFile
						dlgImporting = New dlgImport2INI(d.FileName, INI_, dlgImport2INI.Type.CSV, notImportKeys, True)
						Try
							res = dlgImporting.ShowDialog(parent)
							Return True
						Catch ex As ObjectDisposedException
							Exit Try
						Catch ex As InvalidOperationException
							Exit Try
						End Try
					Case Else
				End Select
			Else
				Return False
			End If
		Finally
			' This runs on every Return, so the file dialog and any import form are disposed.
			d.Dispose()
			If dlgImporting IsNot Nothing Then
				dlgImporting.Dispose()
			End If
		End Try
		Return False
	End Function
End Class
