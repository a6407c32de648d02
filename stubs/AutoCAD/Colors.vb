' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Colors): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Colors

    ''' <summary>
    ''' AutoCAD's ColorMethod also has further members such as ByPen, Foreground and None, which
    ''' this stub lacks, so only these four methods can occur here.
    ''' </summary>
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
    End Enum

    ' An AutoCAD colour: ByLayer (index 256), ByBlock (index 0), an ACI index 1-255 or a true RGB colour.
    Public Class Color
        Private ReadOnly mMethod As ColorMethod
        Private ReadOnly mIndex As Short
        Private ReadOnly mR, mG, mB As Byte

        Private Sub New(ByVal method As ColorMethod, ByVal index As Short, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte)
            mMethod = method : mIndex = index : mR = r : mG = g : mB = b
        End Sub

        ' ByLayer/ByBlock ignore the index (256/0); ByAci takes 1-255 (0 and 256 give ByBlock/ByLayer as in AutoCAD).
        Public Shared Function FromColorIndex(ByVal method As ColorMethod, ByVal index As Short) As Color
            Select Case method
                Case ColorMethod.ByLayer
                    Return New Color(ColorMethod.ByLayer, 256, 0, 0, 0)
                Case ColorMethod.ByBlock
                    Return New Color(ColorMethod.ByBlock, 0, 0, 0, 0)
                Case ColorMethod.ByAci
                    If index = 256 Then Return FromColorIndex(ColorMethod.ByLayer, 256)
                    If index = 0 Then Return FromColorIndex(ColorMethod.ByBlock, 0)
                    If index < 0 OrElse index > 256 Then Throw New ArgumentOutOfRangeException(NameOf(index))
                    Dim c As System.Drawing.Color = AciToRgb(index)
                    Return New Color(ColorMethod.ByAci, index, c.R, c.G, c.B)
                Case Else
                    Throw New ArgumentException("Color method " & method.ToString() & " does not take a colour index.")
            End Select
        End Function

        Public Shared Function FromRgb(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As Color
            Return New Color(ColorMethod.ByColor, 0, red, green, blue)
        End Function

        Public Shared Function FromColor(ByVal value As System.Drawing.Color) As Color
            Return FromRgb(value.R, value.G, value.B)
        End Function

        Public ReadOnly Property ColorMethod As ColorMethod
            Get
                Return mMethod
            End Get
        End Property

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return mMethod = ColorMethod.ByLayer
            End Get
        End Property

        Public ReadOnly Property IsByBlock As Boolean
            Get
                Return mMethod = ColorMethod.ByBlock
            End Get
        End Property

        Public ReadOnly Property IsByAci As Boolean
            Get
                Return mMethod = ColorMethod.ByAci
            End Get
        End Property

        ' ACI index; for a true colour the nearest ACI index 1-255.
        Public ReadOnly Property ColorIndex As Short
            Get
                If mMethod <> ColorMethod.ByColor Then Return mIndex
                Dim best As Short = 7, bestD As Integer = Integer.MaxValue
                For i As Short = 1 To 255
                    Dim c As System.Drawing.Color = AciToRgb(i)
                    Dim d As Integer = (CInt(c.R) - mR) ^ 2 + (CInt(c.G) - mG) ^ 2 + (CInt(c.B) - mB) ^ 2
                    If d < bestD Then best = i : bestD = d
                Next
                Return best
            End Get
        End Property

        ' RGB value (ByLayer/ByBlock give the RGB of index 7, white, as AutoCAD does for display).
        Public ReadOnly Property ColorValue As System.Drawing.Color
            Get
                If mMethod = ColorMethod.ByLayer OrElse mMethod = ColorMethod.ByBlock Then Return AciToRgb(7)
                Return System.Drawing.Color.FromArgb(mR, mG, mB)
            End Get
        End Property

        Public Shared Operator =(ByVal a As Color, ByVal b As Color) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.mMethod = b.mMethod AndAlso a.mIndex = b.mIndex AndAlso a.mR = b.mR AndAlso a.mG = b.mG AndAlso a.mB = b.mB
        End Operator

        Public Shared Operator <>(ByVal a As Color, ByVal b As Color) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is Color AndAlso Me = DirectCast(obj, Color)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (CInt(mMethod) << 24) Xor (CInt(mIndex) << 16) Xor (CInt(mR) << 8) Xor mG Xor (CInt(mB) << 4)
        End Function

        Public Overrides Function ToString() As String
            Select Case mMethod
                Case ColorMethod.ByLayer : Return "BYLAYER"
                Case ColorMethod.ByBlock : Return "BYBLOCK"
                Case ColorMethod.ByAci : Return mIndex.ToString()
                Case Else : Return mR & "," & mG & "," & mB
            End Select
        End Function

        ' ACI → RGB: the standard colours 1-9 from a table; 10-249 from the AutoCAD hue wheel (24 hues of
        ' 15°, 5 shades, each as a full and a half-saturated tint); 250-255 grey steps.
        Private Shared ReadOnly Aci1To9 As Integer(,) = {{255, 0, 0}, {255, 255, 0}, {0, 255, 0}, {0, 255, 255},
            {0, 0, 255}, {255, 0, 255}, {255, 255, 255}, {128, 128, 128}, {192, 192, 192}}

        Friend Shared Function AciToRgb(ByVal index As Short) As System.Drawing.Color
            If index >= 1 AndAlso index <= 9 Then Return System.Drawing.Color.FromArgb(Aci1To9(index - 1, 0), Aci1To9(index - 1, 1), Aci1To9(index - 1, 2))
            If index >= 250 AndAlso index <= 255 Then
                Dim g As Integer = CInt(Math.Round(51 + (index - 250) * (255 - 51) / 5.0))
                Return System.Drawing.Color.FromArgb(g, g, g)
            End If
            If index < 10 OrElse index > 249 Then Return System.Drawing.Color.Black
            Dim hue As Double = ((index - 10) \ 10) * 15.0
            Dim k As Integer = (index - 10) Mod 10
            Dim value As Double = {1.0, 0.65, 0.5, 0.3, 0.15}(k \ 2)
            Dim sat As Double = If(k Mod 2 = 0, 1.0, 0.5)
            ' HSV → RGB
            Dim h As Double = hue / 60.0, i As Integer = CInt(Math.Floor(h)) Mod 6, f As Double = h - Math.Floor(h)
            Dim p As Double = value * (1 - sat), q As Double = value * (1 - sat * f), t As Double = value * (1 - sat * (1 - f))
            Dim r, gg, b As Double
            Select Case i
                Case 0 : r = value : gg = t : b = p
                Case 1 : r = q : gg = value : b = p
                Case 2 : r = p : gg = value : b = t
                Case 3 : r = p : gg = q : b = value
                Case 4 : r = t : gg = p : b = value
                Case Else : r = value : gg = p : b = q
            End Select
            Return System.Drawing.Color.FromArgb(CInt(r * 255), CInt(gg * 255), CInt(b * 255))
        End Function
    End Class

End Namespace
