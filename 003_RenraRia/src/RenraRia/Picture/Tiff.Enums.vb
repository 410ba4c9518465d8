Namespace RenraRia.Picture
	Partial Public Class Tiff
		''' <summary>
		''' TIFF identifier (42) in the header after the byte order.
		''' </summary>
		Public Const ID_TIFF As UShort = 42

		''' <summary>
		''' Compression used when a Tiff is made from a bitmap; the order is the one of the save dialog's list.
		''' </summary>
		Public Enum Compression
			UnCompressed = 0
			LZW = 1
			JPEG_444 = 2
			JPEG_420 = 3
			RLE = 4
		End Enum

		''' <summary>
		''' Kind of TIFF container, found from its name and its tags (see TiffType).
		''' </summary>
		Public Enum Type
			Unknown = 0
			Baseline = 1
			Exif_Tiff = 2
			EP_Tiff = 3
			Raw = 4
			JPEG = 5
			DocumentScan = 6
		End Enum
	End Class
End Namespace
