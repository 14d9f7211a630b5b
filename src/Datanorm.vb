Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

''' <summary>
''' Holds one open connection and the state of a single import run: construct, optionally set
''' CheckOnly and Truncate, then call Einlesen.
''' </summary>
Public Class Datanorm

    ''' <summary>
    ''' Opened in the constructor and shared by the log and all record handlers, which reach it
    ''' through the outer instance passed to their Open methods.
    ''' </summary>
    Private m_conn As SqlConnection
    ''' <summary>
    ''' Takes the builder's connection string for a connection to an external SQL Server.
    ''' </summary>
    Public Sub New(ByVal myConnSt As SqlConnectionStringBuilder)
        Me.New(myConnSt.ConnectionString)
    End Sub
    ''' <summary>
    ''' Uses the in-process context connection, which exists only when the code runs inside SQL
    ''' Server as a CLR routine.
    ''' </summary>
    Public Sub New()
        Me.New("context connection=true")
    End Sub
    ''' <summary>
    ''' Opens the connection at once and starts the clock that Close reads, so the reported duration
    ''' counts from construction, not from the call to Einlesen.
    ''' </summary>
    Private Sub New(ByVal myConnSt As String)
        MyBase.New()
        m_conn = New SqlConnection(myConnSt)
        m_conn.Open()
        m_StartZeit = Date.Now
    End Sub
    ''' <summary>
    ''' When True, lines are still parsed, checked and logged, but the handlers skip their data
    ''' INSERTs; the log table is still written.
    ''' </summary>
    Private m_CheckOnly As Boolean
    Public Property CheckOnly() As Boolean
        Get
            CheckOnly = m_CheckOnly
        End Get
        Set(ByVal Value As Boolean)
            m_CheckOnly = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, each handler's Open truncates its target table and the log truncates
    ''' Datanorm_Fehler before any line is read, whether or not CheckOnly is set.
    ''' </summary>
    Private m_Truncate As Boolean
    Public Property Truncate() As Boolean
        Get
            Truncate = m_Truncate
        End Get
        Set(ByVal Value As Boolean)
            m_Truncate = Value
        End Set
    End Property
    ''' <summary>
    ''' Current raw line, set by Einlesen before each Insert call; the handlers read it for
    ''' fixed-width slicing and store it with each log entry.
    ''' </summary>
    Private m_Zeile As String
    ''' <summary>
    ''' Error total across all handlers; each handler raises it alongside its own count.
    ''' </summary>
    Private m_AnzFehler As Integer
    Private m_AnzZeilen As Integer
    ''' <summary>
    ''' Einlesen calls its Open before anything is logged, because Insert uses the command that Open
    ''' prepares.
    ''' </summary>
    Private m_Datanorm_Log As New Datanorm_Log
    ''' <summary>
    ''' Set to 3, 4 or 5 from the header line; it decides whether later lines are split on
    ''' semicolons or sliced into fixed widths.
    ''' </summary>
    Private m_DatanormVersion As Integer
    Private m_HauptSatz1 As New DataHauptSatz1
    Private m_HauptSatz2 As New DataHauptSatz2
    Private m_Texte As New DataTexte
    Private m_Dimension As New DataDimension
    Private m_Leistung As New DataLeistung
    Private m_Preis As New DataPreis
    Private m_Rabatt As New DataRabatt
    Private m_DataHauptWarenGruppe As New DataHauptWarengruppe
    Private m_DataWarenGruppe As New DataWarengruppe
    Private m_DataStaffelRohZuAbschlag_2 As New DataStaffelRohZuAbschlag_2
    ''' <summary>
    ''' Refers to the nested DataSet handler for J records declared below.
    ''' </summary>
    Private m_DataSet As New DataSet
    Private Sub Insert(ByVal SatzNr As Integer)
        Dim AnzFelder As Integer
        If SatzNr = 1 Then
            ' The header defaults to version 3 unless one of the two markers below matches; the
            ' header is counted but never stored.
            m_DatanormVersion = 3
            ' Columns 124 to 125 reading "04" select version 4, and columns 3 to 5 reading "050"
            ' select version 5; if both match, the version 4 test wins.
            If Mid(m_Zeile, 124, 2) = "04" Then
                m_DatanormVersion = 4
            ElseIf Mid(m_Zeile, 3, 3) = "050" Then
                m_DatanormVersion = 5
                ' Version 5 is only logged; later lines match neither the version 4 nor the
                ' version 3 branch below and are logged as unknown record types.
                m_Datanorm_Log.Insert(SatzNr, "V", 0, "Datanorm 5 ist noch nicht implementiert.", m_Zeile)
            End If
            m_AnzZeilen = m_AnzZeilen + 1
            Exit Sub
        End If
        ' Indices 1 to 50 hold fields and index 0 stays unused, so a line can carry at most 50
        ' fields.
        Dim Felder(50) As String
        If m_DatanormVersion = 4 Then
            ' Version 4 splits on semicolons. For "A;N;123;" the separators sit at positions 2, 4
            ' and 8, giving Felder 1 to 3 as "A", "N" and "123", and Felder(4) as the empty rest
            ' after the last separator.
            Dim i As Integer = 1
            Dim j As Integer
            Dim LastPos As Integer = 1
            Do
                j = InStr(LastPos, m_Zeile, ";")
                If j = 0 Then
                    Felder(i) = Mid(m_Zeile, LastPos)
                    Exit Do
                End If
                Felder(i) = Mid(m_Zeile, LastPos, j - LastPos)
                i = i + 1
                LastPos = j + 1
            Loop
            ' This is one less than the last index filled, which equals the number of separators:
            ' the example above gives 3, and a line with no separator gives 0.
            AnzFelder = i - 1
            If i = 0 Then Exit Sub
        End If
        ' Version 3 needs only the record letter here; the chosen handler's EinlesenFelderV30 then
        ' overwrites AnzFelder and fills the other fields from fixed columns.
        If m_DatanormVersion = 3 Then
            AnzFelder = 1
            Felder(1) = Left(m_Zeile, 1)
        End If
        ' The count is taken before dispatch, so ignored and unknown lines are included in the
        ' summary total.
        m_AnzZeilen = m_AnzZeilen + 1
        Select Case Felder(1)
            Case "A"
                m_HauptSatz1.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_HauptSatz1.Insert(SatzNr, AnzFelder, Felder)
            Case "B"
                m_HauptSatz2.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_HauptSatz2.Insert(SatzNr, AnzFelder, Felder)
            Case "T", "E"
                m_Texte.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_Texte.Insert(SatzNr, AnzFelder, Felder)
            Case "D"
                m_Dimension.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_Dimension.Insert(SatzNr, AnzFelder, Felder)
            ' K lines are counted in m_AnzZeilen but neither stored nor logged.
            Case "K"
            Case "C"
                m_Leistung.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                ' Only ARBEIT-1 records are stored; TERMIN-1 and any other kind are logged and skipped.
                Select Case Felder(3)
                    Case "ARBEIT-1"
                        m_Leistung.Insert(SatzNr, AnzFelder, Felder)
                    Case "TERMIN-1"
                        m_Datanorm_Log.Insert(SatzNr, "C", 0, "Leistungssatz C TERMIN-1 wird ignoriert", m_Zeile)
                    Case Else
                        m_Datanorm_Log.Insert(SatzNr, "C", 0, "Leistungssatz C " & Felder(3) & " wird ignoriert", m_Zeile)
                End Select
            Case "P"
                m_Preis.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_Preis.Insert(SatzNr, AnzFelder, Felder)
            Case "R"
                m_Rabatt.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_Rabatt.Insert(SatzNr, AnzFelder, Felder)
            ' An empty Felder(5) sends the line to the main-group handler and a filled one to the
            ' group handler. Only the main-group handler's EinlesenFelderV30 is called, so version
            ' 3 lines are always sliced by the main-group layout.
            Case "S"
                m_DataHauptWarenGruppe.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                If Felder(5) = "" Then
                    m_DataHauptWarenGruppe.Insert(SatzNr, AnzFelder, Felder)
                Else
                    m_DataWarenGruppe.Insert(SatzNr, AnzFelder, Felder)
                End If
            Case "Z"
                m_DataStaffelRohZuAbschlag_2.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                ' Only Z records with Felder(5) = "4" are stored; the others are logged and skipped.
                Select Case Felder(5)
                    Case "4"
                        m_DataStaffelRohZuAbschlag_2.Insert(SatzNr, AnzFelder, Felder)

                    Case Else
                        m_Datanorm_Log.Insert(SatzNr, "Z", 0, "Z-Satz mit BearbeitungsMerker " & Felder(5) & " wird ignoriert", m_Zeile)
                End Select
            Case "J"
                m_DataSet.EinlesenFelderV30(SatzNr, AnzFelder, Felder)
                m_DataSet.Insert(SatzNr, AnzFelder, Felder)
            ' Logged with error number 4, and the line still counts in m_AnzZeilen.
            Case Else
                m_Datanorm_Log.Insert(SatzNr, Left(m_Zeile, 1), 4, "Unbekannte Satzart '" & Felder(1) & "', Zeile wird ignoriert", m_Zeile)
        End Select
    End Sub
    ''' <summary>
    ''' Builds the end-of-run summary from the line total, the elapsed time and one line per handler
    ''' that saw any lines or errors. It is written to the log as a single entry with line number 0.
    ''' </summary>
    Private Sub Close()
        Dim Zeit As String
        ' Uses the Minutes and Seconds components of the elapsed TimeSpan, so hours are not shown;
        ' 65 seconds gives "1 Minuten und 5 Sekunden".
        With Date.Now() - m_StartZeit
            Zeit = .Minutes & " Minuten und " & .Seconds & " Sekunden"
        End With
        Dim Msg As String = m_AnzZeilen & " Zeilen in " & Zeit & " eingelesen. "
        m_HauptSatz1.AnzahlMsg(Msg)
        m_HauptSatz2.AnzahlMsg(Msg)
        m_Texte.AnzahlMsg(Msg)
        m_Dimension.AnzahlMsg(Msg)
        m_Leistung.AnzahlMsg(Msg)
        m_Preis.AnzahlMsg(Msg)
        m_Rabatt.AnzahlMsg(Msg)
        m_DataHauptWarenGruppe.AnzahlMsg(Msg)
        m_DataWarenGruppe.AnzahlMsg(Msg)
        m_DataStaffelRohZuAbschlag_2.AnzahlMsg(Msg)
        m_DataSet.AnzahlMsg(Msg)
        m_Datanorm_Log.Insert(0, " ", 0, Msg, "")
    End Sub
    Private m_StartZeit As Date
    ''' <summary>
    ''' Imports one file. The log opens first because it records the start message. Every handler
    ''' must be opened before the first line, since Open loads the field layout and prepares the
    ''' INSERT that Insert reuses.
    ''' </summary>
    Public Sub Einlesen(ByVal DateiName As String)
        m_Datanorm_Log.Open(Me)

        Dim Msg As String = "Starte einlesen von '" & DateiName & "'."
        m_Datanorm_Log.Insert(0, " ", 0, Msg, "")
        m_HauptSatz1.Open(Me)
        m_HauptSatz2.Open(Me)
        m_Texte.Open(Me)
        m_Dimension.Open(Me)
        m_Leistung.Open(Me)
        m_Preis.Open(Me)
        m_Rabatt.Open(Me)
        m_DataHauptWarenGruppe.Open(Me)
        m_DataWarenGruppe.Open(Me)
        m_DataStaffelRohZuAbschlag_2.Open(Me)
        m_DataSet.Open(Me)

        ' Decodes the file as code page 1252 and numbers lines from 1, so the first line reaches
        ' Insert as the header.
        Using SD As New StreamReader(DateiName, Encoding.GetEncoding(1252))
            Dim i As Integer = 1
            Do Until SD.EndOfStream
                m_Zeile = SD.ReadLine
                ' Runs before Insert, so version detection, slicing and the logged line text all
                ' see the converted characters.
                DosToWin(m_Zeile)
                Me.Insert(i)
                i = i + 1
            Loop
        End Using

        Close()
    End Sub

    ''' <summary>
    ''' Replaces each character whose Asc code equals one of the listed values with the character
    ''' given in that branch. Every replacement is one character, so the string length never
    ''' changes. As a result, the loop limit Len(Zeile), fixed when the loop starts, stays correct,
    ''' and fixed column positions do not shift.
    ''' </summary>
    Private Sub DosToWin(ByRef Zeile As String)
        Dim i As Integer
        For i = 1 To Len(Zeile)
            Select Case Asc(Mid$(Zeile, i, 1))
                Case 154 ' Ü
                    Zeile = Left$(Zeile, i - 1) & "Ü" & Mid$(Zeile, i + 1)
                Case 153 ' Ö
                    Zeile = Left$(Zeile, i - 1) & "Ö" & Mid$(Zeile, i + 1)
                Case 142 'Ä
                    Zeile = Left$(Zeile, i - 1) & "Ä" & Mid$(Zeile, i + 1)

                Case 129 ' ü
                    Zeile = Left$(Zeile, i - 1) & "ü" & Mid$(Zeile, i + 1)
                Case 148 ' ö
                    Zeile = Left$(Zeile, i - 1) & "ö" & Mid$(Zeile, i + 1)
                Case 132  'ä
                    Zeile = Left$(Zeile, i - 1) & "ä" & Mid$(Zeile, i + 1)
                Case 225  ' sz
                    Zeile = Left$(Zeile, i - 1) & "ß" & Mid$(Zeile, i + 1)

                Case 248
                    Zeile = Left$(Zeile, i - 1) & "°" & Mid$(Zeile, i + 1)
                Case 252
                    Zeile = Left$(Zeile, i - 1) & "³" & Mid$(Zeile, i + 1)
                Case 253
                    Zeile = Left$(Zeile, i - 1) & "²" & Mid$(Zeile, i + 1)
            End Select
        Next
    End Sub
