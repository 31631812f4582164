Namespace SPCore
	''' <summary>
	''' Simple class that represents a vector in 2D space and a number of related calculations.
	''' </summary>
	Public Class Vector


		''' <summary>
		''' Indication which corner or horizontal/vertical center of an edge of a rectangle should be considered during a vector calculation.
		''' </summary>
		Public Enum RectangleReference
			Center
			Left
			Right
			Top
			Bottom
			TopLeft
			TopRight
			BottomLeft
			BottomRight
		End Enum

		''' <summary>
		''' The components are read-only, so a Vector never changes after construction.
		''' </summary>
		Private ReadOnly m_x As Double

		Public Overloads ReadOnly Property x() As Double
			Get
				Return m_x
			End Get
		End Property

		Private ReadOnly m_y As Double

		Public Overloads ReadOnly Property y() As Double
			Get
				Return m_y
			End Get
		End Property


		''' <summary>
		''' Computed once, which holds because x and y cannot change. For (3,4) it is 25, so Length
		''' is 5.
		''' </summary>
		Private ReadOnly m_LenSq As Double

		Public Sub New(ByVal v As Vector)
			Me.New(v.x, v.y)
		End Sub

		Public Sub New(ByVal x As Double, ByVal y As Double)
			Me.m_x = x
			Me.m_y = y
			m_LenSq = x * x + y * y
		End Sub

		Public ReadOnly Property LengthSq() As Double
			Get
				Return Me.m_LenSq
			End Get
		End Property

		Public ReadOnly Property Length() As Double
			Get
				Return System.Math.Sqrt(m_LenSq)
			End Get
		End Property

		''' <summary>
		''' Yields a unit vector, for example (3,4) becomes (0.6,0.8). A zero vector divides 0 by 0
		''' and gives NaN components.
		''' </summary>
		Public ReadOnly Property Normalize() As Vector
			Get
				Return Me / Length
			End Get
		End Property

		''' <summary>
		''' Creates a vector that points from the fromPoint (=0) to toPoint.
		''' </summary>
		''' <param name="fromPoint">The point that forms the beginning of the new vector.</param>
		''' <param name="toPoint">The point that forms the end of the new vector.</param>
		''' <returns>The resulting vector.</returns>
		Public Shared Function calculateVector(ByVal fromPoint As Point, ByVal toPoint As Point) As Vector
			' The result is toPoint minus fromPoint. From (10,20) to (13,16) it is (3|-4).
			Return New Vector(toPoint.X - fromPoint.X, toPoint.Y - fromPoint.Y)
		End Function

		''' <summary>
		''' Creates a vector that points from a given corner in the fromRect to a given corner in the toRect.
		''' </summary>
		''' <param name="fromRect">The rectangle that provides the starting point for the calculation.</param>
		''' <param name="toRect">The rectangle that provides the end point for the calculation</param>
		''' <param name="fromReference">Which reference point (e.g. center, right, top-left, etc) in the fromRect shall be considered as the beginning of the vector?</param>
		''' <param name="toReference">Which reference point (e.g. center, right, bottom-right, etc) in the toRect shall be considered as the end of the vector?</param>
		''' <returns></returns>
		Public Shared Function calculateVector(ByVal fromRect As Rectangle, ByVal toRect As Rectangle, Optional ByVal fromReference As RectangleReference = RectangleReference.Center, Optional ByVal toReference As RectangleReference = RectangleReference.Center) As Vector
			Dim fromPoint As Point = getRectangleReferencePoint(fromRect, fromReference)
			Dim toPoint As Point = getRectangleReferencePoint(toRect, toReference)
			Return calculateVector(fromPoint, toPoint)
		End Function

		''' <summary>
		''' Creates a vector that points from the given point to a given corner in the toRect.
		''' </summary>
		''' <param name="fromPoint">The starting point for the calculation.</param>
		''' <param name="toRect">The rectangle that provides the end point for the calculation.</param>
		''' <param name="toReference">Which reference point (e.g. center, right, bottom-right, etc) in the toRect shall be considered as the end of the vector?</param>
		''' <returns></returns>
		Public Shared Function calculateVector(ByVal fromPoint As Point, ByVal toRect As Rectangle, Optional ByVal toReference As RectangleReference = RectangleReference.Center) As Vector
			Dim toPoint As Point = getRectangleReferencePoint(toRect, toReference)
			Return calculateVector(fromPoint, toPoint)
		End Function

		''' <summary>
		''' Creates a vector that points from a given corner in the fromRect to the toPoint.
		''' </summary>
		''' <param name="fromRect">The rectangle that provides the starting point for the calculation.</param>
		''' <param name="toPoint">The end point for the calculation.</param>
		''' <param name="fromReference">Which reference point (e.g. center, right, top-left, etc) in the fromRect shall be considered as the beginning of the vector?</param>
		''' <returns></returns>
		Public Shared Function calculateVector(ByVal fromRect As Rectangle, ByVal toPoint As Point, Optional ByVal fromReference As RectangleReference = RectangleReference.Center) As Vector
			Dim fromPoint As Point = getRectangleReferencePoint(fromRect, fromReference)
			Return calculateVector(fromPoint, toPoint)
		End Function

		''' <summary>
		''' Helper method to get a specific reference point in a given rectangle, e.g. the middle of the left edge of the rectangle, the center etc.
		''' </summary>
		''' <param name="rect">The rectangle in question</param>
		''' <param name="reference">The reference point in question, e.g. center, top, bottom-left</param>
		''' <returns>The coordinates for the given reference point in the given rectangle</returns>
		Private Shared Function getRectangleReferencePoint(ByVal rect As Rectangle, ByVal reference As RectangleReference) As Point
			' Starts at the top-left corner. Each case overrides only the coordinates that differ,
			' which is why TopLeft and any other value fall through unchanged.
			Dim x As Integer = rect.Left
			Dim y As Integer = rect.Top

			Select Case reference
				Case RectangleReference.Top
					' Width / 2 is floating-point division, and CInt rounds halves to even. With
					' Left 0, width 5 gives 2.5, which becomes 2, and width 7 gives 3.5, which
					' becomes 4.
					x = CInt(rect.Left + rect.Width / 2)
				Case RectangleReference.TopRight
					x = rect.Right
				Case RectangleReference.Left
					y = CInt(rect.Top + rect.Height / 2)
				Case RectangleReference.Right
					x = rect.Right
					y = CInt(rect.Top + rect.Height / 2)
				Case RectangleReference.BottomLeft
					y = rect.Bottom
				Case RectangleReference.Bottom
					x = CInt(rect.Left + rect.Width / 2)
					y = rect.Bottom
				Case RectangleReference.BottomRight
					x = rect.Right
					y = rect.Bottom
				Case RectangleReference.Center
					x = CInt(rect.Left + rect.Width / 2)
					y = CInt(rect.Top + rect.Height / 2)
			End Select

			Dim result As New Point(x, y)
			Return result
		End Function

		Public Shared Operator +(ByVal a As Vector, ByVal b As Vector) As Vector
			Return New Vector(a.x + b.x, a.y + b.y)
		End Operator

		Public Shared Operator -(ByVal a As Vector, ByVal b As Vector) As Vector
			Return New Vector(a.x - b.x, a.y - b.y)
		End Operator

		''' <summary>
		''' This is the dot product and returns a scalar: (1,2)*(3,4) = 11.
		''' </summary>
		Public Shared Operator *(ByVal a As Vector, ByVal b As Vector) As Double
			Return a.x * b.x + a.y * b.y
		End Operator

		''' <summary>
		''' Scales both components. This and the Double-first overload give the same result in
		''' either operand order.
		''' </summary>
		Public Shared Operator *(ByVal v As Vector, ByVal r As Double) As Vector
			Return New Vector(v.x * r, v.y * r)
		End Operator


		Public Shared Operator *(ByVal r As Double, ByVal v As Vector) As Vector
			Return v * r
		End Operator


		Public Shared Operator /(ByVal v As Vector, ByVal r As Double) As Vector
			Return New Vector(v.x / r, v.y / r)
		End Operator

		''' <summary>
		''' Components are compared exactly with no tolerance, so values that differ only by
		''' rounding are unequal.
		''' </summary>
		Public Shared Operator =(ByVal a As Vector, ByVal b As Vector) As Boolean
			If a.x <> b.x OrElse a.y <> b.y Then
				Return False
			End If
			Return True
		End Operator

		Public Shared Operator <>(ByVal a As Vector, ByVal b As Vector) As Boolean
			Return Not (a = b)
		End Operator

		''' <summary>
		''' String.Format uses the current culture, so the decimal separator follows system
		''' settings.
		''' </summary>
		Public Overrides Function toString() As String
			Return String.Format("({0}|{1})", x, y)
		End Function
	End Class

End Namespace
