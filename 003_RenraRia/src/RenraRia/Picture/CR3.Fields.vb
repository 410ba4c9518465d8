Namespace RenraRia.Picture
    Partial Public Class CR3
        ''' <summary>The Exif data (the first TIFF box) once read.</summary>
        Protected _Tiff As Tiff = Nothing

        Partial Public Class CR3BoxTIFF
            ''' <summary>The TIFF structure the box holds.</summary>
            Protected _Tiff As Tiff = Nothing
        End Class
    End Class
End Namespace
