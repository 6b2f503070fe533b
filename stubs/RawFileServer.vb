' Stand-in for the public raw-file server from which EldaDor downloads its six COVID-19 CSV time
' series (world: confirmed, deaths, recovered; Italy: national, regions, provinces). It stores no
' data: every file is computed from a growth curve per place, with parameters that differ from
' place to place, in the layouts of the real files. It answers GET for exactly the six paths of
' Form1's addresses, and 404 for anything else.
' Usage: mono RawFileServer.exe [address]   (default http://127.0.0.1:8765/)

Public Module RawFileServer

    Const WorldPath As String = "/CSSEGISandData/COVID-19/master/csse_covid_19_data/csse_covid_19_time_series/time_series_covid19_"
    Const ItalyPath As String = "/pcm-dpc/COVID-19/master/"
    ''' <summary>
    ''' The published time series grow by a column each day and hold far more days than the fixed
    ''' 100 world days and 80 Italian days produced here.
    ''' </summary>
    Const WorldDays As Integer = 100
    Const ItalyDays As Integer = 80
    ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ' Nation, then its provinces or states; a nation without them has one row with an empty province.
    ReadOnly Nations()() As String = {
        New String() {"Afghanistan"}, New String() {"Argentina"},
        New String() {"Australia", "New South Wales", "Queensland", "Victoria"},
        New String() {"Austria"}, New String() {"Bangladesh"}, New String() {"Belarus"},
        New String() {"Belgium"}, New String() {"Bolivia"}, New String() {"Brazil"},
        New String() {"Canada", "Alberta", "British Columbia", "Ontario", "Quebec"},
        New String() {"Chile"}, New String() {"China", "Beijing", "Guangdong", "Hubei", "Shanghai"},
        New String() {"Colombia"}, New String() {"Denmark"}, New String() {"Egypt"},
        New String() {"France"}, New String() {"Germany"}, New String() {"India"},
        New String() {"Indonesia"}, New String() {"Iran"}, New String() {"Ireland"},
        New String() {"Israel"}, New String() {"Italy"}, New String() {"Japan"},
        New String() {"Korea, South"}, New String() {"Mexico"}, New String() {"Netherlands"},
        New String() {"Pakistan"}, New String() {"Peru"}, New String() {"Philippines"},
        New String() {"Poland"}, New String() {"Portugal"}, New String() {"Romania"},
        New String() {"Russia"}, New String() {"Spain"}, New String() {"Sweden"},
        New String() {"Switzerland"}, New String() {"Turkey"}, New String() {"US"},
        New String() {"United Kingdom"}}

    ' Region code, region name, then code, name and abbreviation of each of its provinces.
    ReadOnly Regions()() As String = {
        New String() {"01", "Piemonte", "001", "Torino", "TO", "002", "Vercelli", "VC", "003", "Novara", "NO"},
        New String() {"02", "Valle d'Aosta", "007", "Aosta", "AO"},
        New String() {"03", "Lombardia", "012", "Varese", "VA", "015", "Milano", "MI", "016", "Bergamo", "BG", "017", "Brescia", "BS"},
        New String() {"05", "Veneto", "023", "Verona", "VR", "027", "Venezia", "VE", "028", "Padova", "PD"},
        New String() {"06", "Friuli Venezia Giulia", "030", "Udine", "UD", "032", "Trieste", "TS"},
        New String() {"07", "Liguria", "010", "Genova", "GE"},
        New String() {"08", "Emilia-Romagna", "034", "Parma", "PR", "037", "Bologna", "BO"},
        New String() {"09", "Toscana", "048", "Firenze", "FI", "050", "Pisa", "PI"},
        New String() {"10", "Umbria", "054", "Perugia", "PG"},
        New String() {"11", "Marche", "042", "Ancona", "AN"},
        New String() {"12", "Lazio", "058", "Roma", "RM", "059", "Latina", "LT"},
        New String() {"13", "Abruzzo", "066", "L'Aquila", "AQ"},
        New String() {"14", "Molise", "070", "Campobasso", "CB"},
        New String() {"15", "Campania", "063", "Napoli", "NA", "065", "Salerno", "SA"},
        New String() {"16", "Puglia", "072", "Bari", "BA", "075", "Lecce", "LE"},
        New String() {"17", "Basilicata", "076", "Potenza", "PZ"},
        New String() {"18", "Calabria", "079", "Catanzaro", "CZ"},
        New String() {"19", "Sicilia", "082", "Palermo", "PA", "087", "Catania", "CT"},
        New String() {"20", "Sardegna", "092", "Cagliari", "CA"},
        New String() {"21", "P.A. Bolzano", "021", "Bolzano", "BZ"},
        New String() {"22", "P.A. Trento", "022", "Trento", "TN"}}

    ' Cumulative cases of place p on day d: a logistic curve whose size, rate and midpoint depend on p.
    Function Cases(p As Integer, d As Integer) As Long
        Dim size As Double = 5000 + ((p * 7919) Mod 97) * 3000
        Dim rate As Double = 0.08 + (p Mod 7) * 0.02
        Dim middle As Double = 30 + (p * 13) Mod 50
        Return CLng(Math.Round(size / (1 + Math.Exp(-rate * (d - middle)))))
    End Function

    Function Deaths(p As Integer, d As Integer) As Long
        Return CLng(Math.Round(Cases(p, d - 7) * (0.01 + (p Mod 5) * 0.015)))
    End Function

    Function Recovered(p As Integer, d As Integer) As Long
        Return CLng(Math.Round(Cases(p, d - 14) * 0.8))
    End Function

    ' kind: 0 confirmed, 1 deaths, 2 recovered
    Function WorldFile(kind As Integer) As String
        Dim sb As New Text.StringBuilder("Province/State,Country/Region,Lat,Long")
        For d As Integer = 0 To WorldDays - 1
            Dim day As Date = New Date(2020, 1, 22).AddDays(d)
            sb.Append("," & day.Month & "/" & day.Day & "/" & day.ToString("yy", Inv))
        Next
        sb.Append(vbCrLf)
        Dim p As Integer = 0
        For Each nation In Nations
            Dim name As String = If(nation(0).Contains(","), """" & nation(0) & """", nation(0))
            For Each province In If(nation.Length = 1, {""}, nation.Skip(1))
                ' Latitude and longitude are derived from the row index p, unlike the published
                ' file, where each row carries the place's own coordinates; the Italian files do
                ' the same through Coordinates.
                sb.Append(province & "," & name & "," & (60 - p * 2.5).ToString("0.0###", Inv) & "," & (p * 8.5 - 150).ToString("0.0###", Inv))
                For d As Integer = 0 To WorldDays - 1
                    sb.Append("," & {Cases(p, d), Deaths(p, d), Recovered(p, d)}(kind))
                Next
                sb.Append(vbCrLf)
                p += 1
            Next
        Next
        Return sb.ToString
    End Function

    ' Italian values of place p on day d, from ricoverati_con_sintomi to casi_testati.
    Function ItalyValues(p As Integer, d As Integer) As Long()
        Dim casi As Long = Cases(p, d), morti As Long = Deaths(p, d), guariti As Long = Recovered(p, d)
        Dim positivi As Long = casi - morti - guariti
        Dim positiviIeri As Long = Cases(p, d - 1) - Deaths(p, d - 1) - Recovered(p, d - 1)
        Dim ricoverati As Long = positivi * 15 \ 100, terapia As Long = positivi * 3 \ 100
        Return {ricoverati, terapia, ricoverati + terapia, positivi - ricoverati - terapia, positivi,
                positivi - positiviIeri, casi - Cases(p, d - 1), guariti, morti, casi * 7 \ 10,
                casi - casi * 7 \ 10, casi, casi * 12 + 500 * (d + 1), casi * 8 + 300 * (d + 1)}
    End Function

    ' file: 0 national, 1 regions, 2 provinces
    Function ItalyFile(file As Integer) As String
        Dim sb As New Text.StringBuilder
        Select Case file
            Case 0 : sb.Append("data,stato")
            Case 1 : sb.Append("data,stato,codice_regione,denominazione_regione,lat,long")
            Case 2 : sb.Append("data,stato,codice_regione,denominazione_regione,codice_provincia,denominazione_provincia,sigla_provincia,lat,long,totale_casi,note" & vbCrLf)
        End Select
        If file < 2 Then sb.Append(",ricoverati_con_sintomi,terapia_intensiva,totale_ospedalizzati,isolamento_domiciliare,totale_positivi,variazione_totale_positivi,nuovi_positivi,dimessi_guariti,deceduti,casi_da_sospetto_diagnostico,casi_da_screening,totale_casi,tamponi,casi_testati,note" & vbCrLf)
        For d As Integer = 0 To ItalyDays - 1
            Dim data As String = New Date(2020, 2, 24).AddDays(d).ToString("yyyy-MM-dd", Inv) & "T18:00:00,ITA"
            Dim nation(13) As Long
            For r As Integer = 0 To Regions.Length - 1
                Dim reg() As String = Regions(r)
                Dim values() As Long = ItalyValues(100 + r, d)
                Dim place As String = data & "," & reg(0) & "," & reg(1)
                For i As Integer = 0 To 13
                    nation(i) += values(i)
                Next
                If file = 1 Then sb.Append(place & "," & Coordinates(r) & "," & String.Join(",", values) & "," & vbCrLf)
                If file = 2 Then
                    ' The region's cases are shared among its provinces, by weights 1, 2, 3...
                    Dim count As Integer = (reg.Length - 2) \ 3
                    ' Only the few provinces listed in Regions get rows here, while the published
                    ' province file has rows for every province of each region.
                    For k As Integer = 0 To count - 1
                        Dim share As Long = values(11) * (k + 1) * 2 \ (count * (count + 1))
                        sb.Append(place & "," & reg(2 + 3 * k) & "," & reg(3 + 3 * k) & "," & reg(4 + 3 * k) & "," & Coordinates(r + k) & "," & share & "," & vbCrLf)
                    Next
                End If
            Next
            If file = 0 Then sb.Append(data & "," & String.Join(",", nation) & "," & vbCrLf)
        Next
        Return sb.ToString
    End Function

    Function Coordinates(r As Integer) As String
        Return (46.5 - r * 0.45).ToString("0.0###", Inv) & "," & (7.5 + r * 0.4).ToString("0.0###", Inv)
    End Function

    ' The six files, by their path after the host.
    Public Function Files() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {WorldPath & "confirmed_global.csv", WorldFile(0)},
            {WorldPath & "deaths_global.csv", WorldFile(1)},
            {WorldPath & "recovered_global.csv", WorldFile(2)},
            {ItalyPath & "dati-andamento-nazionale/dpc-covid19-ita-andamento-nazionale.csv", ItalyFile(0)},
            {ItalyPath & "dati-regioni/dpc-covid19-ita-regioni.csv", ItalyFile(1)},
            {ItalyPath & "dati-province/dpc-covid19-ita-province.csv", ItalyFile(2)}}
    End Function

    ' Answers requests on the address until the process ends.
    Public Sub Serve(address As String)
        Dim content As Dictionary(Of String, String) = Files()
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add(address)
        listener.Start()
        Do
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim body As String = Nothing
            If context.Request.HttpMethod = "GET" AndAlso content.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(body)
                context.Response.ContentType = "text/csv; charset=utf-8"
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub

    Sub Main(args() As String)
        Dim address As String = If(args.Length > 0, args(0), "http://127.0.0.1:8765/")
        Console.WriteLine("RawFileServer on " & address)
        Serve(address)
    End Sub

End Module
