''' <summary>
''' Exposes one Integer Sat property; its empty accessors store nothing and return 0.
''' </summary>
Public Class Sats

    Public Property Sat() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

End Class
