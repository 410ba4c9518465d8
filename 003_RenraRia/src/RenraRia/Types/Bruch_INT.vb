Imports Microsoft.VisualBasic.CompilerServices

Namespace RenraRia.Types
<System.Diagnostics.DebuggerDisplay("Bruch_INT: {ToString}")> Public Class Bruch_INT
    Inherits Bruch
    Private mv_Numerator As Integer = 0
    Private mv_Denominator As Integer = 1
    '*******************************************************************************************************************************
    '* Constructor
    '*******************************************************************************************************************************
    ''' <summary>
    ''' new Bruch_INT Type with value 0/1
    ''' </summary>
    ''' <remarks>by default 0/1</remarks>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' new Bruch_INT Type with value wholeNumber/1
    ''' </summary>
    ''' <param name="wholeNumber"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal wholeNumber As Integer)
        MyBase.New()
        mv_Numerator = wholeNumber
        mv_Denominator = 1
    End Sub
    ''' <summary>
    ''' new Bruch_INT Type with user-defined values
    ''' </summary>
    ''' <param name="inNumerator"></param>
    ''' <param name="inDenominator"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal inNumerator As Integer, ByVal inDenominator As Integer)
        MyBase.New()
        mv_Numerator = inNumerator
        mv_Denominator = inDenominator
    End Sub
    ''' <summary>
    ''' new Bruch_INT Type with user-defined values
    ''' </summary>
    ''' <param name="inNumerator"></param>
    ''' <param name="inDenominator"></param>
    ''' <param name="Reduce"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal inNumerator As Integer, ByVal inDenominator As Integer, ByVal Reduce As Boolean)
        MyBase.New()
        If Reduce Then
            SetReduced(inNumerator, inDenominator)
        Else
            mv_Numerator = inNumerator
            mv_Denominator = inDenominator
        End If
    End Sub
    ''' <summary>
    ''' new Bruch_INT Type (e.g.: 4 2/3=(4*3+2)/3=14/3)
    ''' </summary>
    ''' <param name="wholeNumber"></param>
    ''' <param name="inDenominator"></param>
    ''' <param name="inNumerator"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal wholeNumber As Integer, ByVal inDenominator As Integer, ByVal inNumerator As Integer)
        MyBase.New()
        SetReduced(inDenominator, inNumerator)
        mv_Numerator = wholeNumber * mv_Denominator + mv_Numerator
    End Sub
    ''' <summary>
    ''' new Bruch_INT from Double-value
    ''' </summary>
    ''' <param name="inDouble"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal inDouble As Double)
        MyBase.New()
        inDouble = Math.Round(inDouble, 8)
        If (Math.Abs(inDouble) > Integer.MaxValue) Then Return
        'exception hidden
        Dim No As Double
        Dim ganz As Integer, sDoubleLaenge As Integer = Len(inDouble.ToString)
        ganz = Fix(CDbl(inDouble))
        No = inDouble - ganz
        Select Case No
            Case Is = 0
                mv_Numerator = 0
                mv_Denominator = 1
            Case Else
                'falls inDouble einstellig (max. 9) ist
                sDoubleLaenge = sDoubleLaenge - ganz.ToString.Length - 1
                Dim rest As String = RepeatingPattern(Mid(No.ToString, 3, 8), IIf(sDoubleLaenge < 5, 5, sDoubleLaenge))
                If rest.Length > 0 Then
                    'falls inDouble 1,00030000 eingeführt wurde
                    Dim VZ As Integer = Math.Sign(No)
                    mv_Denominator = CInt(Math.Pow(10, rest.Length)) - 1
                    mv_Numerator = VZ * CInt(rest)
                Else
                    'falls inDouble 1,000000056 eingeführt wurde
                    No = Math.Round(No, sDoubleLaenge)
                    mv_Denominator = Math.Pow(10, No.ToString.Length - 2)
                    mv_Numerator = No * mv_Denominator
                End If
        End Select
        SetReduced(mv_Numerator, mv_Denominator)
        Try
            mv_Numerator += mv_Denominator * ganz
        Catch ex As OverflowException
            'typically in If-Case: 23/1000000*2.147483647E+29
            Dim coor As Integer = 10
            Dim g As Integer
            Do
                'add´*10 until -g>int.MIN the user-parameters could get relative small
                Try
                    g = mv_Denominator \ coor
                    If g = 0 Then
                        mv_Numerator = ganz
                        mv_Denominator = 1
                        Return
                    End If
                    Dim x As Integer = mv_Numerator \ coor + g * ganz
                    mv_Numerator = x
                    mv_Denominator = g
                    Return
                Catch ex2 As OverflowException
                    coor *= 10
                End Try
            Loop
        End Try
    End Sub
    ''' <summary>
    ''' Reduce or validate using reciprical
    ''' </summary>
    ''' <param name="inNumerator"></param>
    ''' <param name="inDenominator"></param>
    ''' <remarks></remarks>
    Private Sub SetReduced(ByVal inNumerator As Integer, ByVal inDenominator As Integer)
        Select Case inDenominator
            Case Is < 0 'invert if neccesary
                mv_Numerator = -inNumerator
                mv_Denominator = -inDenominator
            Case Else ' no change
                mv_Numerator = inNumerator
                mv_Denominator = inDenominator
        End Select
        Dim ggT As Integer = GCF(mv_Numerator, mv_Denominator)
        Select Case ggT
            Case Is <= 1
                'no fraction reducing
            Case Else
                mv_Numerator = (mv_Numerator \ ggT)
                mv_Denominator = (mv_Denominator \ ggT)
        End Select
    End Sub
    '*******************************************************************************************************************************
    '* Functions (Public)
    '*******************************************************************************************************************************
    ''' <summary>
    ''' Größter gemeinsamer Teiler
    ''' </summary>
    ''' <param name="arg"></param>
    ''' <param name="und"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GCF(ByVal arg As Integer, ByVal und As Integer) As Integer
        arg = Math.Abs(arg)
        und = Math.Abs(und)
        While (und <> 0)
            Dim R As Integer = (arg Mod und)
            arg = und
            und = R
        End While
        Return arg
    End Function
