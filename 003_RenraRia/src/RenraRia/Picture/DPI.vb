Namespace RenraRia.Picture
''' <summary>
''' Holds information about the dots per inch (DPI) of an image.
''' Should be set if you load an image but also during saving and read/write of metadata.
''' </summary>
Public Class DPI
   Implements ICloneable
   ''' <summary>The Unit used for X/YResolution.</summary>
   Public Unit As DPIUnit = DPIUnit.Unknown
   ''' <summary>Resolution as numerator/denominator only positive value.</summary>
   Public XResolution As Types.Bruch = Nothing, YResolution As Types.Bruch = Nothing
   ''' <summary>Constructor initializing X/YResolution with 1/1 as setting their values without a prior allocation is not possible.</summary>
   Sub New()
      XResolution = New Types.Bruch_UINT(1) : YResolution = New Types.Bruch_UINT(1) : Unit = DPIUnit.Unknown
   End Sub
   ''' <summary>Constructor for DPI. Sets the <c>XResolution</c>/<c>YResolution</c> to <c>DPI</c>/1 and <c>Unit</c> to <c>Unit</c>.</summary>
   Sub New(ByVal DPI As Integer, ByVal Unit As DPIUnit)
      XResolution = New Types.Bruch_UINT(DPI) : YResolution = New Types.Bruch_UINT(DPI) : Me.Unit = Unit
   End Sub
   ''' <summary>Calculates the DPI in different source units to DPICalc. Maximum of two decimals.</summary>
   Public Function CalcDPI() As Double
      Select Case Unit
         Case DPIUnit.DPI
            If XResolution IsNot Nothing Then
               Return XResolution.ToDouble
            ElseIf YResolution IsNot Nothing Then
               Return YResolution.ToDouble
            Else
               Return 1
            End If
         Case DPIUnit.DPCM
            If XResolution IsNot Nothing Then
               Return XResolution.ToDouble * 2.54
            ElseIf YResolution IsNot Nothing Then
               Return YResolution.ToDouble * 2.54
            Else
               Return 1
            End If
         Case DPIUnit.Unknown, DPIUnit.Unit
            If XResolution IsNot Nothing Then
               Return XResolution.ToDouble
            ElseIf YResolution IsNot Nothing Then
               Return YResolution.ToDouble
            Else
               Return 1
            End If
         Case Else : Return 1
      End Select
   End Function
   ''' <summary>Calculates the DPI in different source units to DPICalc. Maximum of two decimals.</summary>
   Public Function CalcDPIX() As Double
      Select Case Unit
         Case DPIUnit.DPI : If XResolution Is Nothing Then Return 1 Else Return XResolution.ToDouble
         Case DPIUnit.DPCM : If XResolution Is Nothing Then Return 1 Else Return Me.XResolution.ToDouble * 2.54
         Case DPIUnit.Unknown, DPIUnit.Unit : If XResolution Is Nothing Then Return 1 Else Return XResolution.ToDouble
         Case Else : Return 1
      End Select
   End Function
   ''' <summary>Calculates the DPI in different source units to DPICalc. Maximum of two decimals.</summary>
   Public Function CalcDPIY() As Double
      Select Case Unit
         Case DPIUnit.DPI : If YResolution Is Nothing Then Return 1 Else Return YResolution.ToDouble
         Case DPIUnit.DPCM : If YResolution Is Nothing Then Return 1 Else Return Me.YResolution.ToDouble * 2.54
         Case DPIUnit.Unknown, DPIUnit.Unit : If YResolution Is Nothing Then Return 1 Else Return YResolution.ToDouble
         Case Else : Return 1
      End Select
   End Function
   ''' <summary>Calculates the DPI in different source units to DPICalc.</summary>
   Public Function CalcDPI(ByVal DPICalc As Integer) As Double
      Select Case Unit
         Case DPIUnit.DPI
            If XResolution IsNot Nothing Then
               Return XResolution.ToDouble(DPICalc)
            ElseIf YResolution IsNot Nothing Then
               Return YResolution.ToDouble(DPICalc)
            Else
               Return 0
            End If
         Case DPIUnit.DPCM
            If XResolution IsNot Nothing Then
               Return Math.Round(XResolution.ToDouble * 2.54, DPICalc)
            ElseIf YResolution IsNot Nothing Then
               Return Math.Round(YResolution.ToDouble * 2.54, DPICalc)
            Else
               Return 0
            End If
         Case DPIUnit.Unknown, DPIUnit.Unit
            If XResolution IsNot Nothing Then
               Return XResolution.ToDouble(DPICalc)
            ElseIf YResolution IsNot Nothing Then
               Return YResolution.ToDouble(DPICalc)
            Else
               Return 0
            End If
         Case Else : Return 0
      End Select
   End Function
   ''' <summary>Converts the DPI in different source units to the desired unit.</summary>
   Public Sub ConvertTo(ByVal Unit As DPIUnit)
      Select Case Unit
         Case DPIUnit.DPI
            Select Case Me.Unit
               Case DPIUnit.DPCM
                  If XResolution IsNot Nothing Then XResolution = XResolution * New Types.Bruch_UINT(254, 100)
                  If YResolution IsNot Nothing Then YResolution = YResolution * New Types.Bruch_UINT(254, 100)
                  Me.Unit = Unit
               Case DPIUnit.Unknown, DPIUnit.Unit : Me.Unit = Unit
               Case DPIUnit.DPI
            End Select
         Case DPIUnit.DPCM
            Select Case Me.Unit
               Case DPIUnit.DPI
                  If XResolution IsNot Nothing Then XResolution = XResolution / New Types.Bruch_UINT(254, 100)
                  If YResolution IsNot Nothing Then YResolution = YResolution / New Types.Bruch_UINT(254, 100)
                  Me.Unit = Unit
               Case DPIUnit.Unknown, DPIUnit.Unit : Me.Unit = Unit
               Case DPIUnit.DPCM
            End Select
         Case DPIUnit.Unknown, DPIUnit.Unit : Me.Unit = Unit
      End Select
   End Sub
   ''' <summary>Clones this object.</summary>
   Private Function CloneObject() As Object Implements ICloneable.Clone
      Dim lDPI As New DPI
      With lDPI
         .Unit = Unit : .XResolution = XResolution : .YResolution = YResolution
      End With
      Return lDPI
   End Function
   ''' <summary>Clones this object.</summary>
   Public Overloads Function Clone() As DPI
      Dim lDPI As New DPI
      With lDPI
         .Unit = Unit : .XResolution = XResolution : .YResolution = YResolution
      End With
      Return lDPI
   End Function
   ''' <summary>Clones this object and converts to a unit.</summary>
   Public Overloads Function Clone(ByVal Unit As DPIUnit) As DPI
      Dim lDPI As New DPI
      With lDPI
         .Unit = Me.Unit : .XResolution = Me.XResolution : .YResolution = Me.YResolution : .ConvertTo(Unit) : Return lDPI
      End With
   End Function
End Class
''' <summary>The unit of a resolution.</summary>
Public Enum DPIUnit
   ''' <summary>Unit not known.</summary>
   Unknown = 0
   ''' <summary>Dots/Inch</summary>
   DPI = 1
   ''' <summary>Dots/Centimeter</summary>
   DPCM = 2
   ''' <summary>Unit not specified. Should be converted to DPI.</summary>
   Unit = 3
	' Dots per metre (PNG)
	DPM = 4 ' dots per metre
End Enum
End Namespace
