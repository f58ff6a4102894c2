Option Strict On
Imports System.Runtime.InteropServices

Friend Module Holes

#Region "Holes base class..."

    Public MustInherit Class GraphicHoleBase
        Private FNumPoints As Integer
        Private FRadius As Integer
        ''' <summary>
        ''' The centre starts at the origin, and both drawers' constructors set it to the origin
        ''' again, so callers must assign pCenter before Draw to place a hole anywhere else.
        ''' </summary>
        Private FCenter As Point = New Point
        Private FBackgroundColor As Color
        Private FOutlineColor As Color

        Public Property pNumPoints() As Integer
            Get
                Return FNumPoints
            End Get
            Set(ByVal value As Integer)
                FNumPoints = value
            End Set
        End Property

        Public Property pRadius() As Integer
            Get
                Return FRadius
            End Get
            Set(ByVal value As Integer)
                FRadius = value
            End Set
        End Property

        Public Property pCenter() As Point
            Get
                Return FCenter
            End Get
            Set(ByVal value As Point)
                FCenter = value
            End Set
        End Property

        Public Property pBackgroundColor() As Color
            Get
                Return FBackgroundColor
            End Get
            Set(ByVal value As Color)
                FBackgroundColor = value
            End Set
        End Property

        Public Property pOutlineColor() As Color
            Get
                Return FOutlineColor
            End Get
            Set(ByVal value As Color)
                FOutlineColor = value
            End Set
        End Property
    End Class

#End Region

