Imports System.IO
Imports System.Runtime.InteropServices

Module Module_Utils

    ''' <summary>
    ''' Only LF is trimmed, so a CR before it stays: "a" &amp; vbCrLf becomes "a" &amp; vbCr.
    ''' </summary>
    Dim TrimCharsLineFeed() As Char = {vbLf}

    ''' <summary>
    ''' Keys are trimmed and lowercased. Abitanti checks these entries before its built-in table.
    ''' </summary>
    Dim PopulationData As New Dictionary(Of String, Single)

    ''' <summary>
    ''' Numbers are written with a decimal point, the way Val reads them back.
    ''' </summary>
    Friend GCI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Off while the combos are filled from code, so that their handlers do nothing.
    ''' </summary>
    Friend EventsAreEnabled As Boolean = False

    ''' <summary>
    ''' Base address asked in place of https://raw.githubusercontent.com. Empty: the addresses stay
    ''' as written. Kept in EldaDor.ini.
    ''' </summary>
    Friend DataServer As String = ""

#Region "String Utils"

    ' Se nella stringa trova delle stringhe di testo racchiuse da quote
    ' le scorre per identificare le virgole all'interno di esse.
    ' Queste virgole vengono poi rimpiazzate con uno spazio, per evitare
    ' problemi nello split della stringa
    Friend Function ReplaceCommaInsideQuotes(ByVal str As String) As String
        Dim result As String = ""
        Dim areInsideQuote As Boolean = False
        Dim c As Char

        ' The quote characters are dropped from the result, so a,"b,c",d becomes a,b c,d. An
        ' unmatched quote makes every later comma a space.
        For Each c In str
            Select Case c
                Case """"c
                    areInsideQuote = Not areInsideQuote
                Case ","c
                    If areInsideQuote Then
                        result &= " "
                    Else
                        result &= ","
                    End If
                Case Else
                    result &= c
            End Select
        Next
        Return result
    End Function

    ' Trova l'indice del datatype specificato nella riga del file csv
    Friend Function FindIndex(ByVal line As String, ByVal datatype As String) As Integer
        Dim Arr() As String = line.Split(","c)
        For i = 0 To Arr.Length - 1
            If Arr(i) = datatype Then
                Return i
            End If
        Next
        Return -1
    End Function

    Friend Function RemoveLastLineFeed(ByVal str As String) As String
        ' Every trailing LF goes, not just the last one.
        Return str.TrimEnd(TrimCharsLineFeed)
    End Function

#End Region

#Region "Application"

    ' Titolo e versione del programma, letti dall'assembly
    Friend Function AppTitleAndVersion(ByVal ShowBuildAndRevision As Boolean) As String
        Dim v As Version = My.Application.Info.Version
        If ShowBuildAndRevision Then Return My.Application.Info.Title & " " & v.ToString
        Return My.Application.Info.Title & " " & v.ToString(2)
    End Function

    ' Permette ai download https di usare TLS 1.2
    Friend Sub SetSecurityControlType()
        Net.ServicePointManager.SecurityProtocol = Net.ServicePointManager.SecurityProtocol Or Net.SecurityProtocolType.Tls12
    End Sub

    ' Scarica il testo di un file, "" se il download non riesce
    Friend Function DownloadStringFromURL(ByVal url As String) As String
        If DataServer <> "" Then url = url.Replace("https://raw.githubusercontent.com", DataServer.TrimEnd("/"c))
        Try
            Using wc As New Net.WebClient
                wc.Encoding = Text.Encoding.UTF8
                Return wc.DownloadString(url)
            End Using
        Catch
            Return ""
        End Try
    End Function

    ' Legge le scelte dell'utente, una riga Key=Value ciascuna.
    ' File o chiave mancanti lasciano il valore com'è.
    Friend Sub Load_INI()
        Dim fileName = Application.StartupPath & "\" & "EldaDor.ini"
        If Not My.Computer.FileSystem.FileExists(fileName) Then Return
        Dim lines() As String = IO.File.ReadAllLines(fileName)
        For Each line In lines
            Dim i As Integer = line.IndexOf("="c)
            If i < 1 Then Continue For
            Dim value As String = line.Substring(i + 1)
            Select Case line.Substring(0, i)
                Case "SelectedDataOrigin" : [Enum].TryParse(value, Form1.SelectedDataOrigin)
                Case "SelectedRegion" : Form1.SelectedRegion = value
                Case "SelectedProvincia" : Form1.SelectedProvincia = value
                Case "SelectedDataType" : Form1.SelectedDataType = value
                Case "DisabledNations" : Form1.DisabledNations = New List(Of String)(value.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
                Case "DisabledItalianRegions" : Form1.DisabledItalianRegions = New List(Of String)(value.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
                Case "DataServer" : DataServer = value
            End Select
        Next
    End Sub

    ' Salva le scelte dell'utente accanto al programma
    Friend Sub Save_INI()
        Dim fileName = Application.StartupPath & "\" & "EldaDor.ini"
        IO.File.WriteAllLines(fileName, {
            "SelectedDataOrigin=" & Form1.SelectedDataOrigin.ToString,
            "SelectedRegion=" & Form1.SelectedRegion,
            "SelectedProvincia=" & Form1.SelectedProvincia,
            "SelectedDataType=" & Form1.SelectedDataType,
            "DisabledNations=" & String.Join(",", Form1.DisabledNations),
            "DisabledItalianRegions=" & String.Join(",", Form1.DisabledItalianRegions),
            "DataServer=" & DataServer})
    End Sub

#End Region

    ' Funzione per puntare alla linea specifica della Texbox
    ' posiziona il cursore sulla linea specificata, considerando che la prima linea è la Nº 1
    Friend Sub TextBox_ScrollToLine(txtBox As TextBox, lineNumber As Int32, SelectedCharsNumber As Int32)
        If lineNumber < 1 Then Return
        ' Lines outside 1 to Lines.Length are ignored rather than raising.
        If lineNumber > txtBox.Lines.Length Then Return

        txtBox.HideSelection = False   ' Mantiene evidenziata la riga selezionata anche se il focus non è nella TextBox
        txtBox.SelectionStart = txtBox.GetFirstCharIndexFromLine(lineNumber - 1)    ' La prima riga è la Nº 0
        ' The selection is capped at the line length, so it never spills into the next line.
        txtBox.SelectionLength = Math.Min(SelectedCharsNumber, txtBox.Lines(lineNumber - 1).Length)
        txtBox.ScrollToCaret()
    End Sub

    ' ----------------------------------------------
    ' Sorting della struttura Linereaded
    Friend Sub SortLinesArray_ByField_1(ByRef lines As String())
        Try
            Array.Sort(lines, AddressOf SortLinesArray_ByField_1_Comparer)
        Catch ex As Exception
            MessageBox.Show("Error while sorting LinesArray" & vbCrLf & ex.Message, "Message from EldaDor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the second field as text, not as a number, so "10" sorts before "9".
    ''' </summary>
    Private Function SortLinesArray_ByField_1_Comparer(x As String, y As String) As Integer
        Dim m1() As String = x.Split(","c)
        Dim m2() As String = y.Split(","c)
        ' Lines with fewer than two fields, such as a blank last line, sort after all the others.
        If m1.Length < 2 Then Return If(m2.Length < 2, 0, 1)
        If m2.Length < 2 Then Return -1
        If m1(1) = m2(1) Then Return 0
        If m1(1) > m2(1) Then Return 1
        Return -1
    End Function

    ' Init Bitmaps
    Friend Sub InitPictureboxImage(pbox As PictureBox)
        With pbox
            ' A Bitmap cannot be created with zero width or height, as happens with a minimized
            ' form.
            If .ClientSize.Width < 1 Or .ClientSize.Height < 1 Then Return

            ' The existing bitmap is kept while its size matches the client area, so earlier
            ' drawing survives.
            If .Image Is Nothing OrElse _
                .Image.Width <> .ClientSize.Width OrElse _
                .Image.Height <> .ClientSize.Height Then

                Dim oldImage As Image = .Image
                .Image = New Bitmap(.ClientRectangle.Width, .ClientRectangle.Height, Imaging.PixelFormat.Format24bppRgb)
                If oldImage IsNot Nothing Then oldImage.Dispose()
            End If
        End With
    End Sub

    ' Mette la prima lettera maiuscola
    ' Dataframe_aggiornamento --> Dataframe aggiornamento
    Friend Function UpperCaseInitial(s As String) As String
        s = s.Replace("_", " ")
        ' The rest of the string is lowercased, and an empty string stays empty.
        s = Left(s, 1).ToUpper & Mid(s.ToLower, 2)
        Return s
    End Function

    ' Carica i dati dei residenti
    Friend Sub LoadPopulationData()
        ' Clearing first makes a reload replace the old values. Without the file, only the
        ' built-in table is used.
        PopulationData.Clear()
        Dim fileName = Application.StartupPath & "\" & "Population.txt"
        If My.Computer.FileSystem.FileExists(fileName) Then
            Dim lines() As String = IO.File.ReadAllLines(fileName)
            Dim splitted() As String
            For Each line In lines
                splitted = line.Split(","c)
                ' Lines without exactly one comma, such as blank lines, are skipped.
                If splitted.Length = 2 Then
                    ' Val reads only a leading number with a period as the decimal mark, and gives
                    ' 0 for text.
                    ' A name listed again takes the later value.
                    PopulationData(splitted(0).Trim.ToLower) = Val(splitted(1).Trim)
                End If
            Next
        End If
    End Sub

    ' Restituisce la quantità di residenti della regione
    Friend Function Abitanti(ByVal RegionName As String) As Single
        Dim Result As Single
        ' File values override the built-in table, and the match ignores case.
        If PopulationData.TryGetValue(RegionName.ToLower, Result) Then Return Result

        Select Case RegionName.ToLower
            ' --- populations data from wikipedia (July 2020) ----
            Case "world" : Return 7_800_000_000
            Case "europe" : Return 446_824_580
            Case "afghanistan" : Return 37_172_384
            Case "argentina" : Return 44_494_504
            Case "austria" : Return 8_955_102
            Case "bangladesh" : Return 161_356_039
            Case "belarus" : Return 9_483_499
            Case "belgium" : Return 11_539_328
            Case "bolivia" : Return 11_353_142
            Case "brazil" : Return 211_049_519
            Case "canada" : Return 37_411_047
            Case "chile" : Return 18_952_038
            Case "china" : Return 1_433_783_686
            Case "colombia" : Return 49_648_685
            Case "denmark" : Return 5_793_636
            Case "dominican republic" : Return 10_627_165
            Case "ecuador" : Return 17_373_662
            Case "egypt" : Return 98_423_595
            Case "france" : Return 65_129_728
            Case "germany" : Return 83_517_045
            Case "india" : Return 1_366_417_754
            Case "indonesia" : Return 267_663_435
            Case "iran" : Return 82_913_906
            Case "ireland" : Return 4_882_495
            Case "israel" : Return 8_519_377
            Case "italy" : Return 60_100_076
            Case "japan" : Return 126_860_301
            Case "kuwait" : Return 4_137_309
            Case "mexico" : Return 127_575_529
            Case "netherlands" : Return 17_097_130
            Case "pakistan" : Return 216_565_318
            Case "panama" : Return 4_176_873
            Case "peru" : Return 32_510_453
            Case "philippines" : Return 106_651_922
            Case "poland" : Return 37_974_750
            Case "portugal" : Return 10_226_187
            Case "qatar" : Return 2_781_677
            Case "romania" : Return 19_466_144
            Case "russia" : Return 145_872_264
            Case "saudi arabia" : Return 34_268_528
            Case "singapore" : Return 5_804_337
            Case "south africa" : Return 57_779_622
            Case "spain" : Return 46_736_776
            Case "sweden" : Return 10_036_379
            Case "switzerland" : Return 8_591_365
            Case "turkey" : Return 83_429_615
            Case "ukraine" : Return 44_622_516
            Case "united arab emirates" : Return 9_630_959
            Case "united kingdom" : Return 67_530_172
            Case "us" : Return 329_064_917

            ' --- populations data from wikipedia (2020) ----
            Case "italia" : Return 60_359_546
            Case "abruzzo" : Return 1_311_580
            Case "basilicata" : Return 562_869
            Case "calabria" : Return 1_947_131
            Case "campania" : Return 5_801_692
            Case "emilia-romagna" : Return 4_459_477
            Case "friuli venezia giulia" : Return 1_215_220
            Case "lazio" : Return 5_879_082
            Case "liguria" : Return 1_550_640
            Case "lombardia" : Return 10_060_574
            Case "marche" : Return 1_525_271
            Case "molise" : Return 305_617
            Case "p.a. bolzano" : Return 533_050
            Case "p.a. trento" : Return 541_380
            Case "piemonte" : Return 4_356_406
            Case "puglia" : Return 4_029_053
            Case "sardegna" : Return 1_639_591
            Case "sicilia" : Return 4_999_891
            Case "toscana" : Return 3_729_641
            Case "umbria" : Return 882_015
            Case "valle d'aosta" : Return 125_666
            Case "veneto" : Return 4_905_854
            Case Else
                ' Any name not listed gets 100,000,000.
                Return 100_000_000
        End Select
    End Function

End Module
