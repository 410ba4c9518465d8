' Thumbnail difficulty levels and redraw states; Redraw is stored as Byte.
Imports RenraRia.ZIP.Compression

Namespace Thumbnail


  Public Enum ThumbnailDifficulty
    Empty
    Easy
    Normal
    Extrem
  End Enum

  Public Enum Redraw As Byte
    ToDraw
    NoDraw
    IsDrawed
    Stored
  End Enum


End Namespace
