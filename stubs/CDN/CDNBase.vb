' Stand-in for the accounting system's COM API, a host program that can't be had here: CDNBase
' (this file), CDNHeal and CDNRVAT, with only the members that the program and its library call.
' Each company's data is one XML file, <company>.xml, in the folder that the environment variable
' CDN_DANE names. A session reads the file, and its Save writes back what the session added.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace CDNBase

    <ProgId("CDNBase.Application")>
    Public Class Application

        ' The companies: the files of the data folder, by name.
        Public ReadOnly Property Firmy As String()
            Get
                Dim _Folder As String = Environment.GetEnvironmentVariable("CDN_DANE")
                If String.IsNullOrEmpty(_Folder) OrElse Not Directory.Exists(_Folder) Then
                    Throw New IOException("Brak dostępu do danych systemu księgowego (folder CDN_DANE: '" & _Folder & "').")
                End If
                Return Directory.GetFiles(_Folder, "*.xml").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(f) f).ToArray
            End Get
        End Property

        Public Function Login(_Operator As String, _Haslo As String, _Firma As String) As Login
            If Not Firmy.Contains(_Firma) Then Throw New ArgumentException("Nie ma firmy '" & _Firma & "'.")
            If String.IsNullOrEmpty(_Operator) Then Throw New ArgumentException("Nie podano operatora.")
            Return New Login With {.Plik = Path.Combine(Environment.GetEnvironmentVariable("CDN_DANE"), _Firma & ".xml")}
        End Function
    End Class

    Public Class Login
        Friend Plik As String

        Public Function CreateSession() As Sesja
            If Plik Is Nothing Then Throw New InvalidOperationException("Wylogowano.")
            Return New Sesja(Plik)
        End Function

        Public Sub Wyloguj()
            Plik = Nothing
        End Sub
    End Class

    Public Class Sesja
        ' The stored classes: table, column prefix. A column is the prefix and the property's name,
        ' the id column the prefix and its own name, as in Knt_KntID.
        Private Shared ReadOnly Tabele As New Dictionary(Of Type, String()) From {
            {GetType(CDNHeal.Kontrahent), {"Kontrahenci", "Knt_"}},
            {GetType(CDNHeal.FormaPlatnosci), {"FormyPlatnosci", "FPl_"}},
            {GetType(CDNRVAT.VAT), {"RejestryVat", "VaN_"}},
            {GetType(CDNRVAT.VATElement), {"RejestryVatElementy", "VaT_"}}}

        Friend ReadOnly Dane As New DataSet("Firma")
        Private ReadOnly Plik As String
        Private ReadOnly Nowe As New List(Of Object)

        Friend Sub New(_Plik As String)
            Plik = _Plik
            For Each _Typ As Type In Tabele.Keys
                Dim _Tabela As DataTable = Dane.Tables.Add(Tabele(_Typ)(0))
                For Each _Pole As PropertyInfo In Pola(_Typ)
                    _Tabela.Columns.Add(Kolumna(_Pole), _Pole.PropertyType)
                Next
            Next
            Dane.ReadXml(Plik, XmlReadMode.IgnoreSchema)
        End Sub

        ' "CDN.RejestryVat", "CDN.Kontrahenci", "CDN.FormyPlatnosci"
        Public Function CreateObject(_Nazwa As String) As Kolekcja
            Dim _Typ As Type = Tabele.First(Function(t) "CDN." & t.Value(0) = _Nazwa).Key
            Return New Kolekcja With {.Sesja = Me, .Typ = _Typ}
        End Function

        ' Stores what the session added: the contractors first, then the entries on them.
        Public Sub Save()
            For Each _Knt As CDNHeal.Kontrahent In Nowe.OfType(Of CDNHeal.Kontrahent)()
                Zapisz(_Knt)
            Next
            For Each _Vat As CDNRVAT.VAT In Nowe.OfType(Of CDNRVAT.VAT)()
                If _Vat.Podmiot IsNot Nothing Then _Vat.PodID = _Vat.Podmiot.ID
                If _Vat.FormaPlatnosci IsNot Nothing Then _Vat.FPlID = _Vat.FormaPlatnosci.ID
                Zapisz(_Vat)
                For Each _Element As CDNRVAT.VATElement In _Vat.Elementy
                    _Element.VaNID = _Vat.ID
                    Zapisz(_Element)
                Next
            Next
            Nowe.Clear()
            Dane.WriteXml(Plik)
        End Sub

        Friend Function Tabela(_Typ As Type) As DataTable
            Return Dane.Tables(Tabele(_Typ)(0))
        End Function

        Friend Function Nowy(_Typ As Type) As Object
            Nowy = Activator.CreateInstance(_Typ)
            If TypeOf Nowy Is CDNRVAT.VAT Then CType(Nowy, CDNRVAT.VAT).Sesja = Me
            Nowe.Add(Nowy)
        End Function

        Friend Function Wczytaj(_Typ As Type, _Wiersz As DataRow) As Object
            Wczytaj = Activator.CreateInstance(_Typ)
            For Each _Pole As PropertyInfo In Pola(_Typ)
                If Not IsDBNull(_Wiersz(Kolumna(_Pole))) Then _Pole.SetValue(Wczytaj, _Wiersz(Kolumna(_Pole)))
            Next
        End Function

        Private Sub Zapisz(_Obiekt As Object)
            Dim _Tabela As DataTable = Tabela(_Obiekt.GetType)
            Dim _Max As Object = _Tabela.Compute("Max(" & Kolumna(_Obiekt.GetType.GetProperty("ID")) & ")", "")
            _Obiekt.ID = If(IsDBNull(_Max), 0, _Max) + 1
            Dim _Wiersz As DataRow = _Tabela.NewRow
            For Each _Pole As PropertyInfo In Pola(_Obiekt.GetType)
                _Wiersz(Kolumna(_Pole)) = If(_Pole.GetValue(_Obiekt), DBNull.Value)
            Next
            _Tabela.Rows.Add(_Wiersz)
        End Sub

        Private Shared Function Pola(_Typ As Type) As IEnumerable(Of PropertyInfo)
            Dim _Proste As Type() = {GetType(String), GetType(Integer), GetType(Double), GetType(Decimal), GetType(Date)}
            Return _Typ.GetProperties.Where(Function(p) p.CanWrite AndAlso _Proste.Contains(p.PropertyType))
        End Function

        Private Shared Function Kolumna(_Pole As PropertyInfo) As String
            Dim _Prefiks As String = Tabele(_Pole.DeclaringType)(1)
            Return _Prefiks & If(_Pole.Name = "ID", _Prefiks.TrimEnd("_"c) & "ID", _Pole.Name)
        End Function
    End Class

    ' The objects of one kind in a session.
    Public Class Kolekcja
        Friend Sesja As Sesja
        Friend Typ As Type

        Public Function AddNew() As Object
            Return Sesja.Nowy(Typ)
        End Function

        ' The first stored object that the filter selects; where none, it throws.
        Public Function Item(_Filtr As String) As Object
            Dim _Wiersze As DataRow() = Sesja.Tabela(Typ).Select(_Filtr)
            If _Wiersze.Length = 0 Then Throw New COMException("Nie znaleziono obiektu: " & _Filtr)
            Return Sesja.Wczytaj(Typ, _Wiersze(0))
        End Function
    End Class
End Namespace
