' Builds GraphicsPath outlines of rectangles with separately rounded corners, and offers generic
' helpers that clamp or range-check a value between two bounds given in either order.
' CreateRoundPath goes round the rectangle clockwise from the top-left corner: it adds each
' corner's arc, or a single point when the radius is tiny, and then the straight edge to the next
' corner, before closing the figure. ArcRadiusF holds the four corner radii and keeps each one at
' zero or above. It also provides value equality and a nested converter that turns it to and from
' comma-separated invariant-culture text.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices
Imports System.Globalization

Friend Class GraphicsHelper
    ''' <summary>
    ''' Radii above zero but not above this value get a single corner point instead of an arc. The
    ''' next edge still starts inset by radius × scale, so with radius 1.5 the path joins the corner
    ''' point straight to the inset start and the corner stays square.
    ''' </summary>
    Private Const MinCornerRadius As Single = 1.99999F

    ''' <summary>
    ''' The bounds may come in either order: Clamp(5, 10, 0) uses min 0 and max 10 and returns 5,
    ''' while Clamp(-3, 10, 0) returns 0.
    ''' </summary>
    Public Shared Function Clamp(Of T As IComparable(Of T))(ByVal value As T, ByVal value1 As T, ByVal value2 As T) As T
        Dim _min, _max As T
        If value1.CompareTo(value2) > 0 Then
            _min = value2
            _max = value1
        Else
            _min = value1
            _max = value2
        End If

        Return If(_min.CompareTo(value) > 0, _min, (If(value.CompareTo(_max) > 0, _max, value)))
    End Function

    ''' <summary>
    ''' Inclusive test with the bounds in either order: IsClamp(10, 0, 10) and IsClamp(10, 10, 0)
    ''' are both True, and IsClamp(11, 0, 10) is False.
    ''' </summary>
    Public Shared Function IsClamp(Of T As IComparable(Of T))(ByVal value As T, ByVal value1 As T, ByVal value2 As T) As Boolean
        Dim _min, _max As T
        If value1.CompareTo(value2) > 0 Then
            _min = value2
            _max = value1
        Else
            _min = value1
            _max = value2
        End If

        Return ((_max.CompareTo(value) >= 0) AndAlso Not (value.CompareTo(_min) < 0))
    End Function


    ''' <summary>
    ''' The caller owns the returned path and must dispose it. An empty rectangle gives a path with
    ''' no figure, and radii that are all zero give a plain rectangle.
    ''' </summary>
    Public Shared Function CreateRoundPath(ByVal rectangle As RectangleF, ByVal arcRadius As ArcRadiusF, Optional ByVal scaleX As Single = 1, Optional ByVal scaleY As Single = 1) As GraphicsPath
        Dim graphicsPath As New GraphicsPath()
        If rectangle.IsEmpty Then
            Return graphicsPath
        End If

        ' IsEmpty is True only when all four radii are 0, so a single non-zero corner is enough to
        ' take the rounded route.
        If arcRadius.IsEmpty Then
            graphicsPath.AddRectangle(rectangle)
            Return graphicsPath
        End If

        ' Rebuilds the radii with each one held in the range 0 to Single.MaxValue before any
        ' geometry uses them.
        arcRadius = New ArcRadiusF(Clamp(Of Single)(arcRadius.LeftTop, 0.0F, Single.MaxValue), Clamp(Of Single)(arcRadius.RightTop, 0.0F, Single.MaxValue), Clamp(Of Single)(arcRadius.LeftBottom, 0.0F, Single.MaxValue), Clamp(Of Single)(arcRadius.RightBottom, 0.0F, Single.MaxValue))

        ' A scale of zero or below falls back to 1. Scales stretch each corner into an ellipse:
        ' radius 4 with scaleX 2 and scaleY 1 gives an arc box 16 wide and 8 high.
        scaleX = If(scaleX <= 0.0F, 1.0F, scaleX)
        scaleY = If(scaleY <= 0.0F, 1.0F, scaleY)

        If arcRadius.LeftTop > 0.0F Then
            If arcRadius.LeftTop > MinCornerRadius Then
                ' The arc's bounding box starts at the top-left corner with size 2r per axis.
                ' Sweeping from 180° through 90° runs from the left edge up to the top edge, which
                ' keeps the path clockwise.
                graphicsPath.AddArc(rectangle.Left, rectangle.Top, arcRadius.LeftTop * 2 * scaleX, arcRadius.LeftTop * 2 * scaleY, 180, 90)
            Else
                graphicsPath.AddLine(rectangle.Left, rectangle.Top, rectangle.Left, rectangle.Top)
            End If
        End If

        ' Top edge, from the end of the top-left arc to the start of the top-right arc. Radii are
        ' not shrunk to fit, so if LeftTop plus RightTop exceeds the width this segment runs right
        ' to left.
        graphicsPath.AddLine(New PointF(rectangle.Left + arcRadius.LeftTop * scaleX, rectangle.Top), New PointF(rectangle.Right - arcRadius.RightTop * scaleX, rectangle.Top))

        If arcRadius.RightTop > 0.0F Then
            If arcRadius.RightTop > MinCornerRadius Then
                ' The box is anchored 2r left of the right edge. The sweep from 270° to 360° ends
                ' on the right side.
                graphicsPath.AddArc(rectangle.Right - arcRadius.RightTop * 2 * scaleX, rectangle.Top, arcRadius.RightTop * 2 * scaleX, arcRadius.RightTop * 2 * scaleY, 270,
                                    90)
            Else
                graphicsPath.AddLine(rectangle.Right, rectangle.Top, rectangle.Right, rectangle.Top)
            End If
        End If

        ' Right edge, running downward between the two right-hand corners.
        graphicsPath.AddLine(New PointF(rectangle.Right, rectangle.Top + arcRadius.RightTop * scaleY), New PointF(rectangle.Right, rectangle.Bottom - arcRadius.RightBottom * scaleY))

        If arcRadius.RightBottom > 0.0F Then
            If arcRadius.RightBottom > MinCornerRadius Then
                ' The box is anchored 2r above and to the left of the bottom-right corner. The
                ' sweep from 0° to 90° moves from the right side onto the bottom.
                graphicsPath.AddArc(rectangle.Right - arcRadius.RightBottom * 2 * scaleX, rectangle.Bottom - arcRadius.RightBottom * 2 * scaleY, arcRadius.RightBottom * 2 * scaleX, arcRadius.RightBottom*2*scaleY, 0, 90)
            Else
                graphicsPath.AddLine(rectangle.Right, rectangle.Bottom, rectangle.Right, rectangle.Bottom)
            End If
        End If

        ' Bottom edge, running right to left to match the clockwise direction.
        graphicsPath.AddLine(New PointF(rectangle.Right - arcRadius.RightBottom * scaleX, rectangle.Bottom), New PointF(rectangle.Left + arcRadius.LeftBottom * scaleX, rectangle.Bottom))

        If arcRadius.LeftBottom > 0.0F Then
            If arcRadius.LeftBottom > MinCornerRadius Then
                ' The sweep from 90° to 180° moves from the bottom onto the left side.
                graphicsPath.AddArc(rectangle.Left, rectangle.Bottom - arcRadius.LeftBottom * 2 * scaleY, arcRadius.LeftBottom * 2 * scaleX, arcRadius.LeftBottom * 2 * scaleY, 90,
                                    90)
            Else
                graphicsPath.AddLine(rectangle.Left, rectangle.Bottom, rectangle.Left, rectangle.Bottom)
            End If
        End If

        ' Left edge, running back up to the start of the top-left corner. CloseFigure then joins
        ' the last point to the first point of the figure.
        graphicsPath.AddLine(New PointF(rectangle.Left, rectangle.Bottom - arcRadius.LeftBottom * scaleY), New PointF(rectangle.Left, rectangle.Top + arcRadius.LeftTop * scaleY))
        graphicsPath.CloseFigure()
        Return graphicsPath
    End Function


    ''' <summary>
    ''' Corner radii in the order left-top, right-top, left-bottom, right-bottom. Every setter and
    ''' constructor replaces a negative value with 0.
    ''' </summary>
    Public Structure ArcRadiusF
        Implements IEquatable(Of ArcRadiusF)
        Public Shared ReadOnly Empty As New ArcRadiusF(0.0F)
        Private _leftBottom As Single
        Private _leftTop As Single
        Private _rightBottom As Single
        Private _rightTop As Single

        ''' <summary>
        ''' All returns -1 when the corners differ, so this is True only when all four corners are
        ''' 0.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return All.Equals(0.0F)
            End Get
        End Property

        ''' <summary>
        ''' Getter: the common radius when the four corners match, otherwise -1. For example
        ''' (2,2,2,2) gives 2 and (2,2,2,3) gives -1. Setter: writes one value to all four corners,
        ''' with a negative value becoming 0.
        ''' </summary>
        Public Property All() As Single
            Get
                Return If(Not IsAllEqual(), -1, RightBottom)
            End Get
            Set(ByVal value As Single)
                If value < 0.0F Then
                    value = 0.0F
                End If

                LeftTop = value
                LeftBottom = value
                RightTop = value
                RightBottom = value
            End Set
        End Property
        Public Property LeftTop() As Single
            Get
                Return _leftTop
            End Get
            Set(ByVal value As Single)
                If value < 0.0F Then
                    value = 0.0F
                End If

                _leftTop = value
            End Set
        End Property
        Public Property RightTop() As Single
            Get
                Return _rightTop
            End Get
            Set(ByVal value As Single)
                If value < 0.0F Then
                    value = 0.0F
                End If

                _rightTop = value
            End Set
        End Property
        Public Property LeftBottom() As Single
            Get
                Return _leftBottom
            End Get
            Set(ByVal value As Single)
                If value < 0.0F Then
                    value = 0.0F
                End If

                _leftBottom = value
            End Set
        End Property
        Public Property RightBottom() As Single
            Get
                Return _rightBottom
            End Get
            Set(ByVal value As Single)
                If value < 0.0F Then
                    value = 0.0F
                End If

                _rightBottom = value
            End Set
        End Property

        Public Sub New(ByVal radiusLength As Single)
            If radiusLength < 0.0F Then
                radiusLength = 0.0F
            End If

            _leftTop = radiusLength
            _leftBottom = radiusLength
            _rightTop = radiusLength
            _rightBottom = radiusLength
        End Sub

        ''' <summary>
        ''' The parameter order is the same as the order used by ToString and by the Converter's
        ''' text.
        ''' </summary>
        Public Sub New(ByVal leftTop As Single, ByVal rightTop As Single, ByVal leftBottom As Single, ByVal rightBottom As Single)
            _rightBottom = If(rightBottom < 0.0F, 0.0F, rightBottom)
            _rightTop = If(rightTop < 0.0F, 0.0F, rightTop)
            _leftBottom = If(leftBottom < 0.0F, 0.0F, leftBottom)
            _leftTop = If(leftTop < 0.0F, 0.0F, leftTop)
        End Sub

        Private Function IsAllEqual() As Boolean
            ' Uses Single.Equals rather than =, so NaN counts as equal to NaN.
            Return RightBottom.Equals(RightTop) AndAlso RightBottom.Equals(LeftBottom) AndAlso RightBottom.Equals(LeftTop)
        End Function

        ''' <summary>
        ''' Compares with Single.Equals corner by corner, so it agrees with the Equals overloads.
        ''' </summary>
        Public Shared Operator =(ByVal p1 As ArcRadiusF, ByVal p2 As ArcRadiusF) As Boolean
            Return p1.RightTop.Equals(p2.RightTop) AndAlso p1.RightBottom.Equals(p2.RightBottom) AndAlso p1.LeftBottom.Equals(p2.LeftBottom) AndAlso p1.LeftTop.Equals(p2.LeftTop)
        End Operator
        Public Shared Operator <>(ByVal p1 As ArcRadiusF, ByVal p2 As ArcRadiusF) As Boolean
            Return Not p1 = p2
        End Operator

        Public Overrides Function ToString() As String
            ' The "R" format round-trips each Single, so ConvertFrom can read this text back to
            ' the same value.
            Return String.Format(CultureInfo.InvariantCulture, "{0:R}, {1:R}, {2:R}, {3:R}", LeftTop, RightTop, LeftBottom, RightBottom)
        End Function

        Public Overloads Function Equals(ByVal other As ArcRadiusF) As Boolean Implements IEquatable(Of ArcRadiusF).Equals
            Return _leftBottom.Equals(other._leftBottom) AndAlso _leftTop.Equals(other._leftTop) AndAlso _rightBottom.Equals(other._rightBottom) AndAlso
                   _rightTop.Equals(other._rightTop)
        End Function

        ''' <summary>
        ''' Only a boxed ArcRadiusF can compare equal. Any other type, or Nothing, gives False.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If ReferenceEquals(Nothing, obj) Then Return False
            Return TypeOf obj Is ArcRadiusF AndAlso Equals(DirectCast(obj, ArcRadiusF))
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Combines the field hashes by multiplying by 397 in Long, which cannot overflow.
            ' Taking Mod Integer.MaxValue keeps the result within Integer range before CInt, and
            ' the next field's hash is then Xor-ed in.
            Dim hashCode As Integer = _leftBottom.GetHashCode()
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor _leftTop.GetHashCode()
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor _rightBottom.GetHashCode()
            Return CInt((hashCode * 397L) Mod Integer.MaxValue) Xor _rightTop.GetHashCode()
        End Function


        ''' <summary>
        ''' Makes ArcRadiusF convertible to and from a string, in addition to the conversions the
        ''' base ExpandableObjectConverter provides.
        ''' </summary>
        Public Class Converter
            Inherits ExpandableObjectConverter
            Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
                Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
            End Function

            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
                Dim args As String = TryCast(value, String)
                If args IsNot Nothing Then
                    Try
                        ' Splits on both comma and space, dropping empty pieces, so "1, 2, 3, 4"
                        ' and "1,2,3,4" both give four parts. Any other count falls through to the
                        ' base converter.
                        Dim pts As String() = args.Split(", ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                        If pts.Length = 4 Then
                            ' Always parses with the invariant culture and ignores the culture
                            ' argument. A parse failure is swallowed by the Catch, and the base
                            ' converter then handles the string.
                            Return New ArcRadiusF(System.Convert.ToSingle(pts(0), CultureInfo.InvariantCulture), System.Convert.ToSingle(pts(1), CultureInfo.InvariantCulture),
                                                  System.Convert.ToSingle(pts(2), CultureInfo.InvariantCulture), System.Convert.ToSingle(pts(3), CultureInfo.InvariantCulture))
                        End If
                    Catch

                    End Try
                End If
                Return MyBase.ConvertFrom(context, culture, value)
            End Function

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                Return destinationType Is GetType(String) OrElse MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If TypeOf value Is ArcRadiusF Then
                    Dim p As ArcRadiusF = DirectCast(value, ArcRadiusF)
                    ' Joins with a bare comma and no "R" format. The result still parses through
                    ' ConvertFrom, because a comma is one of its split characters.
                    Return String.Join(",",
                                       New String() {System.Convert.ToString(p.LeftTop, CultureInfo.InvariantCulture), System.Convert.ToString(p.RightTop, CultureInfo.InvariantCulture),
                                                     System.Convert.ToString(p.LeftBottom, CultureInfo.InvariantCulture), System.Convert.ToString(p.RightBottom, CultureInfo.InvariantCulture)})
                End If
                ' Values that are not ArcRadiusF are left to the base converter.
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
        End Class
    End Structure
End Class
