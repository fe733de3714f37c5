' Stand-in for the accounting system's COM API (see CDNBase.vb): contractors and payment forms.
Namespace CDNHeal

    Public Class Kontrahent
        Public Property ID As Integer
        Public Property Kod As String
        Public Property Nip As String
        Public Property Nazwa1 As String
        Public Property Ulica As String
        Public Property KodPocztowy As String
        Public Property Miasto As String
        Public Property Kraj As String
        Public Property AdresDodatkowy As String
        Public Property Telefon As String
        Public Property Email As String

        ' An entry's subject is a contractor: type 1.
        Public ReadOnly Property PodmiotTyp As Integer
            Get
                Return 1
            End Get
        End Property

        ' The NIP as an entry carries it, without dashes and spaces.
        Public ReadOnly Property NipE As String
            Get
                Return (Nip & "").Replace("-", "").Replace(" ", "")
            End Get
        End Property
    End Class

    Public Class KontrahentClass
        Inherits Kontrahent
    End Class

    Public Class FormaPlatnosci
        Public Property ID As Integer
        Public Property Nazwa As String
    End Class
End Namespace
