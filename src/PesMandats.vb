' Converts a pipe-delimited export of spending orders into a PES_Aller object tree, writes it as
' XML, and can then sign and verify it. The Shown handler runs TrfMandats, which reads the
' "MandatAl" file one line at a time through LectMandat. The first four characters of each line
' give its record type. Nested loops need the records in a fixed order: 0001, 0002 and 0003 once;
' then, for each bordereau, a 0004; for each piece, a 0005 and a 0006; and for each line, 0007,
' 0010, 0011, 0012, 0013 and 0014. A second file, "MandatPJ", supplies the attachments. The To*
' functions wrap raw strings into typed wrapper objects and create optional elements only when
' their input is non-blank or non-zero.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.IO
Imports System.Security.Cryptography


Public Class PesMandats

    ''' <summary>
    ''' InitializeComponent creates the Budget, Exercice, NoBorde and Contenu controls that
    ''' TrfMandats and LectMandat write progress into, so it must run before the form is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The whole conversion runs synchronously on the UI thread. Refresh and DoEvents let the form
    ''' and the startMdt.Mandats window paint before the long call, and Mandats is closed only after
    ''' TrfMandats returns, including when it exits early.
    ''' </summary>
    Private Sub PesMandats_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        startMdt.Mandats.Show()
        Me.Refresh()
        Application.DoEvents()
        TrfMandats()
        Application.DoEvents()
        startMdt.Mandats.Close()
    End Sub
    ''' <summary>
    ''' Builds D with a single forward pass over the input. Each loop level decides to continue by
    ''' testing the prefix of the line most recently read, so one line can be read by an inner loop
    ''' and then examined by an outer one. lContinue is never set to False, so every loop ends only
    ''' through an Exit Do.
    ''' </summary>
    Private Sub TrfMandats()
        Dim D As PES_Aller = New PES_Aller
        Dim BDDGP As Boolean
        Dim lContinue As Boolean = True
        ' The value is joined directly to the file names, so it must end with a path separator. If
        ' the variable is unset, VB treats Nothing as an empty string and the file is looked up
        ' relative to the current directory.
        Dim CheminExp As String = System.Environment.GetEnvironmentVariable("M14EXP")
        Dim lLigneA, lLigne(), DateHeure, Dematerialise, nobord As String
        Dim SerieCertificat, ExerBord As String
        Dim DateRJ As Date
        Dim LibVir1 As String
        Dim TauxIntMor As Decimal
        Dim CodeNatPce, TypPce As String
        Dim nbrblcpce, nbrblc, ipce, iBord As Integer
        Dim ModRglV As String
        Dim ChemSigne As String
        Dim NatPceOrig As TNatPceOrig
        Dim objectxml As String


        Dim NoFich As Integer
        ' FreeFile returns the next unused legacy VB file number, and FileOpen, LineInput and
        ' FileClose all address the file by that number.
        NoFich = FreeFile()
        Try
            ' If the file cannot be opened, a message is shown and the method returns before any
            ' XML is written.
            FileOpen(NoFich, CheminExp & "MandatAl", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        Catch
            MessageBox.Show("Erreur ouverture Fichier MandatAl")
            Exit Sub
        End Try

        ' LectMandat returns "" at end of file or on a read error, so a missing or blank first
        ' record ends the run silently.
        lLigneA = LectMandat("0001", NoFich)
        If Trim(lLigneA) = "" Then
            FileClose(NoFich)
            Exit Sub
        End If


        ' Split gives a zero-based array whose index 0 holds the record type, so the data fields
        ' start at index 1. A record with fewer fields than the indexes used below raises an
        ' IndexOutOfRangeException, which nothing here catches.
        lLigne = Split(lLigneA, "|")


        ' The comparison with "VRAI" later in this method is exact and case-sensitive after Trim,
        ' so any other spelling disables both the InfoDematerialisee flag and signing.
        Dematerialise = Trim(lLigne(5))
        ' ChemSigne is the destination folder for the signed file. It is joined directly to the
        ' file name, so it also needs a trailing separator.
        ChemSigne = Trim(lLigne(6))
        startMdt.Role = Trim(lLigne(7))
        startMdt.CodPost = Trim(lLigne(8))
        startMdt.Ville = Trim(lLigne(9))

        startMdt.IdSignature = "ID" & Trim(lLigne(10))
        SerieCertificat = Trim(lLigne(11))
        ' CDec follows the current culture's decimal separator, and a blank field throws. A value
        ' of zero later makes Todgp leave out the interest code and rate.
        TauxIntMor = CDec(lLigne(13))


        DateRJ = Date.Now

        ' Builds the timestamp by character position in CStr(DateRJ), which assumes the
        ' "dd/MM/yyyy HH:mm:ss" layout. That layout yields "-yyyyMMdd-HHmmss", with the colons of
        ' the time removed by Replace. Under a culture with another date layout, the positions
        ' pick up the wrong characters.
        DateHeure = "-" + Mid(CStr(DateRJ), 7, 4) + Mid(CStr(DateRJ), 4, 2) + Strings.Left(CStr(DateRJ), 2) + "-" + Replace(Mid(CStr(DateRJ), 12, 8), ":", "", 1, , CompareMethod.Binary)


        D.Enveloppe = New TEnveloppe
        D.Enveloppe.Parametres = New TParametres
        D.Enveloppe.Parametres.Version = New Base_Num2
        D.Enveloppe.Parametres.TypFic = New Base_Texte32
        D.Enveloppe.Parametres.NomFic = New Base_Texte100
        D.Enveloppe.Parametres.Version.V = lLigne(1)
        D.Enveloppe.Parametres.TypFic.V = "DEPENSES"
        ' The internal file name joins the version (field 1), field 2 and the timestamp, all from
        ' the 0001 record.
        D.Enveloppe.Parametres.NomFic.V = "DEPENSES" & Trim(lLigne(1)) & Trim(lLigne(2)) & DateHeure
        D.Enveloppe.Emetteur = New TCarteVisite
        D.Enveloppe.Emetteur.Sigle = New Base_Texte32
        D.Enveloppe.Emetteur.Adresse = New Base_Texte38
        ' The sender's abbreviation is a fixed literal rather than a value read from the file.
        ' Only the address comes from the input, in field 12.
        D.Enveloppe.Emetteur.Sigle.V = "PELVIMEX - EXEMPLEVILLE"

        D.Enveloppe.Emetteur.Adresse.V = lLigne(12)
        ' Base name used for every output file. For example, fields 2, 3 and 4 of "A", "B" and "7"
        ' give "DEPENSES-A-B-Bord-7-Du-yyyyMMdd-HHmmss".
        objectxml = "DEPENSES-" & Trim(lLigne(2)) & "-" & Trim(lLigne(3)) & "-Bord-" & Trim(lLigne(4)) & "-Du" & DateHeure

        ' Record 0002 fills the PES header. Its fields are 1 = date, 2 = post id, 3 = collectivity
        ' code, 4 = budget code (also shown on the form), 5 = label, 6 = collectivity id and 7 =
        ' optional legal financing id.
        lLigneA = LectMandat("0002", NoFich)
        If Trim(lLigneA) = "" Then
            FileClose(NoFich)
            Exit Sub
        End If
        lLigne = Split(lLigneA, "|")
        Budget.Text = lLigne(4)
        Me.Refresh()

        D.EnTetePES = New TEnTetePES
        D.EnTetePES.IdPost = New Base_Texte7
        D.EnTetePES.IdColl = New Base_Num14
        D.EnTetePES.CodCol = New Base_Alphanum3
        D.EnTetePES.CodBud = New Base_Alphanum2
        D.EnTetePES.LibelleColBud = New Base_Texte38
        ' ToBase_Date stores the text as it is, without parsing, so the date must already be in
        ' the output format.
        D.EnTetePES.DteStr = ToBase_Date(lLigne(1))
        D.EnTetePES.IdPost.V = lLigne(2)
        D.EnTetePES.IdColl.V = lLigne(6)
        ' FinJur is created only when field 7 is non-blank. Otherwise it stays Nothing.
        If Trim(lLigne(7)) <> "" Then
            D.EnTetePES.FinJur = New Base_Num20
            D.EnTetePES.FinJur.V = lLigne(7)
        End If

        D.EnTetePES.CodCol.V = lLigne(3)
        D.EnTetePES.CodBud.V = lLigne(4)
        D.EnTetePES.LibelleColBud.V = lLigne(5)


        ' Record 0003 carries only the spending header version, in field 1.
        lLigneA = LectMandat("0003", NoFich)
        If Trim(lLigneA) = "" Then
            FileClose(NoFich)
            Exit Sub
        End If
        lLigne = Split(lLigneA, "|")

        D.PES_DepenseAller = New TPES_DepenseAller
        D.PES_DepenseAller.EnTeteDepense = New TPES_DepenseAllerEnTeteDepense
        D.PES_DepenseAller.EnTeteDepense.IdVer = New Base_Num2
        D.PES_DepenseAller.EnTeteDepense.IdVer.V = lLigne(1)

        ' InfoDematerialisee is set to 1 when the flag is "VRAI", and otherwise stays Nothing.
        If Dematerialise = "VRAI" Then
            D.PES_DepenseAller.EnTeteDepense.InfoDematerialisee = New Base_Booleen
            D.PES_DepenseAller.EnTeteDepense.InfoDematerialisee.V = 1
        End If

        '        *********** Bordereau *************************
        iBord = 0

        ' At least one 0004 record must follow. A blank line here closes the file and returns
        ' without writing anything.
        lLigneA = LectMandat("0004", NoFich)

        If Trim(lLigneA) = "" Then
            FileClose(NoFich)
            Exit Sub
        End If

        Do While lContinue
            ' On later passes, lLigneA holds the line that ended the piece loop. So the next
            ' bordereau starts only if that line is another 0004, and anything else ends the whole
            ' spending part.
            If Not (Strings.Left(lLigneA, 4) = "0004") Then
                Exit Do
            End If
            lLigne = Split(lLigneA, "|")
            ExerBord = lLigne(1)
            nobord = lLigne(2)
            ' startMdt.Exer is overwritten by each bordereau, so after the loop it holds the last
            ' one's year. ToPJ later uses that value to build attachment paths.
            Exercice.Text = ExerBord
            startMdt.Exer = lLigne(1)
            NoBorde.Text = nobord
            Me.Refresh()

            ' The first ReDim creates the array. Later ones use Preserve to grow it by one slot,
            ' keeping the bordereaux already built. The same pattern is used for pieces, reference
            ' lists, lines and attachments.
            If (iBord = 0) Then
                ReDim D.PES_DepenseAller.Bordereau(0)
            Else
                ReDim Preserve D.PES_DepenseAller.Bordereau(iBord)
            End If

            ' The file uses 1-based type codes. Str(CInt(x) - 1) turns a code of 2 into " 1", with
            ' Str's leading space for positive numbers. Enum.Parse trims that space and takes the
            ' numeric string as the underlying value, so code 2 becomes the TTypBordV member with
            ' value 1. A code with no matching value still parses to an unnamed enum value.
            D.PES_DepenseAller.Bordereau(iBord) = ToBordereau(lLigne(1), lLigne(2), lLigne(3), CType(System.Enum.Parse(GetType(TTypBordV), Str(CInt(lLigne(4)) - 1)), TTypBordV), lLigne(5), lLigne(6), lLigne(7), lLigne(8))
            '***********  PIECES   ********************
            ipce = 0
            ' The first record after a 0004 is expected to be a 0005 piece. Otherwise the piece
            ' loop exits at once and the line is tested as a possible next bordereau.
            lLigneA = LectMandat("0005", NoFich)

            Do While lContinue
                If Not (Strings.Left(lLigneA, 4) = "0005") Then
                    Exit Do
                End If
                lLigne = Split(lLigneA, "|")
                ' The first 50 characters of the piece object (field 4) become the transfer label
                ' for every line of this piece, unless the payment mode clears it further down.
                LibVir1 = Strings.Left(lLigne(4), 50)
                If (ipce = 0) Then
                    ReDim D.PES_DepenseAller.Bordereau(iBord).Piece(0)
                Else
                    ReDim Preserve D.PES_DepenseAller.Bordereau(iBord).Piece(ipce)
                End If
                D.PES_DepenseAller.Bordereau(iBord).Piece(ipce) = New TPiece
                CodeNatPce = lLigne(3)
                ' Nature code 18 is remapped before enum conversion: Str(18 - 2) gives " 16", CInt
                ' reads it as 16, and 16 - 1 selects enum value 15. Every other code c selects
                ' value c - 1.
                If Trim(CodeNatPce) = "18" Then
                    CodeNatPce = Str((CInt(lLigne(3)) - 2))
                End If
                TypPce = lLigne(2)

                D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).BlocPiece = New TBlocPiece
                ' Fields of the 0005 record: 1 = piece id, 2 = 1-based piece type, 4 = object and
                ' 8 = optional due date. The nature comes from CodeNatPce above.
                D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).BlocPiece.InfoPce = ToInfoPce(lLigne(1), CType(System.Enum.Parse(GetType(TTypPceV), Str(CInt(lLigne(2)) - 1)), TTypPceV), CType(System.Enum.Parse(GetType(TNatPceV), Str(CInt(CodeNatPce) - 1)), TNatPceV), lLigne(4), lLigne(8))

                nbrblcpce = 0

                ' Collects attachment references. The first pass uses fields 5 to 7 of the 0005
                ' record itself. Each further line that also starts with "0005" adds another
                ' reference to the same piece, and only its fields 5 to 7 are read. The counter
                ' advances even when field 5 is blank, so that PJRef slot stays Nothing if more
                ' references follow.
                Do While lContinue
                    If Not (Trim(lLigne(5)) = "") Then
                        If nbrblcpce = 0 Then
                            ReDim D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).BlocPiece.InfoPce.PJRef(0)
                        Else
                            ReDim Preserve D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).BlocPiece.InfoPce.PJRef(nbrblcpce)
                        End If
                        D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).BlocPiece.InfoPce.PJRef(nbrblcpce) = ToRefPj(lLigne(5), lLigne(6), lLigne(7))
                    End If

                    lLigneA = LectMandat("0006", NoFich)
                    lLigne = Split(lLigneA, "|")
                    nbrblcpce = nbrblcpce + 1
                    If Not (Strings.Left(lLigneA, 4) = "0005") Then Exit Do
                Loop

                ' The line that ended the reference loop must be the 0006 payment record. If it is
                ' not, the piece loop ends and the same line is tested as a 0004 by the bordereau
                ' loop.
                If Not (Strings.Left(lLigneA, 4) = "0006") Then
                    Exit Do
                End If
                If Trim(lLigneA) = "" Then
                    Exit Do
                End If
                lLigne = Split(lLigneA, "|")
                ' Field 4 of the 0006 record is the payment mode, shared by every line of this
                ' piece. It decides whether the transfer label is kept, which TCodePaiementV value
                ' is used, and whether a bank account is attached.
                ModRglV = lLigne(4)

                ' The DGP block is built only when field 1, the start date, is non-blank. Fields 2
                ' and 3 give the end date and the duration.
                If Not (Trim(lLigne(1)) = "") Then
                    ' The late-interest rate is field 13 of the 0001 record. A zero value leaves the
                    ' interest code and rate out.
                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).BlocPiece.DGP = Todgp(BDDGP, lLigne(1), lLigne(2), lLigne(3), TauxIntMor)
                End If

                nbrblc = 0

                ' Reads the first 0007 line of the piece. A blank line ends the piece loop, and
                ' the bordereau loop then ends too, because "" does not start with "0004".
                lLigneA = LectMandat("0007", NoFich)
                If Trim(lLigneA) = "" Then
                    Exit Do
                End If

                ' Each pass reads one line group in a fixed order: 0007, 0010, 0011, 0012, 0013
                ' and 0014. It then reads one more line to see whether another 0007 follows.
                Do While lContinue
                    lLigne = Split(lLigneA, "|")
                    If nbrblc = 0 Then
                        ReDim D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(0)
                    Else
                        ReDim Preserve D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc)
                    End If
                    ' For any mode other than 3, 5 or 6 the label is blanked. Since LibVir1 is
                    ' only refilled from the 0005 record, it stays blank for the remaining lines
                    ' of the piece.
                    If CInt(ModRglV) <> 3 And CInt(ModRglV) <> 5 And CInt(ModRglV) <> 6 Then
                        LibVir1 = ""
                    End If

                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc) = New TLigneDePiece
                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).BlocLignePiece = New TBlocLignePiece


                    ' The line id is nbrblc + 1, so lines are numbered from 1 within each piece.
                    ' Field 7 is converted to Boolean under Option Strict Off, so it must read
                    ' "True", "False" or a number. The 1-based mode code maps to TCodePaiementV
                    ' value ModRglV - 1.
                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).BlocLignePiece.InfoLignePce = ToInfoLignePce(CStr(nbrblc + 1), lLigne(2), lLigne(3), lLigne(4), lLigne(5), lLigne(6), lLigne(7), lLigne(8), lLigne(9), CType(System.Enum.Parse(GetType(TCodePaiementV), Str(CInt(ModRglV) - 1)), TCodePaiementV), LibVir1, lLigne(10))

                    ' A 0010 record must follow every 0007. If the next line is something else,
                    ' the line loop ends and that line goes back to the piece loop's "0005" test.
                    lLigneA = LectMandat("0010", NoFich)

                    If Strings.Left(lLigneA, 4) = "0010" Then
                        lLigne = Split(lLigneA, "|")

                        ' The link to an original piece is built only when field 2, the original
                        ' exercise, is non-blank. Fields 3 and 4 give the original piece and line
                        ' ids.
                        If Trim(lLigne(2)) <> "" Then

                            ' Field 1 codes 1 to 4 map to Item01 to Item04. Any other code leaves
                            ' NatPceOrig.V at the enum's default value.
                            NatPceOrig = New TNatPceOrig

                            If CInt(lLigne(1)) = 1 Then
                                NatPceOrig.V = TNatPceOrigV.Item01
                            End If
                            If CInt(lLigne(1)) = 2 Then
                                NatPceOrig.V = TNatPceOrigV.Item02
                            End If
                            If CInt(lLigne(1)) = 3 Then
                                NatPceOrig.V = TNatPceOrigV.Item03
                            End If
                            If CInt(lLigne(1)) = 4 Then
                                NatPceOrig.V = TNatPceOrigV.Item04
                            End If
                            D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).BlocLignePiece.RattachPiece = _
                            ToRattachPiece(NatPceOrig.V, _
                                           lLigne(2), lLigne(3), lLigne(4))
                        End If
                    Else
                        Exit Do
                    End If

                    '0011 rattachement de l'identification locale
                    lLigneA = LectMandat("0011", NoFich)

                    ' The 0011 record is also required. If it is missing, the line loop ends in
                    ' the same way as for 0010.
                    If Strings.Left(lLigneA, 4) = "0011" Then

                        lLigne = Split(lLigneA, "|")
                        ' LiensIdent is attached only when at least one of the four local ids
                        ' (market, loan, asset, advance) is non-blank, so a line never gets an
                        ' empty block.
                        If Trim(lLigne(1)) <> "" Or Trim(lLigne(2)) <> "" Or Trim(lLigne(3)) <> "" Or Trim(lLigne(4)) <> "" Then
                            D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).BlocLignePiece.LiensIdent = ToLiensIdent(lLigne(1), lLigne(2), lLigne(3), lLigne(4))
                        End If
                    Else
                        Exit Do
                    End If

                    '0012 identification du tiers


                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).Tiers = New TTiers

                    ' Tiers is created before the 0012 read, so a blank read still leaves an empty
                    ' Tiers on this line.
                    lLigneA = LectMandat("0012", NoFich)
                    If Trim(lLigneA) = "" Then
                        Exit Do
                    End If

                    lLigne = Split(lLigneA, "|")

                    Dim natid As TNatIdTiers
                    natid = New TNatIdTiers
                    ' The identifier nature is set only when field 2 is non-blank and the category
                    ' in field 4 is not 1. The file codes 2 to 5 map to Item01 to Item04, shifted
                    ' down by one. In every other case natid.V keeps its default, and ToInfoTiers
                    ' writes it only when the third-party id in field 1 is non-blank.
                    If Trim(lLigne(2)) <> "" Then
                        If CInt(lLigne(4)) <> 1 Then
                            If CInt(lLigne(2)) = 2 Then

                                natid.V = TNatIdTiersV.Item01
                            End If

                            If CInt(lLigne(2)) = 3 Then

                                natid.V = TNatIdTiersV.Item02
                            End If

                            If CInt(lLigne(2)) = 4 Then

                                natid.V = TNatIdTiersV.Item03
                            End If

                            If CInt(lLigne(2)) = 5 Then

                                natid.V = TNatIdTiersV.Item04
                            End If

                        End If
                    End If

                    Dim catiers As TCatTiers
                    catiers = New TCatTiers
                    ' Field 4 must be one of the listed category codes. Any other number leaves
                    ' catiers.V at the enum's default, and a blank field throws in CInt.
                    If CInt(lLigne(4)) = 1 Then catiers.V = TCatTiersV.Item01
                    If CInt(lLigne(4)) = 20 Then catiers.V = TCatTiersV.Item20
                    If CInt(lLigne(4)) = 21 Then catiers.V = TCatTiersV.Item21
                    If CInt(lLigne(4)) = 22 Then catiers.V = TCatTiersV.Item22
                    If CInt(lLigne(4)) = 23 Then catiers.V = TCatTiersV.Item23
                    If CInt(lLigne(4)) = 24 Then catiers.V = TCatTiersV.Item24
                    If CInt(lLigne(4)) = 25 Then catiers.V = TCatTiersV.Item25
                    If CInt(lLigne(4)) = 26 Then catiers.V = TCatTiersV.Item26
                    If CInt(lLigne(4)) = 27 Then catiers.V = TCatTiersV.Item27
                    If CInt(lLigne(4)) = 28 Then catiers.V = TCatTiersV.Item28
                    If CInt(lLigne(4)) = 29 Then catiers.V = TCatTiersV.Item29
                    If CInt(lLigne(4)) = 50 Then catiers.V = TCatTiersV.Item50
                    If CInt(lLigne(4)) = 60 Then catiers.V = TCatTiersV.Item60
                    If CInt(lLigne(4)) = 61 Then catiers.V = TCatTiersV.Item61
                    If CInt(lLigne(4)) = 62 Then catiers.V = TCatTiersV.Item62
                    If CInt(lLigne(4)) = 63 Then catiers.V = TCatTiersV.Item63
                    If CInt(lLigne(4)) = 64 Then catiers.V = TCatTiersV.Item64
                    If CInt(lLigne(4)) = 65 Then catiers.V = TCatTiersV.Item65
                    If CInt(lLigne(4)) = 70 Then catiers.V = TCatTiersV.Item70
                    If CInt(lLigne(4)) = 71 Then catiers.V = TCatTiersV.Item71
                    If CInt(lLigne(4)) = 72 Then catiers.V = TCatTiersV.Item72
                    If CInt(lLigne(4)) = 73 Then catiers.V = TCatTiersV.Item73
                    If CInt(lLigne(4)) = 74 Then catiers.V = TCatTiersV.Item74

                    ' Field 5 is a 1-based legal nature code, parsed the same way as the bordereau
                    ' type. Fields 6, 7 and 8 are civility, name and name complement, which
                    ' ToInfoTiers routes to ComplNom or Prenom.
                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).Tiers.InfoTiers = _
                    ToInfoTiers(lLigne(1), _
                   natid.V, _
                   lLigne(3), _
                   catiers.V, _
                   CType(System.Enum.Parse(GetType(TNatJurV), Str(CInt(lLigne(5)) - 1)), TNatJurV), _
                            lLigne(6), lLigne(7), lLigne(8))


                    '0013 adresse  doit commencer par 13 si present
                    lLigneA = LectMandat("0013", NoFich)
                    ' A blank line ends the line loop and leaves this line's Tiers without an
                    ' address or bank account.
                    If Trim(lLigneA) = "" Then
                        Exit Do
                    End If
                    lLigne = Split(lLigneA, "|")

                    ' Unlike the other codes, the address type in field 1 is passed to Enum.Parse
                    ' without subtracting 1, so it is read as an enum value or member name exactly
                    ' as written. Field 7 becomes the residence flag, 8 the address date and 9 the
                    ' country code.
                    D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).Tiers.Adresse = _
                    ToAdresse(CType(System.Enum.Parse(GetType(TAdresseTypAdrV), lLigne(1)), TAdresseTypAdrV), _
                    lLigne(2), lLigne(3), lLigne(4), lLigne(5), lLigne(6), lLigne(7), lLigne(8), lLigne(9))


                    '0014 compte bancaire obligatoire pour comptable 3 et 5 et 6
                    'iban en secours comptabilité autre
                    lLigneA = LectMandat("0014", NoFich)
                    ' The 0014 record is always consumed, even when the conditions below leave the
                    ' bank account out.
                    If Trim(lLigneA) = "" Then
                        Exit Do
                    End If
                    lLigne = Split(lLigneA, "|")
                    ' A bank account is attached only for payment modes 3, 5, 6 or 10, and only
                    ' when the piece type is neither 3 nor 4.
                    If (CInt(ModRglV) = 3 Or CInt(ModRglV) = 5 Or CInt(ModRglV) = 6 Or CInt(ModRglV) = 10) And (CInt(TypPce) <> 3 And TypPce <> 4) And (CInt(ModRglV) <> 1 And CInt(ModRglV) <> 4 And CInt(ModRglV) <> 11) Then
                        ' The account is also left out when any of fields 1, 2, 3 or 6 is an empty
                        ' string. These tests are not trimmed, so a field holding only spaces
                        ' counts as present.
                        If Not (lLigne(1) = "") And Not (lLigne(2) = "") And Not (lLigne(3) = "") And Not (lLigne(3) = "") And Not (lLigne(6) = "") Then
                            D.PES_DepenseAller.Bordereau(iBord).Piece(ipce).LigneDePiece(nbrblc).Tiers.CpteBancaire = _
                                  ToCpteBancaire(lLigne(1), lLigne(2), lLigne(3), lLigne(4), lLigne(5), lLigne(6), lLigne(7), lLigne(8), lLigne(9), lLigne(10))
                        End If
                    End If

                    ' If the next line is not another 0007, it stays in lLigneA so the piece loop
                    ' can test it for "0005" and the bordereau loop for "0004".
                    lLigneA = LectMandat("0007", NoFich)
                    If Not (Strings.Left(lLigneA, 4) = "0007") Then
                        nbrblc = 0
                        Exit Do
                    End If

                    nbrblc = nbrblc + 1
                Loop
                ipce = ipce + 1
            Loop
            iBord = iBord + 1
        Loop


        ' The attachments file is read with a new file number. iBord is reused as the index into
        ' D.PES_PJ.PJ.
        FileClose(NoFich)
        NoFich = FreeFile()
        iBord = 0
        Try
            FileOpen(NoFich, CheminExp & "MandatPJ", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
            Try
                ' Read errors and end of file give "", so an empty file leaves D.PES_PJ as
                ' Nothing.
                lLigneA = LineInput(NoFich)
            Catch
                lLigneA = ""
            End Try
            Contenu.Text = lLigneA
            Me.Refresh()
            Application.DoEvents()
            '----------------- Piece jointe
            If Trim(lLigneA) <> "" Then
                D.PES_PJ = New TPES_PJs

                D.PES_PJ.EnTetePES_PJ = New TPES_PJsEnTetePES_PJ
                D.PES_PJ.EnTetePES_PJ.IdVer = New Base_Num2
                D.PES_PJ.EnTetePES_PJ.IdVer.V = "1"
                Do While lContinue
                    If iBord = 0 Then
                        ReDim D.PES_PJ.PJ(iBord)
                    Else
                        ReDim Preserve D.PES_PJ.PJ(iBord)
                    End If
                    lLigne = Split(lLigneA, "|")
                    ' Field 0 is the content, 2 the unique id, 3 the name, 4 the description, 5
                    ' the compressed file name and 6 the transfer flag. Only lines flagged "N"
                    ' fill their slot. Because iBord advances for every line, other lines leave a
                    ' Nothing slot in the PJ array.
                    If lLigne(6) = "N" Then
                        D.PES_PJ.PJ(iBord) = ToPJ(lLigne(0), lLigne(2), lLigne(3), lLigne(4), lLigne(5), lLigne(6))
                    End If
                    Try
                        lLigneA = LineInput(NoFich)
                    Catch
                        lLigneA = ""
                    End Try
                    Contenu.Text = lLigneA
                    Me.Refresh()
                    ' Each attachment line adds a one-second pause, so this phase takes at least
                    ' one second per line.
                    System.Threading.Thread.Sleep(1000)
                    Application.DoEvents()
                    iBord += 1
                    If Trim(lLigneA) = "" Then
                        Exit Do
                    End If

                Loop

            End If
        Catch ex As Exception
            ' Any failure in this block, including a missing "MandatPJ" file or an unreadable
            ' attachment, is shown in a message box. Processing then goes on to serialize whatever
            ' attachments were built.
            MsgBox(ex.Message)
        Finally
            FileClose(NoFich)
        End Try
        '----------------------------------------------------

        ModUtile.SerializeObjectUtf8AndReplace("C:\Helios\" & objectxml & ".xml", D)


        ' Signing needs both the "VRAI" flag and a certificate serial, which is handed to both
        ' signing and verification. Without them the unsigned file stays in C:\Helios.
        If Dematerialise = "VRAI" And Trim(SerieCertificat) <> "" Then
            ' The signed copy is written next to the unsigned one with a "Signe" prefix, verified
            ' with the same certificate serial, and then moved to ChemSigne. Only
            ' CryptographicException is caught here, so an IOException from File.Move, for example
            ' when the destination already exists, leaves the method without deleting the unsigned
            ' file.
            Try
                Contenu.Text = "SIGNATURE DU DOCUMENT"
                Me.Refresh()
                Application.DoEvents()
                If (Signature.SignXmlFile("C:\Helios\" & objectxml & ".xml", "C:\Helios\Signe" & objectxml & ".xml", SerieCertificat)) Then
                    Contenu.Text = "VERIFICATION DE LA SIGNATURE"
                    Me.Show()
                    Me.Activate()
                    Me.Refresh()
                    System.Threading.Thread.Sleep(1000)
                    Application.DoEvents()
                    If (Signature.VerifyXmlFile("C:\Helios\Signe" & objectxml & ".xml", SerieCertificat)) Then
                        Contenu.Text = "DOCUMENT SIGNE VALIDE"
                        Me.Show()
                        Me.Activate()
                        Me.Refresh()
                        System.Threading.Thread.Sleep(1000)
                        Application.DoEvents()
                        System.IO.File.Move("C:\Helios\Signe" & objectxml & ".xml", ChemSigne & objectxml & ".xml")

                        Me.Refresh()
                        System.Threading.Thread.Sleep(1000)
                        Application.DoEvents()
                        MessageBox.Show("Le fichier est mémorisé sur :" & vbCrLf & ChemSigne & objectxml, "Hélios", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("Erreur lors de la verification de la signature du document XML ", "Erreur signature", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                Else
                    MessageBox.Show("Erreur lors de la signature du document XML ou la clé n'est pas connectée", "Erreur signature", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Catch ex As System.Security.Cryptography.CryptographicException
                MessageBox.Show(ex.Message, "Erreur signature", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            '** Destruction du fichier non Signé
            Try
                ' The unsigned XML is deleted whatever the outcome of signing. If signing fails,
                ' no XML remains. If only verification fails, the "Signe" copy stays in the output
                ' folder.
                System.IO.File.Delete("C:\Helios\" & objectxml & ".xml")
            Catch

            End Try
        Else
            ' Without signing, the unsigned XML in the fixed output folder is the final result.
            MessageBox.Show("Le fichier est mémorisé sur :" & vbCrLf & "c:\helios\" & objectxml, "Hélios", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub
    ''' <summary>
    ''' Wraps the text as it is, with no parsing or reformatting, so callers must pass dates already
    ''' in the output format.
    ''' </summary>
    Function ToBase_Date(ByVal aDate As String) As Base_Date
        Dim Tmp As New Base_Date
        Tmp.V = aDate
        Return Tmp
    End Function
    ''' <summary>
    ''' Year, id and piece count are stored as strings. The cumulative and pre-tax amounts go
    ''' through CDec, which follows the current culture and throws on blank input. MtBordTVA is
    ''' created only when the tax amount is non-zero, so "0" or "0,00" leave it Nothing.
    ''' </summary>
    Function ToBordereau(ByVal BExer As String, ByVal BIdBord As String, ByVal BDteBordEm As String, ByVal BTypBord As TTypBordV, ByVal BNbrPce As String, ByVal BMtBordHT As String, ByVal BMtBordTVA As String, ByVal BMtCumulAnnuel As String) As TBordereau
        Dim M_vData As New TBordereau
        M_vData.BlocBordereau = New TBlocBordereau
        M_vData.BlocBordereau.Exer = New Base_Annee
        M_vData.BlocBordereau.IdBord = New Base_Num7
        M_vData.BlocBordereau.TypBord = New TTypBord
        M_vData.BlocBordereau.NbrPce = New Base_Num5
        M_vData.BlocBordereau.MtCumulAnnuel = New Base_Montant
        M_vData.BlocBordereau.MtBordHT = New Base_Montant

        M_vData.BlocBordereau.Exer.V = BExer
        M_vData.BlocBordereau.IdBord.V = BIdBord
        M_vData.BlocBordereau.DteBordEm = ToBase_Date(BDteBordEm)
        M_vData.BlocBordereau.TypBord.V = BTypBord
        M_vData.BlocBordereau.NbrPce.V = BNbrPce
        M_vData.BlocBordereau.MtCumulAnnuel.V = CDec(BMtCumulAnnuel)
        M_vData.BlocBordereau.MtBordHT.V = CDec(BMtBordHT)
        If CDbl(BMtBordTVA) <> 0 Then
            M_vData.BlocBordereau.MtBordTVA = New Base_Montant
            M_vData.BlocBordereau.MtBordTVA.V = CDec(BMtBordTVA)
        End If
        Return M_vData
    End Function
    ''' <summary>
    ''' The piece id is trimmed. DteEch is added only when the due-date string is non-empty; that
    ''' test is not trimmed, so a lone space still creates the date.
    ''' </summary>
    Function ToInfoPce(ByVal IIdPce As String, ByVal ITypPce As TTypPceV, ByVal INatPce As TNatPceV, ByVal Iobj As String, ByVal IdteEch As String) As TInfoPce
        Dim M_vData As New TInfoPce
        M_vData.IdPce = New Base_Num13
        M_vData.TypPce = New TTypPce
        M_vData.NatPce = New TNatPce
        M_vData.Obj = New Base_Texte100

        M_vData.IdPce.V = Trim(IIdPce)
        M_vData.TypPce.V = ITypPce
        M_vData.NatPce.V = INatPce
        M_vData.Obj.V = Iobj

        If IdteEch <> "" Then
            M_vData.DteEch = ToBase_Date(IdteEch)
        End If
        Return M_vData
    End Function
    ''' <summary>
    ''' Only the exact strings "01", "02" and "03" set the support, with no trimming. Any other
    ''' value leaves Support.V at its default. NomPJ is created only when the name is non-blank.
    ''' </summary>
    Function ToRefPj(ByVal ISupport As String, ByVal IIDUnique As String, ByVal INomPJ As String) As TPJReference
        Dim M_vData As New TPJReference
        M_vData.Support = New TPJReferenceSupport
        M_vData.IdUnique = New Base_Alphanum50

        If ISupport = "01" Then
            M_vData.Support.V = TPJReferenceSupportV.Item01
        End If
        If ISupport = "02" Then
            M_vData.Support.V = TPJReferenceSupportV.Item02
        End If
        If ISupport = "03" Then
            M_vData.Support.V = TPJReferenceSupportV.Item03
        End If

        M_vData.IdUnique.V = IIDUnique
        If Trim(INomPJ) <> "" Then

            M_vData.NomPJ = New Base_Texte100
            M_vData.NomPJ.V = INomPJ
        End If
        Return M_vData
    End Function
    ''' <summary>
    ''' The Dgp flag is always written as 0. The interest code (Item01) and the rate are added
    ''' together, and only when the rate is non-zero.
    ''' </summary>
    Function Todgp(ByVal DDGP As Boolean, ByVal DDteDebDgp As String, ByVal DDteFinDgp As String, ByVal DDureeDgp As String, ByVal DTxInterMora As Decimal) As TDGP
        Dim M_vData As New TDGP
        M_vData.Dgp = New Base_Booleen
        M_vData.Dgp.V = 0
        M_vData.DureeDgp = New Base_Num2
        M_vData.DteDebDgp = ToBase_Date(DDteDebDgp)
        M_vData.DteFinDgp = ToBase_Date(DDteFinDgp)
        M_vData.DureeDgp.V = DDureeDgp
        If DTxInterMora <> 0 Then
            M_vData.CodIntMor = New TCodIntMor
            M_vData.CodIntMor.V = TCodIntMorV.Item01
            M_vData.TxIntMor = New Base_Taux
            M_vData.TxIntMor.V = DTxInterMora
        End If
        Return M_vData
    End Function

    ''' <summary>
    ''' IdLigne, Nature, ModRegl, TVAIntraCom and MtHT are always filled. Fonction, Operation,
    ''' CptAna and CpteTiers need a non-blank value after Trim, while Facture and LibVir1 only need
    ''' a non-empty string.
    ''' </summary>
    Function ToInfoLignePce(ByVal LIdLigne As String, ByVal LNature As String, ByVal LFonction As String, _
        ByVal LOperation As String, ByVal LCptAna As String, ByVal LFacture As String, _
        ByVal LTVAIntraCom As Boolean, ByVal LMtHt As String, ByVal LMtTVA As String, ByVal LModregl As TCodePaiementV _
        , ByVal LLibVir1 As String, ByVal CpteTiers As String) As TInfoLignePce
        Dim M_vData As New TInfoLignePce
        M_vData.IdLigne = New Base_Num6
        M_vData.Nature = New Base_Num12
        M_vData.IdLigne.V = LIdLigne
        M_vData.Nature.V = LNature
        If Trim(LFonction) <> "" Then
            M_vData.Fonction = New Base_Num10
            M_vData.Fonction.V = LFonction
        End If
        If Trim(LOperation) <> "" Then
            M_vData.Operation = New Base_Num10
            M_vData.Operation.V = LOperation
        End If
        If Trim(LCptAna) <> "" Then
            M_vData.CptAna = New Base_Alphanum10
            M_vData.CptAna.V = LCptAna
        End If
        If LFacture <> "" Then
            M_vData.Facture = New Base_Texte20
            M_vData.Facture.V = LFacture
        End If
        If LLibVir1 <> "" Then
            M_vData.LibVir1 = New Base_Texte70
            M_vData.LibVir1.V = LLibVir1
        End If
        If Trim(CpteTiers) <> "" Then
            M_vData.CpteTiers = New Base_Num12
            M_vData.CpteTiers.V = CpteTiers
        End If
        M_vData.ModRegl = New TCodePaiement
        M_vData.ModRegl.V = LModregl
        M_vData.TVAIntraCom = New Base_Booleen

        ' CInt(True) is -1 in VB, so negating it gives 1 for True and 0 for False, which is the
        ' value Base_Booleen receives.
        M_vData.TVAIntraCom.V = -CInt(LTVAIntraCom)
        M_vData.MtHT = New Base_Montant
        M_vData.MtHT.V = CDec(LMtHt)
        ' CDbl follows the current culture like CDec, so a zero tax amount in any numeric form
        ' leaves MtTVA out.
        If CDbl(LMtTVA) <> 0 Then
            M_vData.MtTVA = New Base_Montant
            M_vData.MtTVA.V = CDec(LMtTVA)
        End If
        Return M_vData
    End Function
    ''' <summary>
    ''' All four elements are always filled. The caller checks whether the original exercise is
    ''' present before calling.
    ''' </summary>
    Function ToRattachPiece(ByVal RNatPceOrig As TNatPceOrigV, ByVal RPExerRat As String, ByVal RPIdPceOrig As String, ByVal RPIdLigneOrig As String) As TRattachPiece
        Dim M_vData As New TRattachPiece
        M_vData.NatPceOrig = New TNatPceOrig
        M_vData.ExerRat = New Base_Annee
        M_vData.IdPceOrig = New Base_Num13
        M_vData.IdLigneOrig = New Base_Num6
        M_vData.NatPceOrig.V = RNatPceOrig
        M_vData.ExerRat.V = RPExerRat
        M_vData.IdPceOrig.V = RPIdPceOrig
        M_vData.IdLigneOrig.V = RPIdLigneOrig
        Return M_vData
    End Function

    ''' <summary>
    ''' Each id is added only when non-blank. The caller calls this only when at least one of the
    ''' four ids is present, so the result is never empty.
    ''' </summary>
    Function ToLiensIdent(ByVal LIdMarche As String, ByVal LIdEmpruntOrdo As String, ByVal LIdActif As String, ByVal LIdRegie As String) As TLiensIdent
        Dim M_vData As New TLiensIdent
        If Trim(LIdMarche) <> "" Then
            M_vData.IdMarche = New Base_Texte30
            M_vData.IdMarche.V = LIdMarche
        End If
        If Trim(LIdEmpruntOrdo) <> "" Then
            M_vData.IdEmpruntOrdo = New Base_Texte24
            M_vData.IdEmpruntOrdo.V = LIdEmpruntOrdo
        End If
        If Trim(LIdActif) <> "" Then
            M_vData.IdActif = New Base_Texte25
            M_vData.IdActif.V = LIdActif
        End If
        If Trim(LIdRegie) <> "" Then
            M_vData.IdRegie = New Base_Texte10
            M_vData.IdRegie.V = LIdRegie
        End If
        Return M_vData
    End Function
    ''' <summary>
    ''' IdTiers is cut to its first 15 characters and is written together with NatIdTiers only when
    ''' non-blank. RefTiers, CatTiers, NatJur and Nom are always written.
    ''' </summary>
    Function ToInfoTiers(ByVal IIdTiers As String, ByVal INatIdTiers As TNatIdTiersV, _
       ByVal IRefTiers As String, ByVal ICatTiers As TCatTiersV, ByVal INatJur As TNatJurV, _
             ByVal ICivilité As String, ByVal INom As String, ByVal IComplNom As String) As TInfoTiersDepense
        Dim M_vData As New TInfoTiersDepense

        If Trim(IIdTiers) <> "" Then
            M_vData.IdTiers = New Base_Texte15
            M_vData.IdTiers.V = Strings.Left(IIdTiers, 15)
            M_vData.NatIdTiers = New TNatIdTiers
            M_vData.NatIdTiers.V = INatIdTiers
        End If

        M_vData.RefTiers = New Base_Texte30
        M_vData.RefTiers.V = Trim(IRefTiers)
        M_vData.CatTiers = New TCatTiers
        M_vData.CatTiers.V = ICatTiers
        M_vData.NatJur = New TNatJur
        M_vData.NatJur.V = INatJur
        'Tiers personne physique
        If Trim(ICivilité) <> "" Then
            M_vData.Civilite = New Base_Texte10
            M_vData.Civilite.V = Trim(ICivilité)
        End If
        M_vData.Nom = New Base_Texte38
        M_vData.Nom.V = Trim(INom)
        ' The same input goes to ComplNom when there is no civility, and to Prenom when a civility
        ' is present.
        If Trim(IComplNom) <> "" And Trim(ICivilité) = "" Then
            'Tiers NatJur = 1
            M_vData.ComplNom = New Base_Texte38
            M_vData.ComplNom.V = Trim(IComplNom)
        ElseIf Trim(IComplNom) <> "" Then
            'Tiers personne physique
            M_vData.Prenom = New Base_Texte38
            M_vData.Prenom.V = Trim(IComplNom)
        End If
        Return M_vData
    End Function
    ''' <summary>
    ''' The address type and residence flag are always written. Each address line, the postcode, the
    ''' city, the country code and the date are added only when non-blank, and stored trimmed.
    ''' </summary>
    Function ToAdresse(ByVal AtypAdr As TAdresseTypAdrV, ByVal AAdr1 As String, ByVal AAdr2 As String, ByVal AAdr3 As String, ByVal ACP As String, ByVal AVille As String, ByVal ACodRes As Boolean, ByVal ADteAdr As String, ByVal ACodePays As String) As TAdresse
        Dim M_vData As New TAdresse
        M_vData.TypAdr = New TAdresseTypAdr
        M_vData.TypAdr.V = AtypAdr
        If Trim(AAdr1) <> "" Then
            M_vData.Adr1 = New Base_Texte38
            M_vData.Adr1.V = Trim(AAdr1)
        End If
        If Trim(AAdr2) <> "" Then
            M_vData.Adr2 = New Base_Texte38
            M_vData.Adr2.V = Trim(AAdr2)
        End If
        If Trim(AAdr3) <> "" Then
            M_vData.Adr3 = New Base_Texte38
            M_vData.Adr3.V = Trim(AAdr3)
        End If
        If Trim(ACP) <> "" Then
            M_vData.CP = New Base_Texte5
            M_vData.CP.V = Trim(ACP)
        End If
        If Trim(AVille) <> "" Then
            M_vData.Ville = New Base_Texte38
            M_vData.Ville.V = Trim(AVille)
        End If
        M_vData.CodRes = New Base_Booleen
        ' Same Boolean-to-1/0 conversion as TVAIntraCom: True gives 1, False gives 0.
        M_vData.CodRes.V = -CInt(ACodRes)

        If Trim(ACodePays) <> "" Then
            M_vData.CodPays = New Base_Num3
            M_vData.CodPays.V = Trim(ACodePays)

        End If
        If Trim(ADteAdr) <> "" Then
            M_vData.DteAdr = ToBase_Date(ADteAdr)
        End If

        Return M_vData

    End Function

    ''' <summary>
    ''' Item and ItemElementName are parallel arrays: ItemElementName(i) names the element held in
    ''' Item(i), so they must grow and be filled at the same indexes. When both country and BIC are
    ''' blank, the account is written in domestic form as four pairs: bank code, branch code,
    ''' account id and key. Otherwise it is written as two pairs: BIC and IBAN.
    ''' </summary>
    Function ToCpteBancaire(ByVal CCodeEtab As String, ByVal CCodeGuic As String, ByVal CIdCpte As String, ByVal CCleRib As String, ByVal CLibBanc As String, ByVal CTitCpte As String, ByVal CPays As String, ByVal CBic As String, ByVal CSEPA As String, ByVal CIBAN As String) As TBancaire
        Dim M_vData As New TBancaire

        If Trim(CPays) = "" And Trim(CBic) = "" Then
            ReDim Preserve M_vData.Item(0)

            M_vData.Item(0) = New Base_Alphanum5

            M_vData.Item(0).V = CCodeEtab
            ReDim Preserve M_vData.ItemElementName(0)

            M_vData.ItemElementName(0) = ItemChoiceType.CodeEtab
            ReDim Preserve M_vData.Item(1)

            M_vData.Item(1) = New Base_Alphanum5

            M_vData.Item(1).V = CCodeGuic
            ReDim Preserve M_vData.ItemElementName(1)

            M_vData.ItemElementName(1) = ItemChoiceType.CodeGuic

            ReDim Preserve M_vData.Item(2)

            M_vData.Item(2) = New Base_Texte11

            M_vData.Item(2).V = CIdCpte
            ReDim Preserve M_vData.ItemElementName(2)

            M_vData.ItemElementName(2) = ItemChoiceType.IdCpte

            ReDim Preserve M_vData.Item(3)

            M_vData.Item(3) = New Base_Num2

            M_vData.Item(3).V = CCleRib
            ReDim Preserve M_vData.ItemElementName(3)

            M_vData.ItemElementName(3) = ItemChoiceType.CleRib
        Else
            ReDim Preserve M_vData.Item(0)

            M_vData.Item(0) = New Base_Alphanum11

            M_vData.Item(0).V = CBic
            ReDim Preserve M_vData.ItemElementName(0)

            M_vData.ItemElementName(0) = ItemChoiceType.BIC
            ReDim Preserve M_vData.Item(1)

            M_vData.Item(1) = New Base_Texte34

            ' The IBAN value is the country field followed by at most 30 characters of the IBAN
            ' field, so a two-letter country gives at most 32 characters.
            M_vData.Item(1).V = CPays & Strings.Left(CIBAN, 30)
            ReDim Preserve M_vData.ItemElementName(1)

            M_vData.ItemElementName(1) = ItemChoiceType.IBAN
        End If

        ' LibBanc is added only when the bank label is non-blank. The account holder is always
        ' written.
        If Trim(CLibBanc) <> "" Then

            M_vData.LibBanc = New Base_Texte24
            M_vData.LibBanc.V = CLibBanc
        End If
        M_vData.TitCpte = New Base_Texte32
        M_vData.TitCpte.V = CTitCpte
        Return M_vData

    End Function

    ''' <summary>
    ''' The MIME type comes from extension(1), the text between the first and second dots of the
    ''' compressed file name. "report.pdf" gives "application/pdf", "report.v2.pdf" gives "v2" and
    ''' keeps the default, and a name without a dot throws IndexOutOfRangeException.
    ''' </summary>
    Function ToPJ(ByVal TContenu As String, ByVal TIdUnique As String, ByVal TNomPJ As String, ByVal TDescription As String, ByVal TNomPJGz As String, ByVal TTransfert As String) As TPES_PJsPJ
        Dim M_vData As New TPES_PJsPJ
        Dim data As TPES_PJContenuFichier
        Dim Bs As System.IO.BinaryReader
        Dim Fs As System.IO.FileStream
        Dim extension() As String

        M_vData.Contenu = New TPES_PJContenu
        data = New TPES_PJContenuFichier

        data.MIMEType = "application/typ"

        extension = Split(TNomPJGz, ".")

        If extension(1) = "pdf" Or extension(1) = "PDF" Then
            data.MIMEType = "application/pdf"
        End If
        If extension(1) = "xls" Or extension(1) = "XLS" Then
            data.MIMEType = "application/excel"
        End If
        If extension(1) = "doc" Or extension(1) = "docx" Then
            data.MIMEType = "application/msword"
        End If
        If extension(1) = "DOC" Or extension(1) = "DOCX" Then
            data.MIMEType = "application/msword"
        End If
        If extension(1) = "rtf" Or extension(1) = "RTF" Then
            data.MIMEType = "application/rtf"
        End If
        If extension(1) = "xhl" Or extension(1) = "XHL" Then
            data.MIMEType = "application/xhl"
        End If
        If extension(1) = "jpe" Or extension(1) = "jpeg" Or extension(1) = "jpg" Then
            data.MIMEType = "application/jpeg"
        End If
        If extension(1) = "JPE" Or extension(1) = "JPEG" Or extension(1) = "JPG" Then
            data.MIMEType = "application/jpeg"
        End If

        If extension(1) = "html" Or extension(1) = "HTML" Then
            data.MIMEType = "text/html"
        End If

        If extension(1) = "txt" Or extension(1) = "TXT" Then
            data.MIMEType = "text/plain"
        End If
        If extension(1) = "xml" Or extension(1) = "XML" Then
            data.MIMEType = "text/xml"
        End If


        If TTransfert.Equals("N") Then
            ' The path joins startMdt.ChemDoc, the year of the last bordereau read and the unique
            ' id plus file name, then adds ".gz". ChemDoc must therefore end with a separator, and
            ' every attachment must sit under the last bordereau's year.
            Fs = New System.IO.FileStream(startMdt.ChemDoc & "Mandat\archives" & startMdt.Exer & "\gz\" & TIdUnique & TNomPJGz & ".gz", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

            Bs = New System.IO.BinaryReader(Fs)
            ' The whole compressed file is read into memory and stored as the attachment content,
            ' so large files are held entirely in the object tree until serialization.
            data.Value = Bs.ReadBytes(CInt(Fs.Length))
            Do Until Fs.Length = data.Value.Length
                System.Threading.Thread.Sleep(10)
            Loop
            Bs.Close()
            M_vData.Contenu.Fichier = data

            M_vData.IdUnique = New Base_Alphanum50

            M_vData.NomPJ = New Base_Texte100

            M_vData.TypePJ = New Base_Alphanum3

            M_vData.Description = New Base_Texte250

            M_vData.IdUnique.V = TIdUnique

            M_vData.NomPJ.V = TNomPJGz
            M_vData.TypePJ.V = "003"
            M_vData.Description.V = TDescription

        Else

            data.Value = Nothing
            M_vData.IdUnique = New Base_Alphanum50

            M_vData.NomPJ = New Base_Texte100

            M_vData.TypePJ = New Base_Alphanum3

            M_vData.Description = New Base_Texte250

            M_vData.IdUnique.V = TIdUnique

            M_vData.NomPJ.V = TNomPJGz
            M_vData.TypePJ.V = "003"
            M_vData.Description.V = TDescription

        End If
        M_vData.Contenu.Fichier = data
        M_vData.IdUnique = New Base_Alphanum50

        M_vData.NomPJ = New Base_Texte100

        M_vData.TypePJ = New Base_Alphanum3

        M_vData.Description = New Base_Texte250

        M_vData.IdUnique.V = TIdUnique

        M_vData.NomPJ.V = TNomPJGz
        M_vData.TypePJ.V = "003"
        M_vData.Description.V = TDescription
        Return M_vData

    End Function

    ''' <summary>
    ''' The domain is always Item01, and the year comes from the Exercice label. That label shows
    ''' the year of the bordereau most recently read, not a value passed in.
    ''' </summary>
    Function ToRefCompta(ByVal RtypBor As String, ByVal RindMdt As String) As TPES_RefCompta
        Dim M_vData As New TPES_RefCompta
        M_vData.Domaine = New TDomaine
        M_vData.Exercice = New Base_Annee
        M_vData.TypeObjet = New Base_Num2
        M_vData.Identifiant = New Base_Alphanum20

        M_vData.Domaine.V = TDomaineV.Item01
        M_vData.Exercice.V = Exercice.Text
        M_vData.TypeObjet.V = RtypBor
        M_vData.Identifiant.V = RindMdt

        Return M_vData

    End Function

    ''' <summary>
    ''' Returns the next line whatever the Type argument, so every caller must test the first four
    ''' characters itself. End of file and read errors both give "", which callers treat as the end
    ''' of input.
    ''' </summary>
    Function LectMandat(ByVal Type As String, ByVal Nofich As Integer) As String
        Try
            LectMandat = LineInput(Nofich)
        Catch
            LectMandat = ""
        End Try

        ' Each line read is echoed in Contenu and the form is repainted, so the form shows
        ' progress while the conversion blocks the UI thread.
        Contenu.Text = LectMandat
        Me.Refresh()
        Application.DoEvents()
    End Function

End Class
