''' <summary>The rules of the transfer, each checked on what the program wrote.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Runs one unsigned transfer, with the header records first and then the body parts in order,
    ''' plus an empty MandatPJ, and returns the single expense file.
    ''' </summary>
    Private Shared Function Transfer(header As String(), ParamArray body() As Object) As XDocument
        Dim t As New Transfer
        ' Wrapping header in an Object array makes Concat treat it as one part, which Write then
        ' flattens line by line.
        t.Write("MandatAl", New Object() {header}.Concat(body).ToArray())
        t.Write("MandatPJ")
        t.Run()
        Return t.Xml()
    End Function

    ''' <summary>
    ''' Returns every piece across all bordereaux, in document order.
    ''' </summary>
    Private Shared Function Pieces(doc As XDocument) As List(Of XElement)
        Return doc.Descendants("Piece").ToList()
    End Function

    ''' <summary>
    ''' Codes are written with two digits, so 2 becomes 02 and 18 stays 18. NatJur is shifted down
    ''' by one: tiers value 3 gives 02, and the default 1 gives 00.
    ''' </summary>
    <Fact>
    Public Sub ExportCodesAreOneBased()
        Dim doc = Transfer(Header(), Bordereau("1", type:="2", count:="2"),
                           Piece("1", type:="2", nature:="18", mode:="5"), Line("10,00", tiers:="||T1|01|3||DUPONT|"),
                           Piece("2", type:="1", nature:="1", mode:="1"), Line("10,00"))
        Assert.Equal("02", V(doc, "TypBord"))
        Dim p = Pieces(doc)
        Assert.Equal({"02", "01"}, p.Select(Function(x) V(x, "TypPce")))
        Assert.Equal({"18", "01"}, p.Select(Function(x) V(x, "NatPce")))
        Assert.Equal({"05", "01"}, p.Select(Function(x) V(x, "ModRegl")))
        Assert.Equal({"02", "00"}, p.Select(Function(x) V(x, "NatJur")))
    End Sub

    ''' <summary>
    ''' Builds six pieces, one per payment mode from 1 to 6, with each piece id equal to its mode.
    ''' Only modes 3, 5 and 6 are expected to carry LibVir1, filled from the 0005 objet, e.g. Objet
    ''' 3.
    ''' </summary>
    <Fact>
    Public Sub TransferLabelOnlyForModes356()
        Dim body As New List(Of Object) From {Bordereau("1", count:="6")}
        For Each mode In {"1", "2", "3", "4", "5", "6"}
            body.Add(Piece(mode, mode:=mode))
            body.Add(Line("10,00"))
        Next
        Dim labelled = Pieces(Transfer(Header(), body.ToArray())).Where(Function(x) x.Descendants("LibVir1").Any())
        Assert.Equal({"3", "5", "6"}, labelled.Select(Function(x) V(x, "IdPce")))
        Assert.Equal("Objet 3", V(labelled.First(), "LibVir1"))
    End Sub

    ''' <summary>
    ''' A RIB with empty country, BIC and IBAN gives six domestic elements. Mode 5 with BIC and IBAN
    ''' gives BIC, IBAN, LibBanc and TitCpte, with the country FR prefixed to the IBAN. Mode 1, and
    ''' piece types 3 and 4, get no account despite a RIB.
    ''' </summary>
    <Fact>
    Public Sub BankAccountFormAndAbsence()
        Const rib = "30004|00550|12345678901|12|BANQUE|TITULAIRE||||"
        Dim doc = Transfer(Header(), Bordereau("1", count:="4"),
                           Piece("1", mode:="3"), Line("10,00", bank:=rib),
                           Piece("2", mode:="5"), Line("10,00", bank:="30004|00550|12345678901|12|BANQUE|TITULAIRE|FR|BNPAFRPP||7630004005501234567890112"),
                           Piece("3", mode:="1"), Line("10,00", bank:=rib),
                           Piece("4", type:="3", mode:="3"), Line("10,00", bank:=rib),
                           Piece("5", type:="4", mode:="3"), Line("10,00", bank:=rib))
        ' SingleOrDefault gives Nothing for a piece with no account and throws if a piece has two.
        Dim accounts = Pieces(doc).Select(Function(x) x.Descendants("CpteBancaire").SingleOrDefault()).ToList()
        Assert.Equal({"CodeEtab", "CodeGuic", "IdCpte", "CleRib", "LibBanc", "TitCpte"}, accounts(0).Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal({"30004", "00550", "12345678901", "12"}, accounts(0).Elements().Take(4).Select(Function(e) e.Attribute("V").Value))
        Assert.Equal({"BIC", "IBAN", "LibBanc", "TitCpte"}, accounts(1).Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal("FR7630004005501234567890112", V(accounts(1), "IBAN"))
        Assert.All(accounts.Skip(2), Sub(a) Assert.Null(a))
    End Sub

    ''' <summary>
    ''' Tiers 1 has IdTiers, NatJur 2 and a complement: expect ComplNom and NatIdTiers 2 written as
    ''' 01. Tiers 2 has NatJur 1 and an empty IdTiers: its last field becomes Prenom, and both
    ''' identifier elements are omitted.
    ''' </summary>
    <Fact>
    Public Sub TiersNameComplementAndIdentifierNature()
        Dim doc = Transfer(Header(), Bordereau("1"), Piece("1"),
                           Line("10,00", tiers:="12345678900011|2|T1|20|2||PAPETERIE|CENTRALE"),
                           Line("10,00", tiers:="|2|T2|20|1|M.|MARTIN|Jean"))
        Dim tiers = doc.Descendants("InfoTiers").ToList()
        Assert.Equal("CENTRALE", V(tiers(0), "ComplNom"))
        Assert.Empty(tiers(0).Elements("Prenom"))
        Assert.Equal("01", V(tiers(0), "NatIdTiers"))
        Assert.Equal("Jean", V(tiers(1), "Prenom"))
        Assert.Empty(tiers(1).Elements("ComplNom"))
        Assert.Empty(tiers(1).Elements("IdTiers"))
        Assert.Empty(tiers(1).Elements("NatIdTiers"))
    End Sub

    ''' <summary>
    ''' Zero rate and zero VAT drop all four elements. A rate of 2,50 adds CodIntMor 01 and TxIntMor
    ''' 2.50, and VAT of 2,00 appears as 2.00.
    ''' </summary>
    <Fact>
    Public Sub LateInterestAndVatOnlyWhenNonZero()
        Dim withZero = Transfer(Header(rate:="0,00"), Bordereau("1", tva:="0,00"), Piece("1"), Line("10,00", "0,00"))
        Assert.Empty(withZero.Descendants("CodIntMor"))
        Assert.Empty(withZero.Descendants("TxIntMor"))
        Assert.Empty(withZero.Descendants("MtBordTVA"))
        Assert.Empty(withZero.Descendants("MtTVA"))

        Dim withRate = Transfer(Header(rate:="2,50"), Bordereau("1", tva:="2,00"), Piece("1"), Line("10,00", "2,00"))
        Assert.Equal("01", V(withRate, "CodIntMor"))
        Assert.Equal("2.50", V(withRate, "TxIntMor"))
        Assert.Equal("2.00", V(withRate, "MtBordTVA"))
        Assert.Equal("2.00", V(withRate, "MtTVA"))
    End Sub
End Class
