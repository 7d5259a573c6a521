''' <summary>
''' Records of a MandatAl export, in the French form the program reads (dd/MM/yyyy, 1500,00).
''' </summary>
Friend Module Export
    ''' <summary>0001 (flag, signed folder, serial, late-interest rate), 0002 and 0003.</summary>
    Public Function Header(Optional flag As String = "FAUX", Optional serial As String = "", Optional rate As String = "0,00") As String()
        Return {"0001|2|001|02|12|" & flag & "|signes/|Ordonnateur|75001|Paris|PES1|" & serial & "|Mairie|" & rate,
                "0002|15/12/2026|0123456|001|02|COMMUNE D'EXEMPLE|21750001600019|",
                "0003|2"}
    End Function

    Public Function Bordereau(id As String, Optional type As String = "1", Optional count As String = "1", Optional ht As String = "100,00", Optional tva As String = "0,00") As String
        Return $"0004|2026|{id}|15/12/2026|{type}|{count}|{ht}|{tva}|0,00"
    End Function

    ''' <summary>One 0005 per attachment reference ("support|IdUnique|name"), then the 0006.</summary>
    Public Function Piece(id As String, Optional type As String = "1", Optional nature As String = "1", Optional mode As String = "3", Optional refs As String() = Nothing) As String()
        Dim lines = If(refs, {"||"}).Select(Function(ref) $"0005|{id}|{type}|{nature}|Objet {id}|{ref}|31/12/2026").ToList()
        lines.Add("0006|15/12/2026|14/01/2027|30|" & mode)
        Return lines.ToArray()
    End Function

    ''' <summary>
    ''' 0007 to 0014 of one line. tiers: IdTiers|NatIdTiers|RefTiers|CatTiers|NatJur|Civilite|Nom|ComplNom.
    ''' bank: CodeEtab|CodeGuic|IdCpte|CleRib|LibBanc|TitCpte|Pays|BIC|SEPA|IBAN.
    ''' </summary>
    Public Function Line(ht As String, Optional tva As String = "0,00", Optional tiers As String = "||T1|01|1||DUPONT|", Optional bank As String = "|||||||||") As String()
        Return {$"0007|1|6064|020|||F1|0|{ht}|{tva}|401", "0010||||", "0011||||", "0012|" & tiers,
                "0013|0|1 rue Haute|||75001|Paris|1||", "0014|" & bank}
    End Function

    ''' <summary>The V attribute of the first element of that name below e.</summary>
    Public Function V(e As XContainer, name As String) As String
        Return e.Descendants(name).First().Attribute("V").Value
    End Function
End Module
