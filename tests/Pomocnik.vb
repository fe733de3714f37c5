Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports JK_ImportVAT_LANRITRO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Pomocnik
    Public ReadOnly Dane As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dane")
    Private ReadOnly _Zadania As New BlockingCollection(Of Action)
    Private _Watek As Thread

    ' The tests' windows all live on one thread, as the program's do.
    Public Sub Na_Watku_UI(_Akcja As Action)
        SyncLock _Zadania
            If _Watek Is Nothing Then
                _Watek = New Thread(Sub()
                                        For Each _Zadanie As Action In _Zadania.GetConsumingEnumerable
                                            _Zadanie()
                                        Next
                                    End Sub) With {.IsBackground = True}
                _Watek.SetApartmentState(ApartmentState.STA)
                _Watek.Start()
            End If
        End SyncLock
        Dim _Blad As ExceptionDispatchInfo = Nothing
        Using _Koniec As New ManualResetEventSlim
            _Zadania.Add(Sub()
                             Try
                                 _Akcja()
                             Catch ex As Exception
                                 _Blad = ExceptionDispatchInfo.Capture(ex)
                             End Try
                             _Koniec.Set()
                         End Sub)
            _Koniec.Wait()
        End Using
        If _Blad IsNot Nothing Then _Blad.Throw()
    End Sub

    ' A copy of the stand-in's sample company for the test; CDN_DANE points at its folder.
    Public Function Nowa_Firma() As String
        Dim _Folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(_Folder)
        Nowa_Firma = Path.Combine(_Folder, "Firma_Demo.xml")
        File.Copy(Path.Combine(Dane, "Firma_Demo.xml"), Nowa_Firma)
        Environment.SetEnvironmentVariable("CDN_DANE", _Folder)
    End Function

    ' What the stand-in keeps for the company.
    Public Function Zapisane(_Plik As String, _Tabela As String) As DataRow()
        Dim _Dane As New DataSet
        _Dane.ReadXml(_Plik)
        If Not _Dane.Tables.Contains(_Tabela) Then Return {}
        Return _Dane.Tables(_Tabela).Select
    End Function

    ' Form1 as the program makes it: its default instance, shown.
    Public Function Nowy_Form1() As Form1
        Global.My.MyProject.Forms.Form1 = Nothing
        Nowy_Form1 = Global.My.MyProject.Forms.Form1
        Nowy_Form1.Show()
        Application.DoEvents()
    End Function

    ' Answers the modal window with this title (the file dialog, a message) once it shows.
    Public Sub Po_Otwarciu(_Tytul As String, _Odpowiedz As Action(Of Form))
        Dim _Zegar As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler _Zegar.Tick, Sub()
                                    Dim _Okno As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Text = _Tytul)
                                    If _Okno Is Nothing Then Exit Sub
                                    _Zegar.Dispose()
                                    _Odpowiedz(_Okno)
                                End Sub
        _Zegar.Start()
    End Sub

    ' Picks the file in the file dialog; Nothing cancels the dialog.
    Public Sub Wybierz_Plik(_Plik As String)
        Po_Otwarciu("Open", Sub(_Okno)
                        If _Plik IsNot Nothing Then Kontrolki(_Okno).OfType(Of ComboBox).First(Function(c) c.Text.StartsWith("*.")).Text = _Plik
                        Kontrolki(_Okno).OfType(Of Button).First(Function(b) b.Text = If(_Plik Is Nothing, "Cancel", "Open")).PerformClick()
                    End Sub)
    End Sub

    Public Function Kontrolki(_Kontrolka As Control) As IEnumerable(Of Control)
        Return _Kontrolka.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Kontrolki(k)))
    End Function

    ' Loads the file through the form's button, as the user does.
    Public Sub Wczytaj(_Form As Form1, _Plik As String)
        Wybierz_Plik(Path.Combine(Dane, _Plik))
        If _Plik.EndsWith(".csv") Then _Form.Button_Wczytaj_CSV.PerformClick() Else _Form.Button_Wczytaj_XLS.PerformClick()
    End Sub
End Module