#Region "Nebenklassen"
    ''' <summary>
    ''' Writes log rows to Datanorm_Fehler through one prepared command. Error numbers used in this
    ''' file: 0 for notes and ignored records, 1 wrong field count, 2 not numeric, 3 field too long,
    ''' 4 unknown record kind.
    ''' </summary>
    Public Class Datanorm_Log
        Private m_cmd As New SqlCommand
        Public Sub Open(ByVal DN As Datanorm)
            m_cmd.Connection = DN.m_conn
            ' Cleared first so that a second Open on the same instance does not add the parameters
            ' twice.
            m_cmd.Parameters.Clear()
            ' The truncate runs before the insert parameters are added, so it executes with an
            ' empty parameter list.
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE Datanorm_Fehler"
                m_cmd.ExecuteNonQuery()
            End If
            Dim SQL As String
            SQL = "INSERT INTO Datanorm_Fehler (ZeilenNr, SatzArt, FehlerNr, Beschreibung, Zeile)" &
                                      "VALUES (@ZeilenNr, @SatzArt, @FehlerNr, @Beschreibung, @Zeile)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@ZeilenNr", Data.SqlDbType.Int)
            m_cmd.Parameters.Add("@SatzArt", Data.SqlDbType.NChar, 1)
            m_cmd.Parameters.Add("@FehlerNr", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@Beschreibung", Data.SqlDbType.NVarChar, 4000)
            m_cmd.Parameters.Add("@Zeile", Data.SqlDbType.NVarChar, 4000)
        End Sub

        ''' <summary>
        ''' Sets the five parameters created in Open and executes the insert; a failing insert
        ''' raises its exception through Einlesen to the caller.
        ''' </summary>
        Public Sub Insert(ByVal ZeilenNr As Integer, ByVal SatzArt As String, ByVal FehlerNr As Integer, ByVal Beschreibung As String, ByVal Zeile As String)
            With m_cmd.Parameters
                .Item("@ZeilenNr").Value = ZeilenNr
                .Item("@SatzArt").Value = SatzArt
                .Item("@FehlerNr").Value = FehlerNr
                .Item("@Beschreibung").Value = Beschreibung
                .Item("@Zeile").Value = Zeile
            End With
            m_cmd.ExecuteNonQuery()
        End Sub
    End Class
    ''' <summary>
    ''' Shared machinery for the record handlers: the field layout from Datanorm_Struktur, one
    ''' prepared INSERT per handler, per-kind line and error counts, and the checks run before each
    ''' INSERT.
    ''' </summary>
    Public Class DataNormBasis
        ''' <summary>
        ''' The owning importer, set in Open; it gives access to the connection, current line,
        ''' version, flags and log.
        ''' </summary>
        Public m_Datanorm As Datanorm
        ''' <summary>
        ''' Prepared INSERT whose parameters are bound purely by position, so each subclass must add
        ''' them in the same order as the values in Felder, starting with the record letter.
        ''' </summary>
        Public m_cmd As New SqlCommand
        ''' <summary>
        ''' Field layout in FeldNr order, filled by Open; its Length drives the field-count check,
        ''' the fixed-width slicing and the generic Insert loop.
        ''' </summary>
        Public m_Satz() As Feld
        Private m_AnzFehler As Integer
        ''' <summary>
        ''' Counts lines passed to Insert, including those whose checks fail and those skipped under
        ''' CheckOnly.
        ''' </summary>
        Public m_AnzZeilen As Integer
        Private m_SatzName As String
        ''' <summary>
        ''' Resets the counters, loads the layout rows for SatzID and keeps SatzName for the
        ''' summary. Subclasses call it first, then attach the connection, optionally truncate, and
        ''' add their SQL and parameters.
        ''' </summary>
        Public Sub Open(ByVal DN As Datanorm, ByVal SatzID As Integer, ByVal SatzName As String)
            m_AnzFehler = 0
            m_AnzZeilen = 0
            m_cmd.Parameters.Clear()

            m_Datanorm = DN
            m_SatzName = SatzName
            Dim SQL As String
            ' SatzID comes from each subclass, for example 2 for A records; ORDER BY FeldNr fixes
            ' the column order that slicing and binding rely on.
            SQL = "SELECT FeldNr, DatenTyp, Länge, Bezeichnung, DefaultWert FROM Datanorm_Struktur " &
                  "WHERE SatzID=" & SatzID & " ORDER BY FeldNr"
            Dim cmd2 As New SqlCommand(SQL, DN.m_conn)
            Dim DR As SqlDataReader = cmd2.ExecuteReader()
            ' The first row is read before the loop tests anything, so at least one layout row
            ' must exist for SatzID; the Satz(50) buffer limits a layout to 51 rows.
            DR.Read()
            Dim i As Integer = 0
            Dim Satz(50) As Feld
            Dim S As Feld
            Do
                S.FeldNr = DR.GetString(0)
                S.DatenTyp = DR.GetInt32(1)
                S.Länge = DR.GetInt32(2)
                If DR.IsDBNull(3) Then
                    S.Bezeichnung = ""
                Else
                    S.Bezeichnung = DR.GetString(3)
                End If
                If DR.IsDBNull(4) Then
                    S.DefaultWert = ""
                Else
                    S.DefaultWert = DR.GetString(4)
                End If

                Satz(i) = S
                i = i + 1
            Loop While DR.Read
            ' Keeps indices 0 to i: the i rows read plus one trailing default Feld whose Länge and
            ' DatenTyp are 0, so m_Satz.Length is the row count plus one.
            ReDim Preserve Satz(i)
            m_Satz = Satz
            DR.Close()
        End Sub
        ''' <summary>
        ''' Returns False, logging error 1, only when the field count differs from m_Satz.Length.
        ''' Every other problem is logged and the line still counts as valid. Overlong values (error
        ''' 3) stay unchanged, non-numeric values (error 2) are blanked so they become NULL, and
        ''' types 3 and 4 rewrite the field in place.
        ''' </summary>
        Public Function CheckFelder(ByVal SatzNr As Integer, ByVal AnzFelder As Integer, ByVal Felder() As String) As Boolean
            ' For version 4, AnzFelder is the separator count from Datanorm.Insert, so "A;N;123;"
            ' passes only with a layout whose Length is 3.
            If AnzFelder <> m_Satz.Length Then
                Dim Msg As String
                With m_Datanorm
                    .m_AnzFehler = .m_AnzFehler + 1
                End With
                m_AnzFehler = m_AnzFehler + 1
                Msg = m_Satz.Length & " Felder erwartet, aber " & AnzFelder & " eingelesen."
                m_Datanorm.m_Datanorm_Log.Insert(SatzNr, Felder(1), 1, Msg, m_Datanorm.m_Zeile)
                Return False
            End If
            ' Layout entry k, counted from 0, is checked against Felder(k + 2), since the walk
            ' starts after the record letter.
            Dim i As Integer = 2
            Dim S As Feld
            For Each S In m_Satz
                Dim FeldLänge As Integer
                FeldLänge = Felder(i).Length
                ' Empty fields skip every check and become NULL later in Insert.
                If FeldLänge > 0 Then
                    If FeldLänge > S.Länge Then
                        With m_Datanorm
                            .m_AnzFehler = .m_AnzFehler + 1
                        End With
                        m_AnzFehler = m_AnzFehler + 1
                        Dim Msg As String = "Feld " & i & " (" & S.Bezeichnung & ") ist länger als " & S.Länge & " Zeichen: '" & Felder(i) & "'"
                        m_Datanorm.m_Datanorm_Log.Insert(SatzNr, Felder(1), 3, Msg, m_Datanorm.m_Zeile)
                    End If
                    Select Case S.DatenTyp
                        Case 1
                        Case 2
                            CheckNumerisch(Felder(i), S.Bezeichnung, SatzNr, i, Felder(1))
                        Case 3
                            If CheckNumerisch(Felder(i), S.Bezeichnung, SatzNr, i, Felder(1)) Then
                                ' For type 3, "12345" is written back as 12345 / 100 = 123.45,
                                ' formatted as text by the current culture; type 4 divides by 1000
                                ' instead.
                                Felder(i) = Convert.ToString(Convert.ToDouble(Felder(i)) / 100)
                            End If
                        Case 4
                            If CheckNumerisch(Felder(i), S.Bezeichnung, SatzNr, i, Felder(1)) Then
                                Felder(i) = Convert.ToString(Convert.ToDouble(Felder(i)) / 1000)
                            End If
                        Case Else
                            Stop
                    End Select
                End If
                i = i + 1
            Next
            Return True
        End Function
        ''' <summary>
        ''' Returns True when IsNumeric accepts the text. Otherwise it counts and logs error 2 and
        ''' clears the caller's field through ByRef.
        ''' </summary>
        Private Function CheckNumerisch(ByRef Feld As String, ByVal FeldBezeichnung As String, ByVal SatzNr As Integer, ByVal FeldNr As Integer, ByVal SatzArt As String) As Boolean
            If IsNumeric(Feld) Then Return True
            Dim Msg As String
            With m_Datanorm
                .m_AnzFehler = .m_AnzFehler + 1
            End With
            m_AnzFehler = m_AnzFehler + 1
            Msg = "Feld " & FeldNr & " (" & FeldBezeichnung & ") ist nicht numerisch: '" & Feld & "'"
            m_Datanorm.m_Datanorm_Log.Insert(SatzNr, SatzArt, 2, Msg, m_Datanorm.m_Zeile)
            Feld = ""

            Return False
        End Function

        ''' <summary>
        ''' Acts only for version 3. It copies the record letter into Felder(1), then cuts the line
        ''' into consecutive fixed-width columns from position 2, using each layout entry's Länge
        ''' and trimming trailing blanks. AnzFelder is set to m_Satz.Length so that the count check
        ''' in CheckFelder passes for fixed-width lines. The Boolean result, True only for
        ''' 128-character lines, is ignored by Datanorm.Insert.
        ''' </summary>
        Public Function EinlesenFelderV30(ByVal SatzNr As Integer, ByRef AnzFelder As Integer, ByRef Felder() As String) As Boolean
            If m_Datanorm.m_DatanormVersion <> 3 Then Exit Function
            ' NUL characters become spaces so that RTrim also strips NUL padding.
            Dim Zeile As String = Replace(m_Datanorm.m_Zeile, vbNullChar, " ")
            AnzFelder = m_Satz.Length
            Felder(1) = Left(Zeile, 1)
            Dim LastPos As Integer = 2
            Dim FeldLaenge As Integer
            Dim i As Integer
            ' With lengths 1 and 15, Felder(2) takes column 2 and Felder(3) columns 3 to 17; Mid
            ' past the line end returns an empty string, so a short line leaves its trailing
            ' fields empty.
            For i = 1 To AnzFelder
                FeldLaenge = m_Satz(i - 1).Länge
                Felder(i + 1) = RTrim(Mid(Zeile, LastPos, FeldLaenge))
                LastPos = LastPos + FeldLaenge
            Next i
            If Len(m_Datanorm.m_Zeile) <> 128 Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Counts the line and checks it. Unless CheckOnly is set, it binds Felder(1) through
        ''' Felder(m_Satz.Length) to the parameters in order, sending empty strings as DBNull.
        ''' Subclasses that map fields differently define their own Insert with the same signature.
        ''' </summary>
        Public Overloads Sub Insert(ByVal SatzNr As Integer, ByVal AnzFelder As Integer, ByVal Felder() As String)
            m_AnzZeilen = m_AnzZeilen + 1
            If CheckFelder(SatzNr, AnzFelder, Felder) = False Then Exit Sub
            If m_Datanorm.CheckOnly Then Exit Sub
            Dim Params As SqlParameterCollection = m_cmd.Parameters
            Dim i As Integer
            For i = 1 To m_Satz.Length
                If Felder(i) = "" Then
                    Params(i - 1).Value = DBNull.Value
                Else
                    Params(i - 1).Value = Felder(i)
                End If
            Next
            m_cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Appends this handler's line and error counts to Msg on a new line, skipping handlers
        ''' that saw neither; Close calls it once per handler.
        ''' </summary>
        Public Sub AnzahlMsg(ByRef Msg As String)
            If m_AnzZeilen = 0 And m_AnzFehler = 0 Then Exit Sub

            Dim KompletteMsg As String = m_SatzName & "-Sätze: " & Me.m_AnzZeilen & " Zeilen eingelesen."
            If m_AnzFehler > 0 Then KompletteMsg = KompletteMsg & " " & m_AnzFehler & " Fehler."
            Msg = Msg & vbNewLine & KompletteMsg
        End Sub
    End Class

    ''' <summary>
    ''' Handler for A records (layout 2), writing DataHauptSatz_1 through the inherited Insert.
    ''' </summary>
    Public Class DataHauptSatz1
        Inherits DataNormBasis
        ''' <summary>
        ''' Follows the base order: load the layout and reset counts, attach the shared connection,
        ''' truncate if requested, then prepare the INSERT with thirteen parameters in field order.
        ''' </summary>
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 2, "A")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataHauptSatz_1"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataHauptSatz_1 " &
                                  "(SatzKennZeichen, VerarbeitungsKz, Artikelnummer, TextKz, " &
                                  "KurzText1, KurzText2, " &
                                  "PreisKz, PreisEinheit, MengenEinheit, Preis, " &
                                  "RabattGruppe, WarenHauptGruppe, " &
                                  "LangtextSchlüssel)" &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @Artikelnummer, @TextKz, " &
                                  "@KurzText1, @KurzText2, " &
                                  "@PreisKz, @PreisEinheit, @MengenEinheit, @Preis, " &
                                  "@RabattGruppe, @WarenHauptGruppe, " &
                                  "@LangtextSchlüssel)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Artikelnummer", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@TextKz", Data.SqlDbType.VarChar, 50)
            m_cmd.Parameters.Add("@KurzText1", Data.SqlDbType.VarChar, 40)
            m_cmd.Parameters.Add("@KurzText2", Data.SqlDbType.VarChar, 40)
            m_cmd.Parameters.Add("@PreisKz", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@PreisEinheit", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@MengenEinheit", Data.SqlDbType.VarChar, 4)
            m_cmd.Parameters.Add("@Preis", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@RabattGruppe", Data.SqlDbType.VarChar, 4)
            m_cmd.Parameters.Add("@WarenHauptGruppe", Data.SqlDbType.VarChar, 3)
            m_cmd.Parameters.Add("@LangtextSchlüssel", Data.SqlDbType.VarChar, 8)
        End Sub
    End Class

    ''' <summary>
    ''' Handler for B records (layout 3), writing DataHauptSatz_2 with sixteen positional parameters
    ''' through the inherited Insert.
    ''' </summary>
    Public Class DataHauptSatz2
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            MyBase.Open(DN, 3, "B")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataHauptSatz_2"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataHauptSatz_2 " &
                                  "(SatzKennZeichen, VerarbeitungsKz, Artikelnummer, MatchCode, " &
                                  "AlternativeArtikelNr, KatalogSeite, " &
                                  "CU, CU_Kz, Cu_Gewicht, " &
                                  "EuroArtikelNr, AnbindungsNr, " &
                                  "WarenGruppe, KostenArt, VerpackungsMenge, " &
                                  "RevKürzel, RevNummer)" &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @Artikelnummer, @MatchCode, " &
                                  "@AlternativeArtikelNr, @KatalogSeite, " &
                                  "@CU, @CU_Kz, @Cu_Gewicht, " &
                                  "@EuroArtikelNr, @AnbindungsNr, " &
                                  "@WarenGruppe, @KostenArt, @VerpackungsMenge, " &
                                  "@RevKürzel, @RevNummer)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Artikelnummer", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@MatchCode", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@AlternativeArtikelNr", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@KatalogSeite", Data.SqlDbType.VarChar, 6)
            m_cmd.Parameters.Add("@CU", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@CU_Kz", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@CU_Gewicht", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@EuroArtikelNr", Data.SqlDbType.VarChar, 13)
            m_cmd.Parameters.Add("@AnbindungsNr", Data.SqlDbType.VarChar, 12)
            m_cmd.Parameters.Add("@WarenGruppe", Data.SqlDbType.VarChar, 10)
            m_cmd.Parameters.Add("@KostenArt", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@VerpackungsMenge", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@RevKürzel", Data.SqlDbType.VarChar, 4)
            m_cmd.Parameters.Add("@RevNummer", Data.SqlDbType.VarChar, 17)
        End Sub
    End Class

    ''' <summary>
    ''' Handler for both T and E records (layout 4), stored in DataTexte with ten positional
    ''' parameters.
    ''' </summary>
    Public Class DataTexte
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 4, "T/E")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataTexte"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataTexte " &
                                  "(SatzKennZeichen, VerarbeitungsKz, TextNummer, " &
                                  "Filler_1, ZeilenNummer_1, Filler_2, Text_1, " &
                                  "ZeilenNummer_2, Filler_3, Text_2) " &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @TextNummer, " &
                                  "@Filler_1, @ZeilenNummer_1, @Filler_2, @Text_1, " &
                                  "@ZeilenNummer_2, @Filler_3, @Text_2)"

            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Textnummer", Data.SqlDbType.VarChar, 8)
            m_cmd.Parameters.Add("@Filler_1", Data.SqlDbType.VarChar, 7)
            m_cmd.Parameters.Add("@ZeilenNummer_1", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@Filler_2", Data.SqlDbType.VarChar, 9)
            m_cmd.Parameters.Add("@Text_1", Data.SqlDbType.VarChar, 40)
            m_cmd.Parameters.Add("@ZeilenNummer_2", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@Filler_3", Data.SqlDbType.VarChar, 9)
            m_cmd.Parameters.Add("@Text_2", Data.SqlDbType.VarChar, 40)
        End Sub
    End Class

    ''' <summary>
    ''' Handler for D records (layout 5), writing DataDimension with eleven positional parameters.
    ''' </summary>
    Public Class DataDimension
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 5, "D")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataDimension"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO Datadimension " &
                                  "(SatzKennZeichen, VerarbeitungsKz, Artikelnummer, ZeilenNummer_1, " &
                                  "UnterKenn, LangTextNummer_1, DimensionsText_1, " &
                                  "ZeilenNummer_2, KennZeichen, LangTextNummer_2, DimensionsText_2) " &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @Artikelnummer, @ZeilenNummer_1, " &
                                  "@UnterKenn, @LangTextNummer_1, @DimensionsText_1, " &
                                  "@ZeilenNummer_2, @KennZeichen, @LangTextNummer_2, @DimensionsText_2)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@ArtikelNummer", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@ZeilenNummer_1", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@UnterKenn", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@LangTextNummer_1", Data.SqlDbType.VarChar, 8)
            m_cmd.Parameters.Add("@DimensionsText_1", Data.SqlDbType.VarChar, 40)
            m_cmd.Parameters.Add("@ZeilenNummer_2", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@KennZeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@LangTextNummer_2", Data.SqlDbType.VarChar, 8)
            m_cmd.Parameters.Add("@DimensionsText_2", Data.SqlDbType.VarChar, 40)
        End Sub
    End Class
    ''' <summary>
    ''' Handler for C records (layout 7). Every C line is sliced here, but only ARBEIT-1 lines reach
    ''' Insert and DataLeistungArbeit.
    ''' </summary>
    Public Class DataLeistung
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 7, "C;ARBEIT-1")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataLeistungArbeit"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataLeistungArbeit " &
                                  "(SatzKennZeichen, VerarbeitungsKz, KennZeichen, " &
                                  "ArtikelNummer, Merker2, Merker3, Zeit) " &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @KennZeichen, " &
                                   "@ArtikelNummer, @Merker2, @Merker3, @Zeit)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Kennzeichen", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@ArtikelNummer", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@Merker2", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@Merker3", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@Zeit", Data.SqlDbType.Float)
        End Sub
        ''' <summary>
        ''' Same as the base Insert, except that the seventh field is rescaled before binding,
        ''' depending on the sixth.
        ''' </summary>
        Public Overloads Sub Insert(ByVal SatzNr As Integer, ByVal AnzFelder As Integer, ByVal Felder() As String)
            m_AnzZeilen = m_AnzZeilen + 1
            If CheckFelder(SatzNr, AnzFelder, Felder) = False Then Exit Sub
            If m_Datanorm.CheckOnly Then Exit Sub
            Dim Params As SqlParameterCollection = m_cmd.Parameters
            Dim i As Integer
            For i = 1 To m_Satz.Length
                If Felder(i) = "" Then
                    Params(i - 1).Value = DBNull.Value
                Else
                    ' If Felder(6) is "1", Felder(7) is multiplied by 0.6, otherwise divided by
                    ' 10, so "150" becomes 90 or 15. It starts from the value CheckFelder left, so
                    ' any type 3 or 4 scaling has already happened.
                    If i = 7 Then
                        If Felder(6) = "1" Then
                            Params(i - 1).Value = Convert.ToString(Convert.ToDouble(Felder(7)) * 0.6)
                        Else
                            Params(i - 1).Value = Convert.ToString(Convert.ToDouble(Felder(7)) / 10.0)
                        End If
                    Else
                        Params(i - 1).Value = Felder(i)
                    End If
                End If
            Next
            m_cmd.ExecuteNonQuery()
        End Sub
    End Class
    ''' <summary>
    ''' Handler for P records (layout 8): one line can carry up to three price blocks, each written
    ''' as its own DataPreisAenderung row.
    ''' </summary>
    Public Class DataPreis
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 8, "P")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataPreisAenderung"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataPreisAenderung " &
                                  "(SatzKennZeichen, VerarbeitungsKz, ArtikelNummer, " &
                                   "PreisKz_1, Preis_1, " &
                                   "RabattKz_1, Rabatt_1, " &
                                   "RabattKz_2, Rabatt_2, " &
                                   "RabattKz_3, Rabatt_3) " &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @ArtikelNummer, " &
                                   "@PreisKz_1, @Preis_1, " &
                                   "@RabattKz_1, @Rabatt_1, " &
                                   "@RabattKz_2, @Rabatt_2, " &
                                   "@RabattKz_3, @Rabatt_3)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@ArtikelNummer", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@PreisKz_1", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@Preis_1", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@RabattKz_1", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@Rabatt_1", Data.SqlDbType.VarChar, 4)
            m_cmd.Parameters.Add("@RabattKz_2", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@Rabatt_2", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@RabattKz_3", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@Rabatt_3", Data.SqlDbType.Float)
        End Sub
        Public Overloads Sub Insert(ByVal SatzNr As Integer, ByVal AnzFelder As Integer, ByVal Felder() As String)
            m_AnzZeilen = m_AnzZeilen + 1
            If CheckFelder(SatzNr, AnzFelder, Felder) = False Then Exit Sub
            If m_Datanorm.CheckOnly Then Exit Sub
            Dim Params As SqlParameterCollection = m_cmd.Parameters
            Dim i As Integer
            If Felder(5) <> "" Then
                For i = 0 To 10
                    If Felder(i + 1) = "" Then
                        Params(i).Value = DBNull.Value
                    Else
                        Params(i).Value = Felder(i + 1)
                    End If
                Next i
                m_cmd.ExecuteNonQuery()
            End If
            ' Second block: Felder(12) to Felder(20) go to parameters 2 to 10, tested on
            ' Felder(14).
            If Felder(14) <> "" Then
                Params(0).Value = Felder(1)
                Params(1).Value = Felder(2)
                For i = 2 To 10
                    If Felder(i + 10) = "" Then
                        Params(i).Value = DBNull.Value
                    Else
                        Params(i).Value = Felder(i + 10)
                    End If
                Next i
                m_cmd.ExecuteNonQuery()
            End If
            ' Third block: Felder(21) to Felder(29) go to parameters 2 to 10, tested on
            ' Felder(23).
            If Felder(23) <> "" Then
                Params(0).Value = Felder(1)
                Params(1).Value = Felder(2)
                For i = 2 To 10
                    If Felder(i + 19) = "" Then
                        Params(i).Value = DBNull.Value
                    Else
                        Params(i).Value = Felder(i + 19)
                    End If
                Next i
                m_cmd.ExecuteNonQuery()
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Handler for R records (layout 9), writing DataRabatt with six positional parameters through
    ''' the inherited Insert.
    ''' </summary>
    Public Class DataRabatt
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 9, "R")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataRabatt"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataRabatt " &
                                  "(SatzKennZeichen, Filler1, RabattGruppe, " &
                                   "RabattKennZeichen, Rabatt, " &
                                   "Bezeichnung) " &
                                  "VALUES (@SatzKennZeichen, @Filler1, @RabattGruppe, " &
                                   "@RabattKennZeichen, @Rabatt, " &
                                   "@Bezeichnung)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Filler1", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@RabattGruppe", Data.SqlDbType.VarChar, 4)
            m_cmd.Parameters.Add("@RabattKennZeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Rabatt", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@Bezeichnung", Data.SqlDbType.VarChar, 40)
        End Sub
    End Class

    ''' <summary>
    ''' Handler for S records whose Felder(5) is empty (layout 10), writing DataHauptWarenGruppe.
    ''' </summary>
    Public Class DataHauptWarengruppe
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 10, "S;Hauptwarengruppe")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataHauptWarenGruppe"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataHauptWarenGruppe " &
                                  "(SatzKennZeichen, Filler1, " &
                                   "HauptWarenGruppe, Bezeichnung) " &
                                  "VALUES (@SatzKennZeichen, @Filler1, " &
                                   "@HauptWarenGruppe, @Bezeichnung)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Filler1", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@HauptWarenGruppe", Data.SqlDbType.VarChar, 3)
            m_cmd.Parameters.Add("@Bezeichnung", Data.SqlDbType.VarChar, 40)
        End Sub
        ''' <summary>
        ''' Binds only Felder(1) to Felder(4) to the four parameters, although CheckFelder has
        ''' checked the whole layout.
        ''' </summary>
        Public Overloads Sub Insert(ByVal SatzNr As Integer, ByVal AnzFelder As Integer, ByVal Felder() As String)
            m_AnzZeilen = m_AnzZeilen + 1
            If CheckFelder(SatzNr, AnzFelder, Felder) = False Then Exit Sub
            If m_Datanorm.CheckOnly Then Exit Sub
            Dim Params As SqlParameterCollection = m_cmd.Parameters
            Dim i As Integer
            For i = 1 To 4
                If Felder(i) = "" Then
                    Params(i - 1).Value = DBNull.Value
                Else
                    Params(i - 1).Value = Felder(i)
                End If
            Next
            m_cmd.ExecuteNonQuery()
        End Sub
    End Class

    ''' <summary>
    ''' Handler for S records whose Felder(5) is filled (layout 11), writing DataWarenGruppe with
    ''' six positional parameters through the inherited Insert.
    ''' </summary>
    Public Class DataWarengruppe
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 11, "S;Warengruppe")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataWarenGruppe"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataWarenGruppe " &
                                  "(SatzKennZeichen, Filler1, " &
                                   "HauptWarenGruppe, Filler2, WarenGruppe, Bezeichnung) " &
                                  "VALUES (@SatzKennZeichen, @Filler1, " &
                                   "@HauptWarenGruppe, @Filler2, @WarenGruppe, @Bezeichnung)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Filler1", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@HauptWarenGruppe", Data.SqlDbType.VarChar, 3)
            m_cmd.Parameters.Add("@Filler2", Data.SqlDbType.VarChar, 40)
            m_cmd.Parameters.Add("@WarenGruppe", Data.SqlDbType.VarChar, 10)
            m_cmd.Parameters.Add("@Bezeichnung", Data.SqlDbType.VarChar, 40)
        End Sub
    End Class

    ''' <summary>
    ''' Handler for Z records (layout 12). It slices every Z line, but only those whose Felder(5) is
    ''' "4" reach Insert and DataStaffelRohZuAbschlag_2 with its ten positional parameters.
    ''' </summary>
    Public Class DataStaffelRohZuAbschlag_2
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 12, "Z;Rhostoffzu-/Abschlag")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataStaffelRohZuAbschlag_2"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataStaffelRohZuAbschlag_2 " &
                                  "(SatzKennZeichen, VerarbeitungsKz, ArtikelNummer, " &
                                   "LfdSatzNummer, BearbeitugsMerker, RohstoffMerker, " &
                                   "BezugsPreis, UmrechnungsFaktor_1, " &
                                   "Gewicht, UmrechnungsFaktor_2) " &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @ArtikelNummer, " &
                                   "@LfdSatzNummer, @BearbeitungsMerker, @RohstoffMerker, " &
                                   "@BezugsPreis, @UmrechnungsFaktor_1, " &
                                   "@Gewicht, @UmrechnungsFaktor_2)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@ArtikelNummer", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@LfdSatzNummer", Data.SqlDbType.SmallInt)
            m_cmd.Parameters.Add("@BearbeitungsMerker", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@RohstoffMerker", Data.SqlDbType.VarChar, 2)
            m_cmd.Parameters.Add("@BezugsPreis", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@UmrechnungsFaktor_1", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@Gewicht", Data.SqlDbType.Float)
            m_cmd.Parameters.Add("@UmrechnungsFaktor_2", Data.SqlDbType.Float)
        End Sub
    End Class

    ''' <summary>
    ''' Handler for J records (layout 13), writing DataSetSatz with ten positional parameters
    ''' through the inherited Insert.
    ''' </summary>
    Public Class DataSet
        Inherits DataNormBasis
        Public Overloads Sub Open(ByVal DN As Datanorm)
            Open(DN, 13, "J")
            m_cmd.Connection = DN.m_conn
            If DN.Truncate Then
                m_cmd.CommandText = "TRUNCATE TABLE DataSetSatz"
                m_cmd.ExecuteNonQuery()
            End If
            Const SQL As String = "INSERT INTO DataSetSatz " &
                                  "(SatzKennZeichen, VerarbeitungsKz, SetSatzNummer, " &
                                   "ZeilenNummer, SetMerker, MatchCode, [Text], " &
                                   "AufrufMerker, ArtikelNr, Menge) " &
                                  "VALUES (@SatzKennZeichen, @VerarbeitungsKz, @SetSatzNummer, " &
                                   "@ZeilenNummer, @SetMerker, @MatchCode, @Text, " &
                                   "@AufrufMerker, @ArtikelNr, @Menge)"
            m_cmd.CommandText = SQL
            m_cmd.Parameters.Add("@SatzKennzeichen", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@VerarbeitungsKz", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@SetSatzNummer", Data.SqlDbType.VarChar, 50)
            m_cmd.Parameters.Add("@ZeilenNummer", Data.SqlDbType.TinyInt)
            m_cmd.Parameters.Add("@SetMerker", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@Matchcode", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@Text", Data.SqlDbType.VarChar, 28)
            m_cmd.Parameters.Add("@AufrufMerker", Data.SqlDbType.VarChar, 1)
            m_cmd.Parameters.Add("@ArtikelNr", Data.SqlDbType.VarChar, 15)
            m_cmd.Parameters.Add("@Menge", Data.SqlDbType.Float)
        End Sub
    End Class

    ''' <summary>
    ''' One layout row from Datanorm_Struktur. Länge is both the column width for version 3 slicing
    ''' and the maximum text length checked in either version.
    ''' </summary>
    Public Structure Feld
        Public FeldNr As String
        ''' <summary>
        ''' 1 is text with no further check, 2 is numeric, 3 is numeric divided by 100 and 4 is
        ''' numeric divided by 1000.
        ''' </summary>
        Public DatenTyp As Integer
        Public Länge As Integer
        Public Bezeichnung As String
        Public DefaultWert As String
    End Structure

#End Region
End Class
