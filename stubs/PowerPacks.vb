' Stand-in for Microsoft.VisualBasic.PowerPacks (Visual Basic Power Packs, Microsoft.VisualBasic.PowerPacks.Vs.dll),
' which is neither in Mono nor on NuGet. Only what the form designer uses (frmMain.Designer.vb,
' frmMain.InitializeComponent.Designer.vb): a ShapeContainer control holding LineShapes, which it draws itself.

Imports System.Drawing
Imports System.Windows.Forms

Namespace Global.Microsoft.VisualBasic.PowerPacks

    ''' <summary>
    ''' A control that fills its parent and draws the shapes it holds. Like the real one it docks
    ''' Fill and sits behind the parent's other controls (the designer adds it last), so its shapes
    ''' show in the gaps between them. Its background is the parent's.
    ''' </summary>
    Public Class ShapeContainer
        Inherits Control

        Private ReadOnly mShapes As ShapeCollection

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or
                     ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw, True)
            BackColor = Color.Transparent
            Dock = DockStyle.Fill
            mShapes = New ShapeCollection(Me)
        End Sub

        ''' <summary>
        ''' The shapes drawn on this container, in drawing order.
        ''' </summary>
        Public ReadOnly Property Shapes As ShapeCollection
            Get
                Return mShapes
            End Get
        End Property

        ''' <summary>
        ''' Draws every shape over the background at the place its anchors give it for the
        ''' container's present size.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each tShape As Shape In mShapes
                tShape.Draw(e.Graphics, ClientSize)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' The shapes of one ShapeContainer. Adding a shape makes the container its parent and
    ''' repaints the container.
    ''' </summary>
    Public Class ShapeCollection
        Implements IEnumerable(Of Shape)

        Private ReadOnly mOwner As ShapeContainer
        Private ReadOnly mItems As New List(Of Shape)

        Friend Sub New(tOwner As ShapeContainer)
            mOwner = tOwner
        End Sub

        ''' <summary>
        ''' Adds the shapes in the order given; later ones are drawn over earlier ones.
        ''' </summary>
        Public Sub AddRange(tShapes As Shape())
            If tShapes Is Nothing Then Throw New ArgumentNullException(NameOf(tShapes))
            For Each tShape As Shape In tShapes
                If tShape Is Nothing Then Throw New ArgumentNullException(NameOf(tShapes))
                mItems.Add(tShape)
                tShape.Attach(mOwner)
            Next
            mOwner.Invalidate()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Shape) Implements IEnumerable(Of Shape).GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Private Function GetEnumerator_untyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' The base of the shapes a ShapeContainer draws. Anchor works as for controls: the shape keeps
    ''' its distance to the anchored edges of the container when the container is resized, measured
    ''' from the container's size when the shape was last placed.
    ''' </summary>
    Public MustInherit Class Shape

        Private mAnchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left
        Private mParent As ShapeContainer
        ' The container's client size when the shape was last placed or anchored.
        Private mPlaced_in As Size

        Public Property Name As String = ""

        Public Property Anchor As AnchorStyles
            Get
                Return mAnchor
            End Get
            Set(value As AnchorStyles)
                mAnchor = value
                Placed()
            End Set
        End Property

        Friend Sub Attach(tParent As ShapeContainer)
            mParent = tParent
            Placed()
        End Sub

        ''' <summary>
        ''' Records the container's present size as the one the shape's coordinates refer to, and
        ''' repaints it. Called whenever the coordinates or the anchors change.
        ''' </summary>
        Protected Sub Placed()
            If mParent IsNot Nothing Then
                mPlaced_in = mParent.ClientSize
                mParent.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Moves the span tLow..tHigh (one axis of the shape's bounds) for a container that grew by
        ''' tGrowth along that axis, as the anchors on that axis say, and maps tValue into it.
        ''' </summary>
        Protected Function Anchored(tValue As Integer, tLow As Integer, tHigh As Integer, tGrowth As Integer,
                                    tNear As AnchorStyles, tFar As AnchorStyles) As Integer
            Dim tNew_low As Integer = tLow
            Dim tNew_high As Integer = tHigh
            Dim tAt_near As Boolean = (mAnchor And tNear) = tNear
            Dim tAt_far As Boolean = (mAnchor And tFar) = tFar

            If tAt_near And tAt_far Then
                tNew_high = tHigh + tGrowth
            ElseIf tAt_far Then
                tNew_low = tLow + tGrowth
                tNew_high = tHigh + tGrowth
            ElseIf Not tAt_near Then
                tNew_low = tLow + tGrowth \ 2
                tNew_high = tHigh + tGrowth \ 2
            End If

            If tHigh = tLow Then Return tNew_low
            Return tNew_low + CInt(Math.Round((tValue - tLow) * CDbl(tNew_high - tNew_low) / (tHigh - tLow)))
        End Function

        ''' <summary>
        ''' The growth of the container since the shape was placed.
        ''' </summary>
        Protected Function Growth(tNow As Size) As Size
            Return New Size(tNow.Width - mPlaced_in.Width, tNow.Height - mPlaced_in.Height)
        End Function

        Friend MustOverride Sub Draw(tGraphics As Graphics, tContainer_size As Size)

    End Class

    ''' <summary>
    ''' A straight line from (X1, Y1) to (X2, Y2) in the container's coordinates, one pixel wide in
    ''' the window text colour.
    ''' </summary>
    Public Class LineShape
        Inherits Shape

        Private mX1, mY1, mX2, mY2 As Integer

        Public Property X1 As Integer
            Get
                Return mX1
            End Get
            Set(value As Integer)
                mX1 = value
                Placed()
            End Set
        End Property

        Public Property Y1 As Integer
            Get
                Return mY1
            End Get
            Set(value As Integer)
                mY1 = value
                Placed()
            End Set
        End Property

        Public Property X2 As Integer
            Get
                Return mX2
            End Get
            Set(value As Integer)
                mX2 = value
                Placed()
            End Set
        End Property

        Public Property Y2 As Integer
            Get
                Return mY2
            End Get
            Set(value As Integer)
                mY2 = value
                Placed()
            End Set
        End Property

        Friend Overrides Sub Draw(tGraphics As Graphics, tContainer_size As Size)
            Dim tGrowth As Size = Growth(tContainer_size)
            Dim tLeft As Integer = Math.Min(mX1, mX2), tRight As Integer = Math.Max(mX1, mX2)
            Dim tTop As Integer = Math.Min(mY1, mY2), tBottom As Integer = Math.Max(mY1, mY2)

            Dim tX1 As Integer = Anchored(mX1, tLeft, tRight, tGrowth.Width, AnchorStyles.Left, AnchorStyles.Right)
            Dim tX2 As Integer = Anchored(mX2, tLeft, tRight, tGrowth.Width, AnchorStyles.Left, AnchorStyles.Right)
            Dim tY1 As Integer = Anchored(mY1, tTop, tBottom, tGrowth.Height, AnchorStyles.Top, AnchorStyles.Bottom)
            Dim tY2 As Integer = Anchored(mY2, tTop, tBottom, tGrowth.Height, AnchorStyles.Top, AnchorStyles.Bottom)

            Using tPen As New Pen(SystemColors.WindowText, 1)
                tGraphics.DrawLine(tPen, tX1, tY1, tX2, tY2)
            End Using
        End Sub

    End Class

End Namespace