#Region "Holes class (.NET Framework)..."

    Public Class GraphicHoleFramework
        Inherits GraphicHoleBase

        ''' <summary>
        ''' The radius and point count come from the caller, and the colours default to a black fill
        ''' with a red outline; each can be changed through the base-class properties before calling
        ''' Draw.
        ''' </summary>
        Public Sub New(ByVal iRad As Integer, ByVal iPoints As Integer)
            pNumPoints = iPoints
            pRadius = iRad
            pCenter = New Point(0, 0)
            pBackgroundColor = Color.Black
            pOutlineColor = Color.Red
        End Sub

        ''' <summary>
        ''' Fills aPoint in place, so the array must already hold at least pNumPoints elements; Draw
        ''' sizes it to exactly that.
        ''' </summary>
        Private Sub GeneratePoints(ByVal aPoint() As Point)
            Dim iCurrentRadius As Integer
            Dim iDegree As Single
            Dim iRad As Single
            ' A new Random is created on every call, so holes generated in quick succession can
            ' share the same jitter pattern.
            Dim iRandom As New Random
            Dim iCount As Integer

            For iCount = 0 To pNumPoints - 1
                ' Next(-10, 10) returns -10 to 9, so each vertex sits up to 10 pixels inside or 9
                ' pixels outside pRadius.
                iCurrentRadius = pRadius + iRandom.Next(-10, 10)
                ' Vertices are spaced evenly around the circle: with 8 points, vertex 3 lies at
                ' 360 / 8 * 3 = 135 degrees.
                iDegree = CSng(360 / pNumPoints * iCount)
                iRad = CSng(iDegree * Math.PI / 180)

                aPoint(iCount).X = CInt(pCenter.X + Math.Cos(iRad) * iCurrentRadius)
                aPoint(iCount).Y = CInt(pCenter.Y + Math.Sin(iRad) * iCurrentRadius)
            Next

        End Sub

        Public Sub Draw(ByVal g As Graphics)
            Dim aPoint() As Point
            Dim MyPath As New Drawing2D.GraphicsPath

            ' The upper bound is pNumPoints - 1, giving exactly pNumPoints elements.
            ReDim aPoint(pNumPoints - 1)
            GeneratePoints(aPoint)
            ' AddPolygon closes the figure itself, so no repeated first point is needed here.
            MyPath.AddPolygon(aPoint)

            ' The fill comes first, so the outline drawn afterwards stays visible on top of it. The
            ' brush, pen and path are released once drawn.
            Using brush As New SolidBrush(pBackgroundColor), pen As New Pen(pOutlineColor)
                g.FillPath(brush, MyPath)
                g.DrawPath(pen, MyPath)
            End Using
            MyPath.Dispose()
        End Sub

    End Class

#End Region

#Region "Holes class (API)..."

    Public Class GraphicHoleAPI
        Inherits GraphicHoleBase

        ''' <summary>
        ''' Two consecutive Integers, so an array of these can be read by the native calls as a run
        ''' of x/y pairs starting at the element passed ByRef.
        ''' </summary>
        Private Structure POINTAPI
            Dim X As Integer
            Dim Y As Integer
        End Structure

        Private Declare Function SelectObject Lib "gdi32" ( _
                ByVal hdc As IntPtr, ByVal hObject As Integer) As Integer

        Private Declare Function CreatePolygonRgn Lib "gdi32" ( _
             ByRef lpPoint As POINTAPI, ByVal nCount As Integer, _
             ByVal nPolyFillMode As Integer) As Integer

        Private Declare Function DeleteObject Lib "gdi32" ( _
            ByVal hObject As Integer) As Integer

        Private Declare Function FillRgn Lib "gdi32" ( _
            ByVal hdc As IntPtr, ByVal hRgn As Integer, _
            ByVal hBrush As Integer) As Integer

        Private Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As Integer

        Private Declare Function Polyline Lib "gdi32" ( _
              ByVal hdc As IntPtr, ByRef lpPoint As POINTAPI, _
              ByVal nCount As Integer) As Integer

        Private Declare Function CreatePen Lib "gdi32" ( _
            ByVal nPenStyle As Integer, ByVal nWidth As Integer, _
         ByVal crColor As Integer) As Integer

        Public Sub New(ByVal iRad As Integer, ByVal iPoints As Integer)
            pNumPoints = iPoints
            pRadius = iRad
            pCenter = New Point(0, 0)
            pBackgroundColor = Color.Black
            pOutlineColor = Color.Red
        End Sub

        ''' <summary>
        ''' aPoint needs pNumPoints + 1 elements, because the extra last slot receives a copy of the
        ''' first point.
        ''' </summary>
        Private Sub GeneratePoints(ByVal aPoint() As POINTAPI)
            Dim iCurrentRadius As Integer
            Dim iDegree As Single
            Dim iRad As Single
            Dim iRandom As New Random
            Dim iCount As Integer

            For iCount = 0 To pNumPoints - 1
                iCurrentRadius = pRadius + iRandom.Next(-10, 10)
                iDegree = CSng(360 / pNumPoints * iCount)
                iRad = CSng(iDegree * Math.PI / 180)

                aPoint(iCount).X = CInt(pCenter.X + Math.Cos(iRad) * iCurrentRadius)
                aPoint(iCount).Y = CInt(pCenter.Y + Math.Sin(iRad) * iCurrentRadius)
            Next

            ' After the loop, iCount equals pNumPoints, so this writes into the extra slot and
            ' closes the outline that Polyline draws.
            aPoint(iCount).X = aPoint(0).X
            aPoint(iCount).Y = aPoint(0).Y
        End Sub

        Public Sub Draw(ByVal theHDC As IntPtr)
            Dim aPoint() As POINTAPI  ' Array to contain the polygon's points.
            Dim hRgn As Integer   ' Region.
            Dim hBrush As Integer ' New brush.
            Dim hPen As Integer
            Dim hOld As Integer
            Dim result As Integer

            ' The upper bound is pNumPoints, giving pNumPoints + 1 elements to hold the closing
            ' point.
            ReDim aPoint(pNumPoints)
            GeneratePoints(aPoint)

            ' Create the region.
            hRgn = CreatePolygonRgn(aPoint(0), pNumPoints, 2)
            ' Returning here happens before any brush or pen exists, so there is nothing to
            ' release.
            If (hRgn = 0) Then Return

            ' Create the brush.
            hBrush = CreateSolidBrush(RGB(pBackgroundColor.R, pBackgroundColor.G, pBackgroundColor.B))

            ' Create pen
            hPen = CreatePen(0, 1, RGB(pOutlineColor.R, pOutlineColor.G, pOutlineColor.B))

            ' Select pen
            hOld = SelectObject(theHDC, hPen)

            ' Fill the region in the brush.
            FillRgn(theHDC, hRgn, hBrush)

            ' Outline the polygon.
            Polyline(theHDC, aPoint(0), pNumPoints + 1)

            ' Delete objects
            result = SelectObject(theHDC, hOld)
            ' The pen is deleted only after the old object has been reselected, so the device
            ' context no longer holds it.
            result = DeleteObject(hPen)
            DeleteObject(hBrush)
            ' The brush and region were never selected, so they can be deleted at once.
            DeleteObject(hRgn)
        End Sub

    End Class

#End Region

End Module
