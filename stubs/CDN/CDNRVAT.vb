' Stand-in for the accounting system's COM API (see CDNBase.vb): the VAT register's entries.
Namespace CDNRVAT

    Public Class VAT
        Friend Sesja As CDNBase.Sesja
        Public Property ID As Integer
        Public Property Rejestr As String
        Public Property Typ As Integer
        Public Property JPK_FA As Integer
        Public Property Dokument As String
        Public Property DataZap As Date
        Public Property DataOpe As Date
        Public Property DataWys As Date
        Public Property PodmiotTyp As Integer
        Public Property PodID As Integer
        Public Property NipE As String
        Public Property Nazwa1 As String
        Public Property Ulica As String
        Public Property KodPocztowy As String
        Public Property Miasto As String
        Public Property FPlID As Integer
        Public Property Podmiot As CDNHeal.Kontrahent
        Public Property FormaPlatnosci As CDNHeal.FormaPlatnosci
        Public ReadOnly Property Elementy As New VATElementy

        ' The ids of the stored entries with the same document number for the same contractor,
        ' separated by commas; empty where there is none.
        Public Function SprawdzDuplikatVATEx(_Tryb As Integer) As String
            Dim _PodID As Integer = If(Podmiot Is Nothing, PodID, Podmiot.ID)
            Return String.Join(",", From w As DataRow In Sesja.Tabela(GetType(VAT)).Rows
                                    Where w("VaN_Dokument").Equals(Dokument) AndAlso w("VaN_PodID").Equals(_PodID)
                                    Select w("VaN_VaNID"))
        End Function
    End Class

    Public Class VATElement
        Public Property ID As Integer
        Public Property VaNID As Integer
        Public Property Stawka As Double
        Public Property Netto As Decimal
        Public Property VAT As Decimal
        Public Property Odliczenia As Integer
        Public Property RodzajZakupu As Integer
    End Class

    Public Class VATElementy
        Inherits List(Of VATElement)

        Public Function AddNew() As VATElement
            AddNew = New VATElement
            Add(AddNew)
        End Function
    End Class
End Namespace
