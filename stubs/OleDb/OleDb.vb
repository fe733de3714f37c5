' Stand-in for the Microsoft ACE OLEDB provider, which can't be had outside Windows (Mono's
' System.Data.OleDb is not implemented). It is compiled into the program under System.Data's own
' names, so that the program's code binds to it, and has only the members that code calls. It
' runs the SELECTs that the program gives, "SELECT [TOP n] * FROM [file]" and "... FROM [sheet$]",
' on the source that the connection string names: Text (Data Source the folder; a CSV with a
' header line, comma-delimited, fields in quotes; CharacterSet=65001 is UTF-8) or Excel 12.0 (Data
' Source the .xlsx or .xls file, read with ExcelDataReader; the first row is the header). As with
' IMEX=1, every value comes as text, an empty one as DBNull.
Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ExcelDataReader
Imports Microsoft.VisualBasic.FileIO

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend Zrodlo As String
        Friend Wlasciwosci As String()

        Public Sub New(connectionString As String)
            Dim _Parametry As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Zrodlo = _Parametry("Data Source")
            Wlasciwosci = _Parametry("Extended Properties").ToString.Split(";"c)
        End Sub

        Public Sub Open()
            If Not File.Exists(Zrodlo) AndAlso Not Directory.Exists(Zrodlo) Then
                Throw New FileNotFoundException("Nie można odnaleźć źródła danych '" & Zrodlo & "'.")
            End If
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Friend Polecenie As String
        Friend Polaczenie As OleDbConnection

        Public Sub New(cmdText As String, connection As OleDbConnection)
            Polecenie = cmdText
            Polaczenie = connection
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly Polecenie As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            Polecenie = selectCommand
        End Sub

        Public Function Fill(dataTable As DataTable) As Integer
            Dim _Select As Match = Regex.Match(Polecenie.Polecenie, "^\s*SELECT\s+(TOP\s+(\d+)\s+)?\*\s+FROM\s+\[(.+)\]\s*$", RegexOptions.IgnoreCase)
            If Not _Select.Success Then Throw New NotSupportedException("Nieobsługiwane polecenie: " & Polecenie.Polecenie)
            Dim _Limit As Integer = If(_Select.Groups(2).Success, CInt(_Select.Groups(2).Value), Integer.MaxValue)
            Dim _Wiersze As IEnumerable(Of Object())
            If Polecenie.Polaczenie.Wlasciwosci(0).Trim.Equals("Text", StringComparison.OrdinalIgnoreCase) Then
                _Wiersze = Czytaj_CSV(Path.Combine(Polecenie.Polaczenie.Zrodlo, _Select.Groups(3).Value))
            Else
                _Wiersze = Czytaj_Arkusz(Polecenie.Polaczenie.Zrodlo, _Select.Groups(3).Value.TrimEnd("$"c))
            End If
            Dim _Naglowek As Boolean = True
            For Each _Wartosci As Object() In _Wiersze
                If _Naglowek Then
                    For Each _Nazwa As Object In _Wartosci
                        dataTable.Columns.Add(CStr(_Nazwa), GetType(String))
                    Next
                    _Naglowek = False
                ElseIf dataTable.Rows.Count < _Limit Then
                    dataTable.Rows.Add(_Wartosci.Select(Function(v) If(CStr(v) = "", DBNull.Value, CStr(v))).Take(dataTable.Columns.Count).ToArray)
                End If
            Next
            Return dataTable.Rows.Count
        End Function

        Private Function Czytaj_CSV(_Plik As String) As IEnumerable(Of Object())
            Dim _Kodowanie As Encoding = If(Polecenie.Polaczenie.Wlasciwosci.Any(Function(w) w.Trim.ToUpper = "CHARACTERSET=65001"), Encoding.UTF8, Encoding.Default)
            Dim _Wiersze As New List(Of Object())
            Using _Parser As New TextFieldParser(_Plik, _Kodowanie) With {.Delimiters = {","}, .HasFieldsEnclosedInQuotes = True}
                Do Until _Parser.EndOfData
                    _Wiersze.Add(_Parser.ReadFields)
                Loop
            End Using
            Return _Wiersze
        End Function

        Private Function Czytaj_Arkusz(_Plik As String, _Arkusz As String) As IEnumerable(Of Object())
            Dim _Wiersze As New List(Of Object())
            Using _Strumien As FileStream = File.OpenRead(_Plik), _Czytnik As IExcelDataReader = ExcelReaderFactory.CreateReader(_Strumien)
                Do
                    If _Czytnik.Name = _Arkusz Then
                        While _Czytnik.Read
                            _Wiersze.Add(Enumerable.Range(0, _Czytnik.FieldCount).Select(Function(i) Convert.ToString(_Czytnik.GetValue(i))).ToArray)
                        End While
                        Return _Wiersze
                    End If
                Loop While _Czytnik.NextResult
            End Using
            Throw New ArgumentException("Nie ma arkusza '" & _Arkusz & "' w pliku " & _Plik & ".")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
