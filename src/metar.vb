' Builds a French text bulletin for one airport from two report files, a METAR and a TAF, found
' under cheminCourant by the code given to the constructor. The constructor reads each file and
' cuts it to start at the station code, then appends the raw text. It then runs DecodeMETAR and
' DecodeTAF, which split the text into space-separated tokens and walk them through numbered
' phases such as station, time, wind, visibility, weather and clouds. Those phases use the
' Secteurs, Temps and TypeNuage lookups to turn codes into words. Everything lands in the shared
' Texte field, which MetarTaf returns, so the bulletin is complete once New has finished; when
' both files exist, AddHistorique moves the airport to the head of an XML history list. With
' Option Strict Off, strings are divided, multiplied and assigned numbers through implicit
' conversion throughout.
Option Strict Off
Imports System
Imports System.Math

''' <summary>
''' Each instance holds one bulletin; all the work happens in the constructor, and the object is
''' read afterwards only through MetarTaf.
''' </summary>
Public Class metar

    Private Structure LEMETAR
        Public Code As String
        Public Jour As Date
        Public Heure As Date
        Public Vent As Integer
        Public Secteur As Integer
        Public Orientation As String
        Public Rafale As Integer
        Public Secteur1 As Integer
        Public Secteur2 As Integer
        Public Temperature As Integer
        Public PointDeRosee As Integer
        Public Pression As Single
        Public Nuages As String
    End Structure

    ''' <summary>
    ''' French 16-point compass, so O is west. It is indexed by CInt(degrees / 22.5), the nearest
    ''' point: 270 gives 12, "O", 80 gives 4, "E", and 350 gives 16, the repeated "N".
    ''' </summary>
    Dim Secteurs() As String = {"N", "NNE", "NE", "ENE", "E", "ESE", _
        "SE", "SSE", "S", "SSO", "SO", "OSO", "O", _
        "ONO", "NO", "NNO", "N"}

    ''' <summary>
    ''' Accumulates the whole bulletin in order: raw METAR, raw TAF, the decoded METAR, the decoded
    ''' TAF, then a closing line.
    ''' </summary>
    Dim Texte As String = ""
    ''' <summary>
    ''' Raw METAR from the station code onward, with RMK and TEMPO moved to new lines; this changed
    ''' text is what DecodeMETAR parses.
    ''' </summary>
    Dim TexteMETAR As String = ""
    ''' <summary>
    ''' Raw TAF from the station code onward, handed unchanged to DecodeTAF.
    ''' </summary>
    Dim TexteTAF As String = ""
    ''' <summary>
    ''' Reused for the METAR path first, then for the TAF path.
    ''' </summary>
    Dim Fichier As String
    Dim monStreamReader As System.IO.StreamReader
    ''' <summary>
    ''' Both flags start True and are cleared when the matching file is missing; each gates its own
    ''' decode, and the two together gate the history update.
    ''' </summary>
    Dim TafOK As Boolean = True
    Dim MetarOK As Boolean = True

    ''' <summary>
    ''' Returns the bulletin assembled in New; with no As clause, the property is typed Object.
    ''' </summary>
    ReadOnly Property MetarTaf()
        Get
            Return Texte
        End Get
    End Property

    ''' <summary>
    ''' Turns a TAF into French text line by line, scanning each line with j as the token index and
    ''' NumeroParam as the phase: 1 station, 2 issue time, 3 validity period, 4 wind, 5 wind range,
    ''' 6 visibility, 7 weather, 8 clouds, 9 TX/TN temperatures. A phase advances when its token is
    ''' found. Some phases step j back before advancing so the next phase re-reads the same token,
    ''' and phases 2 and 3 skip tokens that do not fit. Any exception discards all text produced so
    ''' far and returns the error line.
    ''' </summary>
    Private Function DecodeTAF(ByVal ChaineTAF As String) As String
        Dim ResultString As String
        Dim NumeroParam, i As Int32
        Dim Sequence() As String
        Dim Lignes() As String
        Dim j As Integer
        Dim ElementMeteo As String
        Try
            ' The header is added only when "TAF" appears nowhere in the text. It fills token 0 of
            ' the first line, which the loop skips because j is raised before each read. AUTO is
            ' removed only in that branch.
            If InStr(ChaineTAF, "TAF") > 0 Then

            Else
                ChaineTAF = "TAF " & ChaineTAF.Replace("AUTO ", "")
            End If

            ResultString = ""
            Dim Tampon As String
            Tampon = ""
            j = 0
            NumeroParam = 1
            ' Lines are split on line feed alone; each line restarts at phase 1 with j = 0 unless
            ' its first word selects a later phase.
            Lignes = ChaineTAF.Split(New Char() {vbLf})
            For i = 0 To Lignes.Length - 1
                j = 0
                NumeroParam = 1
                ' Trim lets indented change lines be recognised by their first word at position 1.
                ChaineTAF = Trim(Lignes(i))
                ' TEMPO and BECMG lines start at the period phase; their keyword is token 0 and is
                ' skipped just like the header.
                If InStr(ChaineTAF, "TEMPO") = 1 Then
                    ResultString = ResultString + vbCrLf & "Temporairement "
                    NumeroParam = 3
                ElseIf InStr(ChaineTAF, "BECMG") = 1 Then
                    ResultString = ResultString + vbCrLf & "Evolution "
                    NumeroParam = 3
                ElseIf InStr(ChaineTAF, "FM") = 1 Then
                    ResultString = ResultString & vbCrLf
                    j = j - 1
                    NumeroParam = 3
                End If
                Sequence = ChaineTAF.Split(New Char() {" "})
                ' The loop stops once the phase passes 10 or the last token has been read, since j
                ' is raised before each read; a single-token line is never scanned. No phase here
                ' moves past 10, so once phase 9 advances, the remaining tokens of the line are
                ' read with no output.
                Do Until NumeroParam > 10 Or j > UBound(Sequence) - 1
                    j = j + 1
                    ElementMeteo = Sequence(j)
                    Select Case NumeroParam
                        Case 1
                            ' A line is abandoned when its first read token is not four characters
                            ' long; lines not starting with TEMPO, BECMG or FM therefore need the
                            ' station code as their second word.
                            If Len(ElementMeteo) = 4 Then
                                NumeroParam = NumeroParam + 1
                            Else
                                Exit Do
                            End If
                        Case 2
                            If Len(ElementMeteo) = 7 And Mid(ElementMeteo, Len(ElementMeteo)) = "Z" Then
                                ' "121100Z" gives day 12 at 11h00. DateSerial takes the year and
                                ' month from the local clock and rolls a day past the month's end
                                ' forward, so day 31 read in a 30-day month becomes the 1st of the
                                ' next. Non-matching tokens are skipped while phase 2 waits.
                                ResultString = ResultString + "Evolutions définies le " & CStr(DateSerial(Year(Now), Month(Now), CInt(Mid(ElementMeteo, 1, 2))))
                                ResultString = ResultString & " à " & Mid(ElementMeteo, 3, 2) & "h" & Mid(ElementMeteo, 5, 2) & vbCrLf & "pour la période "
                                NumeroParam = NumeroParam + 1
                            End If
                        Case 3
                            ' "FM121500" (8 characters) gives from day 12 at 15h00. A 6-character
                            ' token uses the pairs at positions 3 and 5, so "121218" gives "entre
                            ' 12h et 18 h". "1212/1318" (9 characters) gives day 12 at 12h until
                            ' day 13 at 18h. Other tokens are skipped in phase 3.
                            If InStr(ElementMeteo, "FM") = 1 And Len(ElementMeteo) = 8 Then
                                ResultString = ResultString & vbCrLf & "évoluant " & "à partir du  " & Mid(ElementMeteo, 3, 2) & " à " & Mid(ElementMeteo, 5, 2) & "h" & Mid(ElementMeteo, 7, 2) & " : "
                                NumeroParam = NumeroParam + 1
                            ElseIf Len(ElementMeteo) = 6 Then
                                ResultString = ResultString + "entre  " + Mid(ElementMeteo, 3, 2) & "h et " & Mid(ElementMeteo, 5, 2) + " h : "
                                NumeroParam = NumeroParam + 1
                            ElseIf Len(ElementMeteo) = 9 Then
                                ResultString = ResultString + "du " + Mid(ElementMeteo, 1, 2) & " à " & Mid(ElementMeteo, 3, 2) & "h jusqu'au " & Mid(ElementMeteo, 6, 2) & " à " & Mid(ElementMeteo, 8, 2) + " h : "
                                NumeroParam = NumeroParam + 1
                            End If
                        Case 4
                            ' A wind token ends in KT or MPS. Any other token is re-read as
                            ' visibility: j steps back and the phase jumps by two, past the wind
                            ' range.
                            If Mid(ElementMeteo, Len(ElementMeteo) - 1) = "KT" Or Mid(ElementMeteo, Len(ElementMeteo) - 2) = "MPS" Then
                                If Mid(ElementMeteo, 1, 3) = "VRB" Then
                                    ResultString = ResultString & vbCrLf & "Vent variable "
                                Else
                                    ' The first three characters are the direction in degrees; a
                                    ' non-numeric value throws and ends in the catch.
                                    ResultString = ResultString & vbCrLf & "Vent de secteur " & Secteurs(CInt(Mid(ElementMeteo, 1, 3) / 22.5))
                                    ResultString = ResultString & " (" & Mid(ElementMeteo, 1, 3) & "°)"
                                End If
                                ' Speed is the two characters after the direction, and the gust is
                                ' the two after G: "27015G25KT" gives 15 and 25, in knots, or in
                                ' metres per second for MPS.
                                ResultString = ResultString & " soufflant à " & Mid(ElementMeteo, 4, 2) & IIf(InStr(ElementMeteo, "MPS") > 0, " m/s", " noeuds")
                                ' InStr scans the whole token, so the gust is the two characters
                                ' after the first G found.
                                If InStr(ElementMeteo, "G") > 0 Then
                                    ResultString = ResultString & vbCrLf & "avec des rafales à " & Mid(ElementMeteo, InStr(ElementMeteo, "G") + 1, 2) & IIf(InStr(ElementMeteo, "MPS") > 0, " m/s", " noeuds")
                                End If
                                NumeroParam = NumeroParam + 1
                            Else
                                j = j - 1
                                NumeroParam = NumeroParam + 2
                            End If
                        Case 5
                            ' Range dddVddd: "240V300" gives "OSO (240°)" to "ONO (300°)". Any
                            ' other token is re-read in phase 6, and ". " closes the wind sentence
                            ' either way.
                            If Len(ElementMeteo) = 7 And Mid(ElementMeteo, 4, 1) = "V" Then
                                ResultString = ResultString & " et tournant de " & Secteurs(CInt(Mid(ElementMeteo, 1, 3) / 22.5))
                                ResultString = ResultString & " (" & Mid(ElementMeteo, 1, 3) & "°)"
                                ResultString = ResultString & " à " & Secteurs(CInt(Mid(ElementMeteo, 5) / 22.5))
                                ResultString = ResultString & " (" & Mid(ElementMeteo, 5) & "°)"
                            Else
                                j = j - 1
                            End If
                            ResultString = ResultString & ". "
                            NumeroParam = NumeroParam + 1
                        Case 6
                            ResultString = ResultString & vbCrLf
                            ' CAVOK jumps to phase 9, so the weather and cloud phases are skipped
                            ' for this line.
                            If ElementMeteo = "CAVOK" Then
                                ResultString = ResultString & "Visibilité supérieur à 10 km,"
                                ResultString = ResultString & vbCrLf
                                ResultString = ResultString & "pas de nuage sous les 1500m et" _
                                        & " pas de cumulonimbus."
                                NumeroParam = 9
                            Else
                                ' A one-character token (whole miles) is held and put before the
                                ' following token, and the phase does not advance on it.
                                If Len(ElementMeteo) = 1 Then
                                    Tampon = ElementMeteo
                                Else
                                    ' "1" then "1/2SM" give "1 1/2SM", and the held value is used once.
                                    ElementMeteo = Trim(Tampon & " " & ElementMeteo)
                                    Tampon = ""
                                    ' "SM" is removed, then any other M, as in "M1/4SM", and the
                                    ' fractions become decimals.
                                    If InStr(ElementMeteo, "SM") <> 0 Then
                                        ElementMeteo = Replace(ElementMeteo, "SM", "")
                                        ElementMeteo = Replace(ElementMeteo, "M", "")
                                        ElementMeteo = Replace(ElementMeteo, "1/4", "0" & SeparateurDecimal & "25")
                                        ElementMeteo = Replace(ElementMeteo, "1/2", "0" & SeparateurDecimal & "5")
                                        ElementMeteo = Replace(ElementMeteo, "3/4", "0" & SeparateurDecimal & "75")
                                        If InStr(ElementMeteo, " ") > 0 Then
                                            ' A held whole number and a fraction, 1 and 0.5, are
                                            ' added to give 1.5 miles, which becomes 2414m.
                                            ElementMeteo = CDbl(ElementMeteo.Split(New Char() {" "})(0)) + CDbl(ElementMeteo.Split(New Char() {" "})(1))
                                        End If
                                        ' "P6SM" gives 6 × 1609.344 = 9656.064, written "9656m"
                                        ' after "supérieure à".
                                        If Mid(ElementMeteo, 1, 1) = "P" Then
                                            ElementMeteo = Replace(ElementMeteo, "P", "")
                                            ElementMeteo = CInt(ElementMeteo * 1.609344 * 1000) & "m"
                                            ResultString = ResultString & "Visibilité supérieure à " & ElementMeteo & ". "
                                        Else
                                            ' "3" gives 4828.032, written as "4828m". The fractions
                                            ' are written with the current culture's decimal
                                            ' separator, which this multiplication reads back.
                                            ElementMeteo = CInt(ElementMeteo * 1.609344 * 1000) & "m"
                                            ResultString = ResultString & "Visibilité " & ElementMeteo & ". "
                                        End If
                                        NumeroParam = NumeroParam + 1
                                    ElseIf IsNumeric(Mid(ElementMeteo, 1, 4)) Then
                                        ElementMeteo = Mid(ElementMeteo, 1, 4)
                                        If ElementMeteo = "9999" Then
                                            ElementMeteo = "supérieure à 10 km"
                                        Else
                                            ElementMeteo = ElementMeteo & "m"
                                        End If
                                        ResultString = ResultString & "Visibilité " & ElementMeteo & ". "
                                        NumeroParam = NumeroParam + 1
                                    Else
                                        NumeroParam = NumeroParam + 1
                                        j = j - 1
                                    End If
                                End If

                            End If
                        Case 7
                            ' Weather stays in phase 7 so several groups can follow each other. A
                            ' two-letter code is looked up alone, "+RA" gives "Pluie forte" and
                            ' "-SN" gives "Neige faible".
                            If Len(ElementMeteo) = 2 Then
                                ResultString = ResultString + Temps(ElementMeteo)
                            ElseIf Len(ElementMeteo) = 3 And (Mid(ElementMeteo, 1, 1) = "+" Or Mid(ElementMeteo, 1, 1) = "-") Then
                                ResultString = ResultString + Temps(Mid(ElementMeteo, 2))
                                If Mid(ElementMeteo, 1, 1) = "+" Then
                                    ResultString = ResultString & " forte"
                                ElseIf Mid(ElementMeteo, 1, 1) = "-" Then
                                    ResultString = ResultString & " faible"
                                Else
                                    ResultString = ResultString & " modérée"
                                End If
                            ElseIf Len(ElementMeteo) = 4 Then
                                ' "SHRA" is split into two pairs and gives "Averse Pluie". If
                                ' either pair is unknown to Temps, the phase ends and this token
                                ' is consumed rather than re-read.
                                If Temps(Mid(ElementMeteo, 1, 2)) <> "" And Temps(Mid(ElementMeteo, 3, 2)) <> "" Then
                                    ResultString = ResultString + Temps(Mid(ElementMeteo, 1, 2))
                                    ResultString = ResultString + " " & Temps(Mid(ElementMeteo, 3, 2))
                                Else
                                    ResultString = ResultString + vbCrLf
                                    NumeroParam = NumeroParam + 1
                                End If
                            ElseIf Len(ElementMeteo) = 5 And (Mid(ElementMeteo, 1, 1) = "+" Or Mid(ElementMeteo, 1, 1) = "-") Then
                                ResultString = ResultString + Temps(Mid(ElementMeteo, 2, 2))
                                ResultString = ResultString + " " & Temps(Mid(ElementMeteo, 4, 2))
                                If Mid(ElementMeteo, 1, 1) = "+" Then
                                    ResultString = ResultString & " forte"
                                ElseIf Mid(ElementMeteo, 1, 1) = "-" Then
                                    ResultString = ResultString & " faible"
                                Else
                                    ResultString = ResultString & " modérée"
                                End If
                            Else
                                ' Any other token ends the weather phase and is re-read as a cloud
                                ' group.
                                j = j - 1
                                NumeroParam = NumeroParam + 1
                            End If
                        Case 8
                            ' Cloud groups stay in phase 8. "BKN020CB" (8 characters) takes the
                            ' type from its last two letters and gives "Cumulonimbus présents à
                            ' 2000 pieds". Nine characters, as in "SCT030TCU", take the last
                            ' three. A six-character layer such as "FEW020" is named by its cover.
                            ' A known prefix of another length ends the phase and is consumed;
                            ' other tokens are re-read in phase 9.
                            If Mid(ElementMeteo, 1, 3) = "FEW" Or Mid(ElementMeteo, 1, 3) = "SCT" Or Mid(ElementMeteo, 1, 3) = "BKN" Or Mid(ElementMeteo, 1, 3) = "OVC" Or Mid(ElementMeteo, 1, 3) = "SKC" Or Mid(ElementMeteo, 1, 3) = "NSC" Then
                                If Len(ElementMeteo) = 8 Then
                                    Tampon = TypeNuage(Mid(ElementMeteo, Len(ElementMeteo) - 1))
                                    ResultString = ResultString & vbCrLf & Tampon & " présents à " & CDbl(Mid(ElementMeteo, 4, 3)) * 100 & " pieds"
                                ElseIf Len(ElementMeteo) = 9 Then
                                    Tampon = TypeNuage(Mid(ElementMeteo, Len(ElementMeteo) - 2))
                                    ResultString = ResultString + Tampon & " présents à " & CDbl(Mid(ElementMeteo, 4, 3)) * 100 & " pieds" & vbCrLf
                                ElseIf Len(ElementMeteo) = 6 Then
                                    Tampon = TypeNuage(Mid(ElementMeteo, 1, 3))
                                    ResultString = ResultString & vbCrLf & Tampon & " présents à " & CDbl(Mid(ElementMeteo, 4, 3)) * 100 & " pieds"
                                ElseIf ElementMeteo = "SKC" Then
                                    ResultString = ResultString & vbCrLf & "Pas de nuage."
                                ElseIf ElementMeteo = "NSC" Then
                                    ResultString = ResultString & vbCrLf & "Pas de nuage sous les 1500m."
                                Else
                                    NumeroParam = NumeroParam + 1
                                End If
                            Else
                                j = j - 1
                                NumeroParam = NumeroParam + 1
                            End If
                            ' Tampon must be empty before the next
                            ' visibility token is joined to it.
                            Tampon = ""
                        Case 9
                            ' "TX25/1215Z" gives a maximum of 25°C on day 12 at 15h, read from
                            ' fixed positions. Other tokens starting with T and ending in Z are
                            ' passed over in phase 9. Any other token moves the phase to 10, where
                            ' the rest of the line is read without output.
                            If Mid(ElementMeteo, Len(ElementMeteo)) = "Z" Then
                                If Mid(ElementMeteo, 1, 2) = "TX" Then
                                    ResultString = ResultString & vbCrLf & "Température maxi le " & Mid(ElementMeteo, 6, 2) & " à " & Mid(ElementMeteo, 8, 2) & "h est de " & Mid(ElementMeteo, 3, 2) & "°C." & vbCrLf

                                ElseIf Mid(ElementMeteo, 1, 2) = "TN" Then
                                    ResultString = ResultString & vbCrLf & "Température mini le " & Mid(ElementMeteo, 6, 2) & " à " & Mid(ElementMeteo, 8, 2) & "h est de " & Mid(ElementMeteo, 3, 2) & "°C." & vbCrLf
                                ElseIf Mid(ElementMeteo, 1, 1) = "T" Then
                                Else
                                    NumeroParam = NumeroParam + 1
                                End If
                            Else
                                NumeroParam = NumeroParam + 1
                            End If
                    End Select
                Loop
            Next
            ' The result is set only after every line is decoded, so an exception on any line
            ' returns just the error text.
            DecodeTAF = ResultString

        Catch ex As Exception
            Return "Erreur de decodage." & vbCrLf
        End Try
    End Function

    ''' <summary>
    ''' Decodes one METAR with the same token-and-phase scan as a single TAF line: 1 station, 2
    ''' time, 3 wind, 4 wind range, 5 visibility, 6 runway groups, 7 weather, 8 clouds, 9
    ''' temperature and dew point, 10 pressure. Phase 10 advances to 11, which ends the loop. NOSIG
    ''' is then checked over the whole text, and an exception anywhere returns only the error line.
    ''' </summary>
    Private Function DecodeMETAR(ByVal ChaineMETAR As String) As String
        Dim ResultString As String
        Dim NumeroParam As Int32
        Dim Sequence() As String
        Dim j As Integer
        Dim ElementMeteo, Tampon As String
        Try
            ' A line feed followed by a space is removed, joining an indented continuation line
            ' directly onto the line before it.
            ChaineMETAR = Replace(ChaineMETAR, vbLf & " ", "")
            ' METAR is prepended so token 0 is a word the loop never reads. AUTO is dropped so it
            ' cannot take the wind slot, since phase 3 accepts any token.
            ChaineMETAR = Trim("METAR " + ChaineMETAR.Replace("AUTO ", ""))
            ResultString = ""
            Tampon = ""
            j = 0
            NumeroParam = 1
            Sequence = ChaineMETAR.Split(New Char() {" "})
            ' Reading stops after the last token or once pressure has been decoded.
            Do Until NumeroParam > 10 Or j > UBound(Sequence) - 1
                j = j + 1
                ElementMeteo = Sequence(j)
                Select Case NumeroParam
                    Case 1
                        ' Unlike the TAF, tokens other than a four-character code are skipped
                        ' while phase 1 waits.
                        If Len(ElementMeteo) = 4 Then
                            NumeroParam = NumeroParam + 1
                        End If
                    Case 2
                        If Len(ElementMeteo) = 7 And Mid(ElementMeteo, Len(ElementMeteo)) = "Z" Then
                            ' For "121530Z": day 12 of the current month and year, then
                            ' TimeSerial(15, 30, 0); CStr formats both in the current culture.
                            ResultString = ResultString & "Bulletin établi le " & CStr(DateSerial(Year(Now), Month(Now), CInt(Mid(ElementMeteo, 1, 2))))
                            ResultString = ResultString & " à " & CStr(TimeSerial(CInt(Mid(ElementMeteo, 3, 2)), CInt(Mid(ElementMeteo, 5, 2)), 0)) & "." & vbCrLf
                            NumeroParam = NumeroParam + 1
                        End If
                    Case 3
                        ' The unit label for speed and gust depends only on whether KT appears in
                        ' the token; otherwise it is MPS, metres per second.
                        If InStr(ElementMeteo, "KT") Then
                            Tampon = " noeuds"
                        Else
                            Tampon = " m/s"
                        End If
                        ' Phase 3 takes whatever token follows the time without checking it;
                        ' "VRB03KT" gives "Vent variable soufflant à 03 noeuds".
                        If Mid(ElementMeteo, 1, 3) = "VRB" Then
                            ResultString = ResultString & "Vent variable "
                        Else
                            ResultString = ResultString & "Vent de secteur " & Secteurs(CInt(Mid(ElementMeteo, 1, 3) / 22.5))
                            ResultString = ResultString & " (" & Mid(ElementMeteo, 1, 3) & "°)"
                        End If

                        ResultString = ResultString & " soufflant à " & Mid(ElementMeteo, 4, 2) & Tampon

                        If InStr(ElementMeteo, "G") > 0 Then
                            ResultString = ResultString & vbCrLf & "avec des rafales à " & Mid(ElementMeteo, InStr(ElementMeteo, "G") + 1, 2) & Tampon
                        End If

                        NumeroParam = NumeroParam + 1
                        ' Tampon is cleared so the visibility phase starts with nothing held.
                        Tampon = ""
                    Case 4
                        ' A range token is read in place; otherwise j steps back so the same token
                        ' is read as visibility.
                        If Len(ElementMeteo) = 7 And Mid(ElementMeteo, 4, 1) = "V" Then
                            ResultString = ResultString + " et tournant " & "de " & Secteurs(CInt(Mid(ElementMeteo, 1, 3) / 22.5))
                            ResultString = ResultString + " (" & Mid(ElementMeteo, 1, 3) & "°)"
                            ResultString = ResultString + " à " & Secteurs(CInt(Mid(ElementMeteo, 5) / 22.5))
                            ResultString = ResultString + " (" & Mid(ElementMeteo, 5) & "°)"
                        Else
                            j = j - 1
                        End If
                        ResultString = ResultString & ". "
                        NumeroParam = NumeroParam + 1
                    Case 5
                        ResultString = ResultString & vbCrLf
                        ' CAVOK jumps to phase 9, skipping the runway, weather and cloud phases.
                        If ElementMeteo = "CAVOK" Then
                            ResultString = ResultString & " Visibilité supérieur à 10 km, pas de nuage sous les 1500m et pas de cumulonimbus"
                            NumeroParam = 9
                        Else
                            If Len(ElementMeteo) = 1 Then
                                Tampon = ElementMeteo
                            Else
                                ' "1" then "1/2SM" give "1 1/2SM", and the held value is used once.
                                ElementMeteo = Trim(Tampon & " " & ElementMeteo)
                                Tampon = ""
                                ' "1/2SM" gives 0.5 × 1609.344 = 804.672, written "805m".
                                If InStr(ElementMeteo, "SM") <> 0 Then
                                    ElementMeteo = Replace(ElementMeteo, "SM", "")
                                    ElementMeteo = Replace(ElementMeteo, "M", "")
                                    ElementMeteo = Replace(ElementMeteo, "1/4", "0" & SeparateurDecimal & "25")
                                    ElementMeteo = Replace(ElementMeteo, "1/2", "0" & SeparateurDecimal & "5")
                                    ElementMeteo = Replace(ElementMeteo, "3/4", "0" & SeparateurDecimal & "75")
                                    If InStr(ElementMeteo, " ") > 0 Then
                                        ElementMeteo = CDbl(ElementMeteo.Split(New Char() {" "})(0)) + CDbl(ElementMeteo.Split(New Char() {" "})(1))
                                    End If
                                    ElementMeteo = CInt(ElementMeteo * 1.609344 * 1000) & "m"
                                Else
                                    ' Any token without SM is taken as metres from its first four
                                    ' characters, whatever they are.
                                    ElementMeteo = Mid(ElementMeteo, 1, 4)
                                    If ElementMeteo = "9999" Then
                                        ElementMeteo = "supérieure à 10 km"
                                    Else
                                        ElementMeteo = ElementMeteo & "m"
                                    End If
                                End If
                                ResultString = ResultString & "Visibilité " & ElementMeteo & ". "
                                NumeroParam = NumeroParam + 1
                            End If
                        End If
                    Case 6
                        ' Runway visual range groups (an R and a slash) are skipped while phase 6
                        ' waits; the first other token is re-read as weather.
                        If Mid(ElementMeteo, 1, 1) = "R" And InStr(ElementMeteo, "/") > 0 Then
                        Else
                            NumeroParam = NumeroParam + 1
                            j = j - 1
                        End If
                    Case 7
                        ' "BR" gives "Brume" and "-DZ" gives "Bruine faible"; further weather
                        ' groups stay in this phase.
                        If Len(ElementMeteo) = 2 Then
                            ResultString = ResultString + Temps(ElementMeteo)
                        ElseIf Len(ElementMeteo) = 3 And (Mid(ElementMeteo, 1, 1) = "+" Or Mid(ElementMeteo, 1, 1) = "-") Then
                            ResultString = ResultString + Temps(Mid(ElementMeteo, 2))
                            If Mid(ElementMeteo, 1, 1) = "+" Then
                                ResultString = ResultString & " forte"
                            ElseIf Mid(ElementMeteo, 1, 1) = "-" Then
                                ResultString = ResultString & " faible"
                            Else
                                ResultString = ResultString & " modérée"
                            End If
                        ElseIf Len(ElementMeteo) = 4 Then
                            ' "FZFG" gives "givrant Brouillard" when both pairs are known to
                            ' Temps; otherwise the phase ends and the token is consumed.
                            If Temps(Mid(ElementMeteo, 1, 2)) <> "" And Temps(Mid(ElementMeteo, 3, 2)) <> "" Then
                                ResultString = ResultString + Temps(Mid(ElementMeteo, 1, 2))
                                ResultString = ResultString + " " & Temps(Mid(ElementMeteo, 3, 2))
                            Else
                                ResultString = ResultString + vbCrLf
                                NumeroParam = NumeroParam + 1
                            End If
                        ElseIf Len(ElementMeteo) = 5 And (Mid(ElementMeteo, 1, 1) = "+" Or Mid(ElementMeteo, 1, 1) = "-") Then
                            ResultString = ResultString + Temps(Mid(ElementMeteo, 2, 2))
                            ResultString = ResultString + " " & Temps(Mid(ElementMeteo, 4, 2))
                            If Mid(ElementMeteo, 1, 1) = "+" Then
                                ResultString = ResultString & " forte"
                            ElseIf Mid(ElementMeteo, 1, 1) = "-" Then
                                ResultString = ResultString & " faible"
                            Else
                                ResultString = ResultString & " modérée"
                            End If
                        Else
                            ' Any other length ends the weather phase after a line break, and the
                            ' token is re-read as a cloud group.
                            ResultString = ResultString + vbCrLf
                            j = j - 1
                            NumeroParam = NumeroParam + 1
                        End If
                    Case 8
                        ' Unlike the TAF, TCU anywhere in the token also marks a cloud group.
                        ' "OVC008" gives "Nuages couverts présents à 800 pieds".
                        If Mid(ElementMeteo, 1, 3) = "FEW" Or Mid(ElementMeteo, 1, 3) = "SCT" Or Mid(ElementMeteo, 1, 3) = "BKN" Or Mid(ElementMeteo, 1, 3) = "OVC" Or Mid(ElementMeteo, 1, 3) = "SKC" Or Mid(ElementMeteo, 1, 3) = "NSC" Or InStr(ElementMeteo, "TCU") > 0 Then
                            If Len(ElementMeteo) = 8 Then
                                Tampon = TypeNuage(Mid(ElementMeteo, Len(ElementMeteo) - 1))
                                ResultString = ResultString & Tampon & " présents à " & CDbl(Mid(ElementMeteo, 4, 3)) * 100 & " pieds" & vbCrLf
                            ElseIf Len(ElementMeteo) = 9 Then
                                Tampon = TypeNuage(Mid(ElementMeteo, Len(ElementMeteo) - 2))
                                ResultString = ResultString + Tampon + " présents"
                                ' A height of "///", as in "BKN///TCU", is left out and only the
                                ' cloud type is written.
                                If InStr(ElementMeteo, "///") = 0 Then
                                    ResultString = ResultString & " à " + CStr(CDbl(Mid(ElementMeteo, 4, 3)) * 100) & " pieds"
                                End If
                                ResultString = ResultString & vbCrLf
                            ElseIf Len(ElementMeteo) = 6 Then
                                Tampon = TypeNuage(Mid(ElementMeteo, 1, 3))
                                ResultString = ResultString + Tampon + " présents à " + CStr(CDbl(Mid(ElementMeteo, 4, 3)) * 100) & " pieds" & vbCrLf
                            ElseIf ElementMeteo = "SKC" Then
                                ResultString = ResultString & "Pas de nuage." & vbCrLf
                            ElseIf ElementMeteo = "NSC" Then
                                ResultString = ResultString & "Pas de nuage sous les 1500m." & vbCrLf
                            Else
                                NumeroParam = NumeroParam + 1
                            End If
                        Else
                            j = j - 1
                            NumeroParam = NumeroParam + 1
                        End If
                    Case 9
                        ' A three-character part is negative, so "M05/M10" gives -5 and -10, and
                        ' "12/08" gives 12 and 8. Tampon is a String, so each integer becomes text
                        ' again for the concatenation. A token with no slash throws on the second
                        ' part.
                        Tampon = ElementMeteo.Split(New Char() {"/"})(0)
                        If Len(Tampon) = 3 Then Tampon = -CInt(Mid(Tampon, 2)) _
                                Else : Tampon = CInt(Mid(Tampon, 1))
                        ResultString = ResultString + "Température " + Tampon + _
                                        "°C, "
                        Tampon = ElementMeteo.Split(New Char() {"/"})(1)
                        If Len(Tampon) = 3 Then Tampon = -CInt(Mid(Tampon, 2)) _
                                Else : Tampon = CInt(Mid(Tampon, 1))
                        ResultString = ResultString + "point de rosée " + _
                        Tampon + "°C, "
                        Tampon = ""
                        NumeroParam = NumeroParam + 1
                    Case 10
                        ' "Q1013" is used as it is. "A2992" gives Int(2992 × 33.86) / 100 =
                        ' 1013.09. "SLP132" gives 1000 + 13.2. CInt then rounds each value to
                        ' 1013.
                        If Mid(ElementMeteo, 1, 1) = "Q" Then
                            Tampon = Mid(ElementMeteo, 2, 4)
                        ElseIf Mid(ElementMeteo, 1, 1) = "A" Then
                            Tampon = Int(CInt(Mid(ElementMeteo, 2, 4)) * 33.86) / 100
                        ElseIf Mid(ElementMeteo, 1, 3) = "SLP" Then
                            Tampon = 1000 + CInt(Mid(ElementMeteo, 4, 3)) / 10
                        End If
                        ' If the token starts with none of Q, A or SLP, Tampon is still empty here.
                        ' CInt then throws, and the decode ends in the catch.
                        ResultString = ResultString + "pression " + _
                                CStr(CInt(Tampon)) + " Hpa." & vbCrLf
                        NumeroParam = NumeroParam + 1
                    Case Else
                        Exit Do
                End Select
            Loop
            ' NOSIG is searched in the whole text, whatever phase the scan stopped at.
            If InStr(ChaineMETAR, "NOSIG") > 0 Then
                ResultString = ResultString & "Pas d'évolution majeure prévue."
            End If
            DecodeMETAR = ResultString

        Catch ex As Exception
            Return "Erreur de decodage." & vbCrLf
        End Try
    End Function

    ''' <summary>
    ''' Maps cloud codes to French names, covering both type suffixes (CB, TCU) and cover prefixes
    ''' (FEW, BKN). Any other code gives the generic "nuages", never an empty string.
    ''' </summary>
    Private Function TypeNuage(ByVal Initiales As String) As String
        Select Case Initiales
            Case "CI"
                TypeNuage = "Cirrus"
            Case "CC"
                TypeNuage = "Cirrocumulus"
            Case "CS"
                TypeNuage = "Cirrostratus"
            Case "AS"
                TypeNuage = "Altostratus"
            Case "AC"
                TypeNuage = "Altocumulus"
            Case "NS"
                TypeNuage = "Nimbostratus"
            Case "ST"
                TypeNuage = "Stratus"
            Case "SC"
                TypeNuage = "Stratocumulus"
            Case "CU"
                TypeNuage = "Cumulus"
            Case "CB"
                TypeNuage = "Cumulonimbus"
            Case "TCU"
                TypeNuage = "Cumulus bourgeonnant"
            Case "FEW"
                TypeNuage = "Nuages clairsemés"
            Case "SCT"
                TypeNuage = "Nuages épars"
            Case "BKN"
                TypeNuage = "Nuages morcelés"
            Case "OVC"
                TypeNuage = "Nuages couverts"
            Case Else
                TypeNuage = "nuages"
        End Select
    End Function

    ''' <summary>
    ''' Maps two-letter weather codes and qualifiers to French words. An unknown code returns "",
    ''' which the four-letter weather branches test to decide whether a token splits into two codes.
    ''' </summary>
    Private Function Temps(ByVal Lettres As String) As String
        Select Case Lettres
            Case "RE"
                Temps = "récent"
            Case "VC"
                Temps = "Au voisinage"
            Case "MI"
                Temps = "Mince"
            Case "BC"
                Temps = "Bancs"
            Case "PR"
                Temps = "Partiel"
            Case "DR"
                Temps = "Chasse chasse à moins de 2 mètres du sol"
            Case "BL"
                Temps = "Chasse à plus de 2 mètres du sol"
            Case "SH"
                Temps = "Averse"
            Case "TS"
                Temps = "Orage"
            Case "FZ"
                Temps = "givrant"
            Case "DZ"
                Temps = "Bruine"
            Case "RA"
                Temps = "Pluie"
            Case "SN"
                Temps = "Neige"
            Case "SG"
                Temps = "Neige en grains"
            Case "IC"
                Temps = "Cristaux de glace"
            Case "PL"
                Temps = "Granules de glace"
            Case "GR"
                Temps = "Grêle"
            Case "GS"
                Temps = "Grésil et/ou neige roulée"
            Case "BR"
                Temps = "Brume"
            Case "FG"
                Temps = "Brouillard"
            Case "FU"
                Temps = "Fumée"
            Case "VA"
                Temps = "Cendres volcaniques"
            Case "DU"
                Temps = "Poussière généralisée"
            Case "SA"
                Temps = "Sable"
            Case "HZ"
                Temps = "Brume sèche"
            Case "PO"
                Temps = "Tourbillons de poussière"
            Case "SQ"
                Temps = "Grains"
            Case "FC"
                Temps = "Nuage en entonnoir (trombe)"
            Case "SS"
                Temps = "Tempête de sable"
            Case "DS"
                Temps = "Tempête de poussière"
            Case "WS"
                Temps = "Cisaillement du vent"
            Case Else
                Temps = ""
        End Select
    End Function

    ''' <summary>
    ''' Builds the whole bulletin. The files are looked up as cheminCourant\xml\&lt;code&gt;.txt and
    ''' &lt;code&gt;TAF.txt; a missing file writes an "indéfini" line instead and skips its decode.
    ''' </summary>
    Public Sub New(ByVal CodeICAO As String, ByVal Ville As String)
        Texte = "METAR" & vbCrLf
        Fichier = cheminCourant & "\xml\" & CodeICAO & ".txt"
        If System.IO.File.Exists(Fichier) Then
            monStreamReader = New System.IO.StreamReader(Fichier)
            TexteMETAR = monStreamReader.ReadToEnd()
            monStreamReader.Close()
            ' The report is cut to start at the first occurrence of the station code, dropping any
            ' header before it.
            TexteMETAR = Mid(TexteMETAR, InStr(TexteMETAR, CodeICAO))
            ' RMK and TEMPO are moved to their own lines for the raw section, and DecodeMETAR
            ' parses this same changed text.
            TexteMETAR = Replace(TexteMETAR, "RMK", " " & vbCrLf & "RMK")
            TexteMETAR = Replace(TexteMETAR, "TEMPO", " " & vbCrLf & "TEMPO")

            Texte = Texte + TexteMETAR & vbCrLf
        Else
            MetarOK = False
            Texte += "METAR indéfini" & vbCrLf
        End If

        Texte += "TAF" & vbCrLf
        Fichier = cheminCourant & "\xml\" & CodeICAO & "TAF.txt"
        If System.IO.File.Exists(Fichier) Then
            monStreamReader = New System.IO.StreamReader(Fichier)
            TexteTAF = monStreamReader.ReadToEnd()
            monStreamReader.Close()
            ' Only the cut is applied to the TAF; its own line breaks are kept, and DecodeTAF
            ' splits on them.
            TexteTAF = Mid(TexteTAF, InStr(TexteTAF, CodeICAO))
            Texte = Texte + TexteTAF & vbCrLf
        Else
            TafOK = False
            Texte += "TAF indéfini" & vbCrLf
        End If

        ' Decodes follow both raw sections, so the decoded METAR comes after the raw TAF.
        If MetarOK Then
            Texte += vbCrLf & "Décodage METAR :" & vbCrLf & vbCrLf
            Texte += DecodeMETAR(TexteMETAR) & vbCrLf
        End If

        If TafOK Then
            Texte += vbCrLf & "Décodage TAF :" & vbCrLf & vbCrLf
            Texte += DecodeTAF(TexteTAF)
        End If

        Texte += vbCrLf & "Fin de bulletin." & vbCrLf

        ' The history is updated only when both reports were found.
        If TafOK And MetarOK Then AddHistorique(CodeICAO, Ville)
    End Sub

    ''' <summary>
    ''' Keeps an XML list of consulted airports in cheminCourant\config\histometar.xml, newest
    ''' first. The first entry with the same code is removed, a new aeroport element is placed first
    ''' under the root, and the file is rewritten.
    ''' </summary>
    Private Sub AddHistorique(ByVal code As String, ByVal ville As String)
        Dim xmldoc As New System.Xml.XmlDocument
        Dim elAero As System.Xml.XmlElement
        Dim xmlpath As String = cheminCourant & "\config\histometar.xml"
        elAero = Nothing

        If System.IO.File.Exists(xmlpath) Then
            xmldoc.Load(xmlpath)
        Else
            ' A missing file starts a new document whose root carries the current date and time as
            ' text.
            xmldoc.LoadXml("<root date='" & Date.Now & "'></root>")
        End If

        Dim root As System.Xml.XmlNode = xmldoc.DocumentElement

        Dim aeroports As System.Xml.XmlNodeList
        aeroports = xmldoc.GetElementsByTagName("aeroport")
        Dim aeroport As System.Xml.XmlNode

        ' Only the first matching entry is removed; if removing it throws, the method returns
        ' without writing anything.
        For Each aeroport In aeroports

            If aeroport.Attributes("code").Value = code Then
                Try
                    ' The entry is the root's child; the list is live, so the loop ends here.
                    root.RemoveChild(aeroport)
                    Exit For
                Catch ex As Exception
                    Return
                End Try

            End If
        Next

        elAero = xmldoc.CreateElement("aeroport")
        ' Each new entry gets numero 1 and the city name up to the first "@", so "Paris@FR" stores
        ' "Paris".
        elAero.SetAttribute("numero", 1)
        elAero.SetAttribute("code", code)
        elAero.SetAttribute("ville", ville.Split(New Char() {"@"})(0))

        ' Inserting before FirstChild puts the newest airport first; on an empty root, FirstChild
        ' is Nothing and InsertBefore then appends.
        root.InsertBefore(elAero, root.FirstChild)
        Try
            ' The new file replaces the old one only once it is written.
            Using xmltw As New System.Xml.XmlTextWriter(xmlpath & ".new", Nothing)
                With xmltw
                    .Formatting = System.Xml.Formatting.Indented
                End With
                xmldoc.Save(xmltw)
            End Using
            ' File.Move does not overwrite an existing file, so the old history is deleted just
            ' before the move; errors go to debugme.
            If (System.IO.File.Exists(xmlpath)) Then
                System.IO.File.Delete(xmlpath)
            End If
            System.IO.File.Move(xmlpath & ".new", xmlpath)
        Catch ex As Exception
            debugme("writer ERREUR " & ex.Message)
        End Try
    End Sub

End Class
