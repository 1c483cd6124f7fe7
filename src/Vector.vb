''' <summary>
''' Helper class to manage 2D vectors in the game
''' </summary>
Public Structure Vector

   #Region " Fields "

   ''' <summary>
   ''' Single-precision components, held as mutable public fields.
   ''' </summary>
   Public X As Single
   Public Y As Single

   #End Region

   Public Shared Function FromPoint(p As Point) As Vector
      Return FromPoint(p.X, p.Y)
   End Function

   Public Shared Function FromPoint(x As Integer, y As Integer) As Vector
      Return New Vector(x, y)
   End Function

   #Region " Constructors "

   Public Sub New(x As Single, y As Single)
      Me.X = x
      Me.Y = y
   End Sub

   #End Region

   #Region " Property Methods "

   Public ReadOnly Property Magnitude() As Single
      Get
         ' For example, (3,4) gives 5.
         Return CSng(Math.Sqrt(X * X + Y * Y))
      End Get
   End Property

   #End Region

   #Region " Methods "

   ''' <summary>
   ''' Normalizes this vector to a length of one (1).
   ''' </summary>
   Public Sub Normalize()
      ' Works in place on this copy of the structure. A zero vector gives 0/0, so both components
      ' become NaN.
      Dim m As Single = Magnitude
      X /= m
      Y /= m
   End Sub

   ''' <summary>
   ''' Returns a normalized version of the vector.
   ''' </summary>
   ''' <returns>The normalized vector.</returns>
   Public Function GetNormalized() As Vector
      Dim m As Single = Magnitude
      ' Leaves this vector unchanged. A zero vector gives NaN here too.
      Return New Vector(X / m, Y / m)
   End Function

   ''' <summary>
   ''' Calculates the dot product of this and another vector.
   ''' </summary>
   ''' <param name="other">The vector to calculate the dot product with.</param>
   ''' <returns>The dot product.</returns>
   Public Function DotProduct(other As Vector) As Single
      ' For example, (1,0)·(0,1) = 0, which marks perpendicular vectors.
      Return X * other.X + Y * other.Y
   End Function

   Public Function DistanceTo(other As Vector) As Single
      ' Works in Double through Math.Pow and narrows the result back to Single.
      Return CSng(Math.Sqrt(Math.Pow(other.X - X, 2) + Math.Pow(other.Y - Y, 2)))
   End Function

   #End Region

   #Region " Operators "

   Public Shared Widening Operator CType(p As Vector) As Point
      ' Fix truncates toward zero, so (2.7,-2.7) becomes (2,-2). Declared Widening, so this lossy
      ' conversion can happen implicitly.
      Return New Point(CInt(Fix(p.X)), CInt(Fix(p.Y)))
   End Operator

   Public Shared Widening Operator CType(p As Vector) As PointF
      Return New PointF(p.X, p.Y)
   End Operator

   Public Shared Operator +(a As Vector, b As Vector) As Vector
      Return New Vector(a.X + b.X, a.Y + b.Y)
   End Operator

   Public Shared Operator -(a As Vector) As Vector
      Return New Vector(-a.X, -a.Y)
   End Operator

   Public Shared Operator -(a As Vector, b As Vector) As Vector
      Return New Vector(a.X - b.X, a.Y - b.Y)
   End Operator

   Public Shared Operator *(a As Vector, b As Single) As Vector
      Return New Vector(a.X * b, a.Y * b)
   End Operator

   Public Shared Operator *(a As Vector, b As Integer) As Vector
      ' The integer factor is promoted to Single before multiplying.
      Return New Vector(a.X * b, a.Y * b)
   End Operator

   Public Shared Operator *(a As Vector, b As Double) As Vector
      ' The Double product is narrowed back to Single.
      Return New Vector(CSng(a.X * b), CSng(a.Y * b))
   End Operator

   #End Region

   #Region " Overrides "

   Public Overrides Function Equals(obj As Object) As Boolean
      Return TypeOf obj Is Vector AndAlso Me.Equals(CType(obj, Vector))
   End Function

   Public Overloads Function Equals(v As Vector) As Boolean
      ' Exact float comparison: tiny rounding differences compare unequal, and a NaN component
      ' never equals itself.
      Return (Me.X = v.X) AndAlso (Me.Y = v.Y)
   End Function

   Public Overrides Function GetHashCode() As Integer
      ' Xor is symmetric, so (a,b) and (b,a) share a hash. Equal vectors still hash alike.
      Return X.GetHashCode() Xor Y.GetHashCode()
   End Function

   Public Shared Operator =(a As Vector, b As Vector) As Boolean
      Return (a.X = b.X) AndAlso (a.Y = b.Y)
   End Operator

   Public Shared Operator <>(a As Vector, b As Vector) As Boolean
      ' The exact negation of =.
      Return (a.X <> b.X) OrElse (a.Y <> b.Y)
   End Operator

   Public Overrides Function ToString() As String
      ' Single-to-string conversion follows the current culture's number format.
      Return X & ", " & Y
   End Function

   Public Overloads Function ToString(rounded As Boolean) As String
      If rounded Then
         ' Math.Round rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
         Return CInt(Math.Round(X)) & ", " & CInt(Math.Round(Y))
      End If
      Return ToString()
   End Function

   #End Region

End Structure
