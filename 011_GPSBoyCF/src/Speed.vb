''' <summary>
''' Declares the public members of a speed display: a bitmap, current and maximum values, a scale
''' range, a highlight colour, a main colour and dimensions. No accessor body stores or returns a
''' value, so every getter yields its type's default (0, Nothing or an empty Color) and every setter
''' keeps nothing.
''' </summary>
Public Class Speed

    Public ReadOnly Property Bitmap() As Bitmap
        Get

        End Get

    End Property

    Public Property Current() As Long
        Get

        End Get
        Set(ByVal Value As Long)

        End Set
    End Property

    ''' <summary>
    ''' Read-only, so callers can read Max but never assign it; with the empty getter it reads 0.
    ''' </summary>
    Public ReadOnly Property Max() As Long
        Get

        End Get
    End Property

    Public Property ScaleMin() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Property ScaleMax() As Integer
        Get

        End Get

        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Property HiColor() As Color
        Get

        End Get
        Set(ByVal Value As Color)

        End Set
    End Property

    Public Property Color() As Color
        Get

        End Get
        Set(ByVal Value As Color)

        End Set
    End Property

    Public Property Height() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Property Width() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property
End Class
