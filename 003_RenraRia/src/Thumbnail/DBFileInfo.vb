Imports System.IO

Imports RenraRia.Dialog.Common
Imports RenraRia.Dialog.Resources
Imports System.Drawing.Imaging


Namespace Thumbnail

#Region "Common Classes and Functions"
  ''' <summary>
  ''' FileInfo-Database for Commong Classes for Thumbnail-DB
  ''' </summary>
  Public Structure DBFileInfo
    ''' <summary>
    ''' Name of File
    ''' </summary>
    ''' <remarks></remarks>
    Public FileName As String
    ''' <summary>
    ''' Reference to the Folder-Itmes
    ''' </summary>
    ''' <remarks></remarks>
    Public Folder As String
    ''' <summary>
    ''' Reference to the File-Configuration of the Item
    ''' </summary>
    ''' <remarks></remarks>
    Public VolumeName As String
    ''' <summary>
    ''' last Write of Item
    ''' </summary>
    ''' <remarks></remarks>
    Public LastWriteTime As DateTime
    ''' <summary>
    ''' Offset to the Picture-Data in the Thumbnail-DB
    ''' </summary>
    ''' <remarks></remarks>
    Public ImageAdressOffset As Int64
    ''' <summary>
    ''' Length of the Thumbnail-Data (Length of Image)
    ''' </summary>
    ''' <remarks></remarks>
    Public ImageDataLength As Int64
    Public Deleted As Boolean
  End Structure
#End Region


End Namespace
