' STAND-IN (Platzhalter) für System.Data.OleDb mit dem Access-Provider (ACE).
' Monos OleDb-Klassen werfen NotImplementedException; diese Klassen werden in das Programm
' kompiliert und vom Compiler statt der Framework-Klassen genommen. Sie geben an SQLite
' (Mono.Data.Sqlite) weiter: die .accdb-Dateien sind hier SQLite-Dateien. Nur die Teile, die das
' Programm aufruft, und das Access-SQL, das es sendet, werden nach SQLite übersetzt.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private strCONSTR As String = ""
        Friend conSQLITE As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(clsDATEDIFF))
            SqliteFunction.RegisterFunction(GetType(clsNOW))
        End Sub

        Public Sub New()
        End Sub

        ' Der Verbindungsstring wird wie bei ACE gelesen: Data Source nennt die Datei, das Passwort wird angenommen
        Public Property ConnectionString As String
            Get
                Return strCONSTR
            End Get
            Set(value As String)
                strCONSTR = If(value, "")
                ' Setting the string while a connection exists disposes that connection here,
                ' whereas the real OleDbConnection throws InvalidOperationException if it is set
                ' while open.
                If conSQLITE IsNot Nothing Then conSQLITE.Dispose()
                Dim strDATEI As String = ""
                For Each strTEIL As String In strCONSTR.Split(";"c)
                    ' Only the Data Source key is read; Provider and every other key are ignored.
                    If strTEIL.Contains("=") AndAlso strTEIL.Split("="c)(0).Trim.ToUpper = "DATA SOURCE" Then
                        strDATEI = strTEIL.Substring(strTEIL.IndexOf("="c) + 1).Trim
                    End If
                Next
                conSQLITE = New SqliteConnection("Data Source=" & strDATEI & ";Version=3;FailIfMissing=True")
            End Set
        End Property

        Public Sub Open()
            If conSQLITE Is Nothing Then Throw New InvalidOperationException("Die ConnectionString-Eigenschaft wurde nicht initialisiert.")
            conSQLITE.Open()
        End Sub

        Public Sub Close()
            If conSQLITE IsNot Nothing Then conSQLITE.Close()
        End Sub

        Public Function GetSchema(strNAME As String) As DataTable
            ' Gives SQLite's schema collections, whose names and columns can differ from OleDb's.
            Return conSQLITE.GetSchema(strNAME)
        End Function

        ' Wie bei OleDb: Dispose schließt und leert den Verbindungsstring; er kann neu gesetzt werden
        Public Sub Dispose() Implements IDisposable.Dispose
            If conSQLITE IsNot Nothing Then conSQLITE.Dispose()
            conSQLITE = Nothing
            strCONSTR = ""
        End Sub

    End Class

    Public Class OleDbParameterCollection
        Friend lstWERTE As New List(Of Object)

        ' OleDb bindet die Platzhalter ? nach der Reihenfolge, nicht nach dem Namen
        Public Sub AddWithValue(strNAME As String, objWERT As Object)
            ' The name is dropped and nothing is returned, unlike OleDb, which returns the new
            ' OleDbParameter.
            lstWERTE.Add(objWERT)
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""
        Public Property CommandType As CommandType = CommandType.Text
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(strSQL As String, conDB As OleDbConnection)
            CommandText = strSQL
            Connection = conDB
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = funSQLITE()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Function funSQLITE() As SqliteCommand
            Dim cmd As New SqliteCommand(funACCESSSQL(), Connection.conSQLITE)
            For Each objWERT As Object In Parameters.lstWERTE
                Dim par As New SqliteParameter
                par.Value = If(objWERT, DBNull.Value)
                cmd.Parameters.Add(par)
            Next
            Return cmd
        End Function

        ' Access-SQL in SQLite-SQL übersetzen
        Private Function funACCESSSQL() As String
            If CommandType = CommandType.TableDirect Then Return "SELECT * FROM [" & CommandText & "]"
            Dim strTEILE() As String = CommandText.Split("'"c)
            ' Even indexes of the split on apostrophes lie outside string literals, so only text
            ' there is rewritten; Access SQL that these patterns do not cover reaches SQLite as
            ' written.
            For I As Integer = 0 To strTEILE.Length - 1 Step 2
                Dim strT As String = strTEILE(I)
                ' #m/d/yyyy# -> 'yyyy-MM-dd HH:mm:ss'
                strT = Regex.Replace(strT, "#(\d{1,2})/(\d{1,2})/(\d{4})#", Function(m) "'" & New Date(CInt(m.Groups(3).Value), CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
                strT = Regex.Replace(strT, "\bTrue\b", "1", RegexOptions.IgnoreCase)
                strT = Regex.Replace(strT, "\bFalse\b", "0", RegexOptions.IgnoreCase)
                ' Typen für ALTER TABLE ... ADD COLUMN
                strT = Regex.Replace(strT, "\bSHORT\b", "SMALLINT", RegexOptions.IgnoreCase)
                strT = Regex.Replace(strT, "\bLONG\b", "INT", RegexOptions.IgnoreCase)
                strTEILE(I) = strT
            Next
            Dim strSQL As String = String.Join("'", strTEILE)
            ' UPDATE t SET t.feld = ... : SQLite nimmt im SET keinen Tabellennamen
            Dim mUPD As Match = Regex.Match(strSQL, "^\s*UPDATE\s+\[?(\w+)\]?\s+SET\s", RegexOptions.IgnoreCase)
            If mUPD.Success Then
                strSQL = Regex.Replace(strSQL, "(SET\s+|,\s*)\[?" & mUPD.Groups(1).Value & "\]?\.(?=\[?\w+\]?\s*=)", "$1", RegexOptions.IgnoreCase)
            End If
            Return strSQL
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand
        Public Property InsertCommand As OleDbCommand
        Public Property UpdateCommand As OleDbCommand
        Public Property DeleteCommand As OleDbCommand
        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add
        Friend bldBUILDER As OleDbCommandBuilder

        Public Function Fill(dtTABELLE As DataTable) As Integer
            Using adp As New SqliteDataAdapter(SelectCommand.funSQLITE())
                adp.MissingSchemaAction = MissingSchemaAction
                Return adp.Fill(dtTABELLE)
            End Using
        End Function

        ' Schreibt die Änderungen mit den Befehlen des OleDbCommandBuilder zurück
        Public Function Update(dtTABELLE As DataTable) As Integer
            Return funUPDATE(Function(adp) adp.Update(dtTABELLE))
        End Function

        Public Function Update(drZEILEN() As DataRow) As Integer
            Return funUPDATE(Function(adp) adp.Update(drZEILEN))
        End Function

        Private Function funUPDATE(funSCHREIBEN As Func(Of SqliteDataAdapter, Integer)) As Integer
            ' InsertCommand, UpdateCommand and DeleteCommand are never used, unlike in OleDb:
            ' without a builder Update throws, and with one, SQLite's builder makes new commands.
            If bldBUILDER Is Nothing Then Throw New InvalidOperationException("Update erfordert einen OleDbCommandBuilder.")
            Using adp As New SqliteDataAdapter(SelectCommand.funSQLITE()), bld As New SqliteCommandBuilder(adp)
                Return funSCHREIBEN(adp)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbCommandBuilder
        Implements IDisposable

        Private adpADAPTER As OleDbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(adp As OleDbDataAdapter)
            adpADAPTER = adp
            adp.bldBUILDER = Me
        End Sub

        ' Die Befehle, die der Builder von SQLite erzeugt; Update erzeugt sie bei jedem Aufruf neu
        Public Function GetInsertCommand() As OleDbCommand
            Return funBEFEHL(Function(bld) bld.GetInsertCommand())
        End Function

        Public Function GetUpdateCommand() As OleDbCommand
            Return funBEFEHL(Function(bld) bld.GetUpdateCommand())
        End Function

        Public Function GetDeleteCommand() As OleDbCommand
            Return funBEFEHL(Function(bld) bld.GetDeleteCommand())
        End Function

        Private Function funBEFEHL(funERZEUGEN As Func(Of SqliteCommandBuilder, SqliteCommand)) As OleDbCommand
            If adpADAPTER Is Nothing Then Throw New InvalidOperationException("Der OleDbCommandBuilder hat keinen DataAdapter.")
            Using adp As New SqliteDataAdapter(adpADAPTER.SelectCommand.funSQLITE()), bld As New SqliteCommandBuilder(adp)
                ' Only the SQL text is carried over, so the command has no parameters, whereas
                ' OleDb's builder fills them in.
                Return New OleDbCommand(funERZEUGEN(bld).CommandText, adpADAPTER.SelectCommand.Connection)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ' Access-Funktion DateDiff(Intervall, Datum1, Datum2); nur Tage ('d') werden gesendet
    <SqliteFunction(Name:="DateDiff", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class clsDATEDIFF
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(1) Is Nothing OrElse args(1) Is DBNull.Value OrElse args(2) Is Nothing OrElse args(2) Is DBNull.Value Then Return DBNull.Value
            ' args(0) is not read, so every interval counts whole days, unlike Access.
            Return CLng((funDATUM(args(2)).Date - funDATUM(args(1)).Date).TotalDays)
        End Function

        ' SQLite reicht Datumsspalten als Date, Text (Now) als String herein
        Private Shared Function funDATUM(objWERT As Object) As Date
            If TypeOf objWERT Is Date Then Return CDate(objWERT)
            Return Date.Parse(objWERT.ToString, CultureInfo.InvariantCulture)
        End Function
    End Class

    ' Access-Funktion Now()
    <SqliteFunction(Name:="Now", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class clsNOW
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Returns text, not a Date as Access's Now does.
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
