Imports System.IO.Compression
Imports System.Security.Cryptography

''' <summary>One test a job of the program, each through startMdt.main.</summary>
Public Class JobTests

    ''' <summary>
    ''' Expects two bordereaux. The first holds piece 1, with two attachment references and two
    ''' lines, then piece 2 with one line. The second holds a single piece with a single line. The
    ''' asserts expect each Line to land under the Piece written before it.
    ''' </summary>
    <Fact>
    Public Sub TransferWritesBordereauxPiecesLinesAndTiers()
        Dim t As New Transfer
        ' The tiers name has double quotes, an apostrophe and an accented letter, and the asserts
        ' expect them unchanged in the XML.
        t.Write("MandatAl", Header(),
                Bordereau("12", count:="2", ht:="1530,00", tva:="300,00"),
                Piece("1", refs:={"01|PJ1|a.pdf", "02|PJ2|b.pdf"}),
                Line("1000,00", "200,00", tiers:="12345678900011|2|F1|20|2||PAPETERIE ""L'ÉCRITOIRE""|Formulaires utf-16"),
                Line("500,00", "100,00"),
                Piece("2", mode:="1"), Line("30,00"),
                Bordereau("13", ht:="75,00"), Piece("1"), Line("75,00"))
        ' MandatPJ has no lines, so this run's only attachment data are the 0005 references.
        t.Write("MandatPJ")
        t.Run()

        ' CloseBoxes records each box title in order, and a good transfer is expected to show
        ' exactly one box, titled Hélios.
        Assert.Equal({"Hélios"}, t.Boxes)
        ' With the default FAUX flag the output goes under the literal C:\Helios\ name, and Xml
        ' fails unless exactly one such file exists.
        Dim bordereaux = t.Xml().Descendants("Bordereau").ToList()
        Assert.Equal({"12", "13"}, bordereaux.Select(Function(b) V(b, "IdBord")))
        ' French input such as 1530,00 must come out as 1530.00, with a point and two decimals,
        ' even though the run's thread culture is fr-FR.
        Assert.Equal({"1530.00", "75.00"}, bordereaux.Select(Function(b) V(b, "MtBordHT")))
        Assert.Equal({2, 1}, bordereaux.Select(Function(b) b.Elements("Piece").Count()))
        Dim first = bordereaux(0).Elements("Piece").First()
        ' PJRef order follows the 0005 records, and IdUnique is the middle field of each
        ' reference.
        Assert.Equal({"PJ1", "PJ2"}, first.Descendants("PJRef").Select(Function(r) V(r, "IdUnique")))
        Dim lines = first.Elements("LigneDePiece").ToList()
        ' Line numbering starts at 1 within the piece.
        Assert.Equal({"1", "2"}, lines.Select(Function(l) V(l, "IdLigne")))
        Assert.Equal({"1000.00", "500.00"}, lines.Select(Function(l) V(l, "MtHT")))
        Assert.Equal({"PAPETERIE ""L'ÉCRITOIRE""", "DUPONT"}, lines.Select(Function(l) V(l, "Nom")))
        Assert.Equal("Formulaires utf-16", V(lines(0), "ComplNom"))
        Assert.Equal("12345678900011", V(lines(0), "IdTiers"))
        ' Piece 2's single line is numbered 1 again rather than continuing from piece 1's 2.
        Assert.Equal({"1"}, bordereaux(0).Elements("Piece")(1).Descendants("IdLigne").Select(Function(e) e.Attribute("V").Value))
    End Sub

    ''' <summary>
    ''' An attachment whose MandatPJ record ends in N is expected with its gzip archive embedded,
    ''' while the one ending in O is not.
    ''' </summary>
    <Fact>
    Public Sub AttachmentMarkedNCarriesTheArchivedFile()
        Dim t As New Transfer
        Dim archive As New MemoryStream
        ' GZipStream is disposed before ToArray so the gzip footer is flushed, and
        ' MemoryStream.ToArray still works after the stream is closed.
        Using gz As New GZipStream(archive, CompressionMode.Compress)
            gz.Write({65, 66, 67}, 0, 3)
        End Using
        ' Like the outputs, this path is one literal file name in the run folder, backslashes
        ' included.
        File.WriteAllBytes(t.Folder & "Mandat\archives2026\gz\PJ1facture.pdf.gz", archive.ToArray())
        t.Write("MandatAl", Header(), Bordereau("1"), Piece("1", refs:={"01|PJ1|facture.pdf"}), Line("100,00"))
        ' PJ2 ends in O and has no 0005 reference, so only one PJ element is expected.
        t.Write("MandatPJ", "PJ|1|PJ1|facture|Facture|facture.pdf|N", "PJ|1|PJ2|autre|Autre|autre.doc|O")
        t.Run()

        Dim pjs = t.Xml().Descendants("PJ").ToList()
        Assert.Single(pjs)
        Dim fichier = pjs(0).Descendants("Fichier").Single()
        ' The Fichier text is the gzip bytes themselves in base64, not the decompressed ABC.
        Assert.Equal(Convert.ToBase64String(archive.ToArray()), fichier.Value)
        Assert.Equal("application/pdf", fichier.Attribute("MIMEType").Value)
        Assert.Equal("PJ1", V(pjs(0), "IdUnique"))
    End Sub

    <Fact>
    Public Sub SignedFileLandsInTheSignedFolderAndVerifies()
        Dim serial = Certificates.Make()
        Dim t As New Transfer
        Directory.CreateDirectory(t.Folder & "signes")
        ' Flag VRAI plus the serial of the certificate just made requests a signed file, and the
        ' accented name tests encoding through signing.
        t.Write("MandatAl", Header("VRAI", serial), Bordereau("1"), Piece("1"), Line("1000,00", tiers:="||T1|01|1||HÔTEL DES SÈVRES|"))
        t.Write("MandatPJ")
        Dim zone = Environment.GetEnvironmentVariable("TZ")
        ' A UTC+14 zone makes any mix-up between local and universal signing time show as hours of
        ' gap in the SigningTime check. ClearCachedData makes TimeZoneInfo reread TZ, and the
        ' finally block restores both.
        Environment.SetEnvironmentVariable("TZ", "Pacific/Kiritimati")
        TimeZoneInfo.ClearCachedData()
        Try
            ' Guards that the zone switch took effect, since otherwise the time check would prove
            ' nothing.
            Assert.Equal(TimeSpan.FromHours(14), TimeZoneInfo.Local.BaseUtcOffset)
            t.Run()
        Finally
            Environment.SetEnvironmentVariable("TZ", zone)
            TimeZoneInfo.ClearCachedData()
        End Try

        Assert.Equal({"Hélios"}, t.Boxes)
        ' A successful signed run leaves no unsigned file under the C:\Helios\ name.
        Assert.Empty(t.Written("C:\Helios\"))
        Dim signed = t.Folder & "signes/" & Assert.Single(t.Written("DEPENSES-", "signes"))
        ' Verification runs on the STA thread through OnUi, as the program itself does.
        Assert.True(t.OnUi(Function() Signature.VerifyXmlFile(signed, serial)))
        Dim doc = XDocument.Load(signed)
        Assert.Equal("HÔTEL DES SÈVRES", V(doc, "Nom"))
        Dim xad As XNamespace = "http://uri.etsi.org/01903/v1.1.1#", ds As XNamespace = "http://www.w3.org/2000/09/xmldsig#"
        ' AdjustToUniversal converts the parsed time to UTC before it is compared with UtcNow.
        Dim signingTime = Date.Parse(doc.Descendants(xad + "SigningTime").Single().Value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal)
        Assert.InRange(Date.UtcNow - signingTime, TimeSpan.Zero, TimeSpan.FromMinutes(5))
        ' The header serial is hex while X509SerialNumber is decimal. The leading 0 stops
        ' BigInteger reading a first hex digit of 8 or more as a sign, so 0FF parses as 255 where
        ' FF would give -1.
        Assert.Equal(Numerics.BigInteger.Parse("0" & serial, Globalization.NumberStyles.HexNumber).ToString(), doc.Descendants(ds + "X509SerialNumber").Single().Value)
        ' Builds the hash from the algorithm URI each digest names, so the checks follow whatever
        ' the signature declares.
        Dim hashNamedIn = Function(e As XElement) CType(CryptoConfig.CreateFromName(e.Element(xad + "DigestMethod").Attribute("Algorithm").Value), HashAlgorithm)
        Dim certDigest = doc.Descendants(xad + "CertDigest").Single()
        Dim certificate = Convert.FromBase64String(doc.Descendants(ds + "X509Certificate").Single().Value)
        Assert.Equal(certDigest.Element(xad + "DigestValue").Value, Convert.ToBase64String(hashNamedIn(certDigest).ComputeHash(certificate)))
        Dim policyHash = doc.Descendants(xad + "SigPolicyHash").Single()
        ' Only the policy digest length is checked: its byte count times 8 must equal the named
        ' hash size, e.g. 32 bytes for a 256-bit hash.
        Assert.Equal(Convert.FromBase64String(policyHash.Element(xad + "DigestValue").Value).Length * 8, hashNamedIn(policyHash).HashSize)
        Dim altered = t.Folder & "altered.xml"
        File.WriteAllText(altered, File.ReadAllText(signed).Replace("<MtHT V=""1000.00"" />", "<MtHT V=""1000.01"" />"))
        ' Confirms the Replace matched the exact serialized MtHT, so the next assert really tests
        ' a changed amount.
        Assert.NotEqual(File.ReadAllText(signed), File.ReadAllText(altered))
        Assert.False(t.OnUi(Function() Signature.VerifyXmlFile(altered, serial)))
    End Sub

    ''' <summary>
    ''' Four failing runs: no MandatAl at all, an empty MandatAl, a serial absent from the store,
    ''' and a missing store directory.
    ''' </summary>
    <Fact>
    Public Sub ErrorPathsWriteNothing()
        Dim missing As New Transfer
        missing.Run()
        ' With no MandatAl, a single box with an empty title is expected.
        Assert.Equal({""}, missing.Boxes)
        Assert.Empty(missing.Written("C:\Helios\"))

        Dim empty As New Transfer
        empty.Write("MandatAl")
        empty.Run()
        ' An empty MandatAl is expected to show no box at all.
        Assert.Empty(empty.Boxes)
        Assert.Empty(empty.Written("C:\Helios\"))

        ' Make puts a certificate in the store whose serial starts with 5, so it cannot match
        ' 7777777777777777.
        Certificates.Make()
        Dim unknown As New Transfer
        Directory.CreateDirectory(unknown.Folder & "signes")
        unknown.Write("MandatAl", Header("VRAI", "7777777777777777"), Bordereau("1"), Piece("1"), Line("100,00"))
        unknown.Write("MandatPJ")
        unknown.Run()
        ' Two boxes in this order: the certificate-reading error, then the signing error.
        Assert.Equal({"Erreur lecture certificat", "Erreur signature"}, unknown.Boxes)
        Assert.Empty(unknown.Written("", "signes"))
        Assert.Empty(unknown.Written("C:\Helios\"))

        ' Mono keeps CurrentUser My as files under .mono/certs/My. Moving that folder aside
        ' removes the store, and the finally block puts it back for later tests.
        Dim store = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "certs", "My")
        Dim noStore As New Transfer
        noStore.Write("MandatAl", Header("VRAI", "7777777777777777"), Bordereau("1"), Piece("1"), Line("100,00"))
        noStore.Write("MandatPJ")
        Directory.Move(store, store & ".away")
        Try
            noStore.Run()
        Finally
            Directory.Move(store & ".away", store)
        End Try
        ' Without a store, only the signing error is expected.
        Assert.Equal({"Erreur signature"}, noStore.Boxes)
    End Sub

    <Fact>
    Public Sub SerializersReadBackWhatTheyWrote()
        Dim folder = New Transfer().Folder
        ' The accented name checks that every writer and reader pair keeps non-ASCII text.
        Dim original As New TInfoTiersDepense With {.Nom = New Base_Texte38 With {.V = "Hélène Éléonore"}}
        Dim nameIn = Function(o As Object) CType(o, TInfoTiersDepense).Nom.V
        ' The asserts expect this value in the root Id attribute of the UTF-8 outputs.
        startMdt.IdSignature = "IDPES1"

        ModUtile.SerializeObject(folder & "latin.xml", original)
        Assert.Equal(original.Nom.V, nameIn(ModUtile.DeSerializeObject(folder & "latin.xml", GetType(TInfoTiersDepense))))
        ModUtile.SerializeObjectUtf8(folder & "utf8.xml", original)
        Assert.Equal(original.Nom.V, nameIn(ModUtile.DeSerializeObject(folder & "utf8.xml", GetType(TInfoTiersDepense))))
        ModUtile.SerializeObjectUtf8AndReplace(folder & "replace.xml", original)
        ' The replace variant is read back both from its file and, next, from its text decoded as
        ' UTF-8.
        Assert.Equal(original.Nom.V, nameIn(ModUtile.DeSerializeObjectUtf8(folder & "replace.xml", GetType(TInfoTiersDepense))))
        Dim text = File.ReadAllText(folder & "replace.xml", System.Text.Encoding.UTF8)
        Assert.Equal(original.Nom.V, nameIn(ModUtile.DeSerializeStrUtf8(text, GetType(TInfoTiersDepense))))
        ' Only the two UTF-8 writers are checked for the ds prefix bound to the XML-DSig namespace
        ' and for the Id attribute.
        For Each written In {"utf8.xml", "replace.xml"}
            Dim root = XDocument.Load(folder & written).Root
            Assert.Equal("http://www.w3.org/2000/09/xmldsig#", root.GetNamespaceOfPrefix("ds").NamespaceName)
            Assert.Equal("IDPES1", root.Attribute("Id").Value)
        Next
    End Sub
End Class
