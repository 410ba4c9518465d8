' Maps a numeric tag to the IFD position it belongs under, as one shared lookup on IFDTag. Control
' passes through a single Select Case: the first Case list that contains the tag decides the
' result (Unknown, IOPIFD, Page, Page0 or ExifIFD). Any tag that is not listed falls through to
' Unknown. No state is kept, so the function can be called in any order.
Namespace RenraRia.Picture
    Partial Public Class IFDTag
        Implements ICloneable

        ''' <summary>
        ''' The tag's numeric value is compared with the hex literals, so any value outside every
        ''' list yields Unknown.
        ''' </summary>
        Public Shared Function ParentIFD(TagNr As ExifTag) As IFDPos
            Select Case TagNr
                ' Zero is handled explicitly, but it gives the same Unknown as Case Else.
                Case &H0
                    Return IFDPos.Unknown
                Case &H1, &H2
                    Return IFDPos.IOPIFD
                ' Only the exact listed values match, never the values between them; for example,
                ' &H104 is not listed anywhere and ends in Case Else as Unknown.
                Case &HFE, &HFF, &H100, &H101, &H102, &H103, &H106, &H107, &H108, &H109, &H10A, &H10D, &H10E,
                     &H10F, &H110, &H111, &H112, &H115, &H116, &H117, &H118, &H119, &H11A, &H11B, &H11C, &H11D,
                     &H11E, &H11F, &H120, &H121, &H122, &H123, &H124, &H125, &H128, &H129, &H12D, &H131, &H132,
                     &H13B, &H13C, &H13D, &H13E, &H13F, &H140, &H141, &H142, &H143, &H144, &H145, &H14A, &H14C,
                     &H14D, &H14E, &H150, &H151, &H152, &H153, &H154, &H155, &H156, &H157, &H15A, &H15F,
                     &H200, &H201, &H202, &H203, &H205, &H206, &H207, &H208, &H209, &H211, &H212, &H213, &H214,
                     &H2BC, &H1000, &H1001, &H1002, &H4746, &H4749
                    Return IFDPos.Page
                ' Neighbouring numbers can map to different positions; for example, &H5041 gives
                ' Page while &H5042 gives Page0.
                Case &H501B, &H5023, &H502D, &H502E, &H5030
                    Return IFDPos.Page0
                Case &H5041
                    Return IFDPos.Page
                Case &H5042
                    Return IFDPos.Page0
                Case &H800D, &H8298
                    Return IFDPos.Page
                Case &H829A, &H829D
                    Return IFDPos.ExifIFD
                Case &H83BB, &H84E3, &H84E4, &H84E5, &H84E7, &H84E8, &H84EB, &H84EC, &H84EE, &H8568, &H8649, &H8769
                    Return IFDPos.Page0
                Case &H8773
                    Return IFDPos.Page
                Case &H8822, &H8824
                    Return IFDPos.ExifIFD
                Case &H8825
                    Return IFDPos.Page0
                Case &H8827, &H8828, &H882A, &H8830, &H8831, &H8832, &H8833, &H8834, &H8835,
                     &H9000, &H9003, &H9004, &H9010, &H9011, &H9012, &H9101, &H9102,
                     &H9201, &H9202, &H9203, &H9204, &H9205, &H9206, &H9207, &H9208, &H9209, &H920A
                    Return IFDPos.ExifIFD
                ' &H920B is also listed in a later Page0 branch; Select Case stops at the first
                ' match, so this branch decides it.
                Case &H920B
                    Return IFDPos.Page0
                ' &H9214 appears here and again in a later Page0 list; the first match wins, so
                ' ParentIFD(&H9214) returns ExifIFD.
                Case &H9212, &H9213, &H9214, &H927C, &H9286, &H9290, &H9291, &H9292,
                     &H9400, &H9401, &H9402, &H9403, &H9404, &H9405
                    Return IFDPos.ExifIFD
                Case &H9C9B, &H9C9C, &H9C9D, &H9C9E, &H9C9F
                    Return IFDPos.Page0
                ' &HA435 is listed twice in this branch; a repeat within one Case list does not
                ' change the result.
                Case &HA000, &HA001, &HA002, &HA003, &HA004, &HA005,
                     &HA20B, &HA20C, &HA20E, &HA20F, &HA210, &HA214, &HA215, &HA217,
                     &HA300, &HA301, &HA302,
                     &HA401, &HA402, &HA403, &HA404, &HA405, &HA406, &HA407, &HA408, &HA409, &HA40A, &HA40B, &HA40C,
                     &HA420, &HA430, &HA431, &HA432, &HA433, &HA434, &HA435, &HA435, &HA436, &HA437, &HA438,
                     &HA439, &HA43A, &HA43B, &HA43C, &HA500
                    Return IFDPos.ExifIFD
                Case &HC4A5
                    Return IFDPos.Page0
                Case &HEA1C
                    Return IFDPos.Unknown
                Case &HEA1D
                    Return IFDPos.ExifIFD
                ' From here on, the lists are not in numeric order, so finding a tag's result
                ' means checking every earlier branch, not only the one where its number would
                ' sort.
                Case &H828E, &H828D, &H9215, &H920B, &H9210, &H920E, &H920F, &H9217, &H9216, &H828F
                    Return IFDPos.Page0
                Case &H882B, &H9211
                    Return IFDPos.ExifIFD
                ' These tags return Unknown explicitly, the same value Case Else gives, so
                ' removing them would not change the result.
                Case &H920D, &H8829
                    Return IFDPos.Unknown
                Case &H920C, &H9214, &HC612, &HC613, &HC614, &HC615
                    Return IFDPos.Page0
                ' In this range the result switches between Page0 and Unknown in short runs; for
                ' example, &HC620 gives Unknown and &HC621 gives Page0.
                Case &HC616, &HC617, &HC618, &HC619, &HC61A, &HC61B, &HC61C, &HC61D, &HC61E, &HC61F, &HC620
                    Return IFDPos.Unknown
                Case &HC621, &HC622, &HC623, &HC624, &HC625, &HC626, &HC627, &HC628, &HC629, &HC62A, &HC62B, &HC62C
                    Return IFDPos.Page0
                Case &HC62D
                    Return IFDPos.Unknown
                Case &HC62E, &HC62F, &HC630
                    Return IFDPos.Page0
                Case &HC631, &HC632
                    Return IFDPos.Unknown
                Case &HC633
                    Return IFDPos.Page0
                Case &HC634
                    Return IFDPos.Unknown
                Case &HC635, &HC65A, &HC65B
                    Return IFDPos.Page0
                Case &HC65C
                    Return IFDPos.Unknown
                Case &HC65D, &HC68B, &HC68C
                    Return IFDPos.Page0
                Case &HC68D, &HC68E
                    Return IFDPos.Unknown
                Case &HC68F, &HC690, &HC691, &HC692, &HC6BF, &HC6F3, &HC6F4, &HC6F5, &HC6F6
                    Return IFDPos.Page0
                Case &HC6F7
                    Return IFDPos.Unknown
                Case &HC6F8, &HC6F9, &HC6FA, &HC6FB, &HC6FC, &HC6FD, &HC6FE,
                     &HC714, &HC715, &HC716, &HC717, &HC718, &HC719, &HC71A, &HC71B, &HC71C, &HC71D, &HC71E, &HC71F,
                     &HC725, &HC726
                    Return IFDPos.Page0
                Case &HC740, &HC741, &HC74E, &HC761
                    Return IFDPos.Unknown
                ' Any tag not matched above is Unknown, and callers cannot tell it apart from tags
                ' mapped to Unknown explicitly.
                Case Else
                    Return IFDPos.Unknown
            End Select
        End Function

    End Class

End Namespace