#Region "str/double"
    ''' <summary>
    ''' Only positive fraction in Decimal-format
    ''' </summary>
    ''' <param name="rst">bool: REDUCE-TRUE</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function ToString(ByVal rst As Boolean) As String
        Select Case rst
            'no reducing
            Case False : Return mv_Numerator.ToString & "." & mv_Denominator.ToString
            'reduce before parsing
            Case True
                Dim GCF As Integer = Bruch_INT.GCF(mv_Numerator, mv_Denominator)
                Return (mv_Numerator \ GCF).ToString & "." & (mv_Denominator \ GCF).ToString
        End Select
    End Function
    ''' <summary>
    ''' Outputs this fraction as quotient in Decimal-format
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return mv_Numerator.ToString & "." & mv_Denominator.ToString
    End Function
    ''' <summary>
    ''' Outputs this fraction 
    ''' as Decimal
    ''' </summary>
    Public Overrides Function ToDouble() As Double
        Select Case mv_Denominator
            Case 0
                Select Case Math.Sign(mv_Numerator)
                    Case Is <> -1
                        Return Double.NaN
                    Case Else
                        Return Double.NegativeInfinity
                End Select
            Case Else
                Return CDbl(mv_Numerator) / CDbl(mv_Denominator)
        End Select
    End Function
    ''' <summary>
    ''' Outputs this fraction as quotient in Decimal-format with n (=roundTo) Decimal-places
    ''' </summary>
    Public Overrides Function ToDouble(ByVal roundTo As Integer) As Double
        Select Case mv_Denominator
            Case 0
                Select Case Math.Sign(mv_Numerator)
                    Case Is <> -1
                        Return Double.NaN
                    Case Else
                        Return Double.NegativeInfinity
                End Select
            Case Else
                Return Math.Round(CDbl(mv_Numerator) / CDbl(mv_Denominator), roundTo)
        End Select
    End Function
    ''' <summary>
    ''' Outputs this fraction as string made of quotient and fraction-part
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function ToStringEx(Optional ByVal rd As Boolean = False) As String
        Dim Ausgabe As String = ""
        Select Case mv_Denominator
            Case 0
                Return CStr(mv_Numerator) & "." & CStr(mv_Denominator)
            Case Else
                Dim ZR, N, GW As Integer
                Select Case rd
                    Case True
                        GW = GCF(mv_Numerator, mv_Denominator)
                    Case False
                        GW = 1
                End Select
                ZR = mv_Numerator \ GW
                N = mv_Denominator \ GW
                'MySplit
                Dim v As Double = ZR / N
                Dim G As Integer = CInt(Fix(Math.Abs(v)))
                If G > 0 Then
                    Ausgabe = CStr(G)
                End If
                If mv_Denominator <> 1 Then
                    Ausgabe &= "!" & ZR - (G * N)
                    Ausgabe &= "." & CStr(N)
                End If
                If Len(Ausgabe) > 0 Then
                    Return LTrim(Ausgabe)
                End If
                'ENDE MySplit
        End Select
        Return "1"
    End Function
#End Region
#Region "Class: common"
    Public Property Numerator() As Integer
        Get
            Return mv_Numerator
        End Get
        Set(ByVal value As Integer)
            mv_Numerator = value
        End Set
    End Property
    Public Property Denominator() As Integer
        Get
            Return mv_Denominator
        End Get
        Set(ByVal value As Integer)
            mv_Denominator = value
        End Set
    End Property
    Public Overrides Function Clone() As Object
        Return New Bruch_INT(mv_Numerator, mv_Denominator)
    End Function
    Public Overrides Sub FractionReduce()
        Dim GW As Integer = GCF(mv_Numerator, mv_Denominator)
        mv_Numerator \= GW
        mv_Denominator \= GW
    End Sub
    Public Overrides Function ReducedFraction() As Bruch
        Select Case mv_Denominator
            Case 0
                Return New Bruch_INT(mv_Numerator, mv_Denominator)
            Case Else
                Dim GW As Integer = GCF(mv_Numerator, mv_Denominator)
                Return New Bruch_INT(mv_Numerator \ GW, mv_Denominator \ GW)
        End Select
    End Function
    ''' <summary>
    ''' Returns 1 if Fraction (if fraction reduced as result) is positive
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Sign() As Integer
        Get
            Return Math.Sign(mv_Numerator) * Math.Sign(mv_Denominator)
        End Get
    End Property
    Public Overrides Function IsInteger() As Boolean
        Select Case mv_Denominator
            Case 0
                Return False
            Case Else
                Return (mv_Numerator Mod mv_Denominator = 0)
        End Select
    End Function
    Public Overrides Function toInteger() As Long
        Select Case mv_Denominator
            Case 0
                Throw New InvalidCastException("", 1)
        End Select
        Select Case mv_Numerator Mod mv_Denominator
            Case Is <> 0
                Throw New InvalidCastException("", 2)
        End Select
        Return mv_Numerator \ mv_Denominator
    End Function
    ''' <summary>
    ''' Allows cast from Double to Bruch_INT
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal arg As Double) As Bruch_INT
        Return New Bruch_INT(arg)
    End Operator
    ''' <summary>
    ''' Allows cast from Bruch_UINT to Bruch_INT
    ''' may throw InvalidCastException
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal arg As Bruch_UINT) As Bruch_INT
        Try
            Return New Bruch_INT(CInt(arg.Numerator), CInt(arg.Denominator))
        Catch ex As Exception
            Throw New InvalidCastException("", ex)
        End Try
    End Operator
    ''' <summary>
    ''' Implicit conversion operator: allows cast from automatically from Bruch-type to string
    ''' </summary>
    ''' <param name="arg">The Bruch_INT value to parse to string</param>
    ''' <remarks>This operator is used automatically, for example via .NET-framework-Methode.</remarks>
    Public Overloads Shared Widening Operator CType(ByVal arg As Bruch_INT) As String
        Return arg.ToString
    End Operator
    ''' <summary>
    ''' Implicit conversion operator: allows cast from automatically from Bruch-type to Double
    ''' </summary>
    ''' <param name="arg">The Bruch_INT value to parse to Double</param>
    ''' <remarks>This operator is used automatically, for example via .NET-framework-Methode.</remarks>
    Public Overloads Shared Widening Operator CType(ByVal arg As Bruch_INT) As Double
        Return arg.ToDouble
    End Operator
    Public Overrides Function IsInvalid() As Boolean
        Select Case mv_Denominator
            Case 0 : Return True
            Case Else : Return False
        End Select
    End Function
    Public Overrides Function IsDenominatorMax() As Boolean
        Return mv_Denominator.Equals(Integer.MaxValue)
    End Function
    Public Overrides Function IsNumeratorMax() As Boolean
        Return mv_Numerator.Equals(Integer.MaxValue)
    End Function
#End Region
End Class
End Namespace
