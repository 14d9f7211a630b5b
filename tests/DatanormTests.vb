' The import through New Datanorm(SqlConnectionStringBuilder) and Einlesen, against the SQL Server
' stand-in that the README's test command starts; rows are read back through SqlClient.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DatanormTests

    Private Const Verbindung As String = "Data Source=127.0.0.1,1433;Initial Catalog=Datanorm;User ID=datanorm;Password=datanorm"

    ''' <summary>
    ''' Each call builds a fresh Datanorm and reads the named file from the data folder beside the
    ''' test assembly; CheckOnly defaults to False, so most tests store rows.
    ''' </summary>
    Private Shared Sub Einlesen(ByVal Datei As String, ByVal Truncate As Boolean, Optional ByVal CheckOnly As Boolean = False)
        Dim D As New Datanorm(New SqlConnectionStringBuilder(Verbindung))
        D.Truncate = Truncate
        D.CheckOnly = CheckOnly
        D.Einlesen(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", Datei))
    End Sub

    ''' <summary>
    ''' Reads the whole result into memory before the connection closes, one Object array per row
    ''' with DBNull for NULL, so callers can index rows and columns freely afterwards.
    ''' </summary>
    Private Shared Function Abfrage(ByVal SQL As String) As List(Of Object())
        Dim Zeilen As New List(Of Object())
        Using Conn As New SqlConnection(Verbindung)
            Conn.Open()
            Using R As SqlDataReader = New SqlCommand(SQL, Conn).ExecuteReader()
                While R.Read()
                    Dim Zeile(R.FieldCount - 1) As Object
                    R.GetValues(Zeile)
                    Zeilen.Add(Zeile)
                End While
            End Using
        End Using
        Return Zeilen
    End Function

    Private Shared Function Anzahl(ByVal Tabelle As String) As Integer
        ' COUNT(*) comes back as whatever numeric type the server declares for it, and CInt
        ' narrows it for the comparisons.
        Return CInt(Abfrage("SELECT COUNT(*) FROM " & Tabelle)(0)(0))
    End Function

    <Fact>
    Public Sub Datanorm4_JedeSatzartLandetInIhrerTabelle()
        Einlesen("datanorm4.txt", True)
        For Each T In {"DataHauptSatz_1", "DataHauptSatz_2", "DataDimension", "DataRabatt",
                       "DataHauptWarenGruppe", "DataWarenGruppe", "DataStaffelRohZuAbschlag_2", "DataSetSatz"}
            Assert.Equal(1, Anzahl(T))
        Next
        ' Each stored record kind lands once except the texts, which give two rows; the four price
        ' rows checked below come from the two P lines that the summary reports.
        Assert.Equal(2, Anzahl("DataTexte"))
        Dim A As Object() = Abfrage("SELECT KurzText2, Preis FROM DataHauptSatz_1")(0)
        Assert.Equal("Länge 5 m", A(0))
        Assert.Equal(123.45, A(1))
        Assert.Equal({15.0, 2.5}, Abfrage("SELECT Zeit FROM DataLeistungArbeit ORDER BY ArtikelNummer").Select(Function(Z) CDbl(Z(0))))
        Dim P = Abfrage("SELECT ArtikelNummer, Preis_1 FROM DataPreisAenderung ORDER BY ArtikelNummer")
        Assert.Equal({"1001", "1002", "1003", "1004"}, P.Select(Function(Z) CStr(Z(0))))
        Assert.Equal({123.45, 200.0, 300.5, 50.0}, P.Select(Function(Z) CDbl(Z(1))))
        Dim Log = Abfrage("SELECT ZeilenNr, SatzArt, Beschreibung FROM Datanorm_Fehler")
        Assert.Equal(3, Log.Count)
        Assert.StartsWith("Starte einlesen", CStr(Log(0)(2)))
        Assert.Equal({8, "C"}, {Log(1)(0), Log(1)(1)})
        Assert.Contains("TERMIN-1", CStr(Log(1)(2)))
        Assert.StartsWith("17 Zeilen in", CStr(Log(2)(2)))
        Assert.Contains("P-Sätze: 2 Zeilen eingelesen.", CStr(Log(2)(2)))
    End Sub

    <Fact>
    Public Sub Datanorm3_FelderNachDenBreitenDerStruktur()
        Einlesen("datanorm3.txt", True)
        Assert.Equal({"3001", "Messingfitting 1/2 Zoll", "verchromt", 49.99, "LT3"},
                     Abfrage("SELECT Artikelnummer, KurzText1, KurzText2, Preis, LangtextSchlüssel FROM DataHauptSatz_1")(0))
        Assert.Equal({"MESSINGFITTING", "4012345000017", "20010", 25},
                     Abfrage("SELECT MatchCode, EuroArtikelNr, WarenGruppe, VerpackungsMenge FROM DataHauptSatz_2")(0))
    End Sub

    <Fact>
    Public Sub CheckOnly_ProtokolliertFehlerOhneDatenzeilen()
        Einlesen("fehler4.txt", True, True)
        Assert.Equal(0, Anzahl("DataHauptSatz_1"))
        ' Informational log entries carry FehlerNr 0, so filtering above 0 keeps only the errors,
        ' which are logged in CheckOnly mode even though no data row is written.
        Assert.Equal({1, 2, 3, 4, 4}, Abfrage("SELECT FehlerNr FROM Datanorm_Fehler WHERE FehlerNr > 0").Select(Function(Z) CInt(Z(0))))
    End Sub

    <Fact>
    Public Sub Truncate_LeertJedeTabelleVorDemEinlesen()
        Einlesen("datanorm4.txt", True)
        ' Without Truncate the second import appends, giving two copies of the same A row; the
        ' third import, with Truncate, is back to one row, and the log too holds only that run's
        ' three entries.
        Einlesen("datanorm4.txt", False)
        Assert.Equal(2, Anzahl("DataHauptSatz_1"))
        Einlesen("datanorm4.txt", True)
        Assert.Equal(1, Anzahl("DataHauptSatz_1"))
        Assert.Equal(4, Anzahl("DataPreisAenderung"))
        Assert.Equal(3, Anzahl("Datanorm_Fehler"))
    End Sub

    <Fact>
    Public Sub Fehler_WerdenProtokolliertUndDasEinlesenGehtWeiter()
        Einlesen("fehler4.txt", True)
        Dim Log = Abfrage("SELECT ZeilenNr, FehlerNr, Beschreibung FROM Datanorm_Fehler WHERE FehlerNr > 0")
        Assert.Equal({2, 1}, {CInt(Log(0)(0)), CInt(Log(0)(1))})
        Assert.Equal({3, 2}, {CInt(Log(1)(0)), CInt(Log(1)(1))})
        Assert.Contains("(Preis) ist nicht numerisch: '12x45'", CStr(Log(1)(2)))
        ' A field longer than its layout width, an unknown record letter and an empty line.
        Assert.Equal({4, 3, 5, 4, 6, 4}, Log.Skip(2).SelectMany(Function(Z) {CInt(Z(0)), CInt(Z(1))}))
        Assert.Contains("(RabattGruppe) ist länger als 4 Zeichen: 'RG12345'", CStr(Log(2)(2)))
        ' C and Z records of kinds that are not stored are logged and skipped.
        Assert.Equal({7, 8}, Abfrage("SELECT ZeilenNr FROM Datanorm_Fehler WHERE FehlerNr = 0 AND ZeilenNr > 0").Select(Function(Z) CInt(Z(0))))
        Assert.Equal(0, Anzahl("DataLeistungArbeit") + Anzahl("DataStaffelRohZuAbschlag_2"))
        Assert.Equal({"2002", DBNull.Value, "RG1"}, Abfrage("SELECT Artikelnummer, Preis, RabattGruppe FROM DataHauptSatz_1")(0))
        Assert.Equal(1, Anzahl("DataHauptSatz_1"))

        Einlesen("datanorm5.txt", True)
        Assert.Equal({"V"}, Abfrage("SELECT SatzArt FROM Datanorm_Fehler WHERE ZeilenNr = 1").Select(Function(Z) CStr(Z(0))))
        Assert.Equal({4}, Abfrage("SELECT FehlerNr FROM Datanorm_Fehler WHERE ZeilenNr = 2").Select(Function(Z) CInt(Z(0))))
        Assert.Equal(0, Anzahl("DataHauptSatz_1"))
    End Sub

End Class
