' Enums that map fixed code lists to the exact text the .NET XmlSerializer writes and reads. The
' four choice enums keep their member names and drop out of any exported schema. Every other enum
' attaches a two-digit or one-digit code to each member through XmlEnum. The integer behind a
' member exists only in memory. The XML carries only the attribute text, so renumbering members
' leaves files unchanged, while editing an XmlEnum string changes what is written and what is
' accepted.
Imports System.Xml.Serialization

''' <summary>
''' Member names, not values, are what get matched against element names in a choice. Renaming a
''' member therefore breaks that pairing even though the number stays the same.
''' </summary>
<XmlType(IncludeInSchema:=False)>
Public Enum ItemChoiceType As Integer
    IdBancInt = 0
    IBAN = 1
    IdPayInt = 2
    BIC = 3
    CleRib = 4
    CodeGuic = 5
    CodeEtab = 6
    IdCpte = 7
End Enum

<XmlType(IncludeInSchema:=False)>
Public Enum ItemChoiceType1 As Integer
    PGPKeyPacket = 0
    PGPKeyID = 1
    ''' <summary>
    ''' "##any:" marks the wildcard branch, which stands for any element not named by another member
    ''' of this enum.
    ''' </summary>
    <XmlEnum("##any:")>
    Item = 2
End Enum

<XmlType(IncludeInSchema:=False)>
Public Enum ItemsChoiceType As Integer
    X509SubjectName = 0
    X509IssuerSerial = 1
    X509Certificate = 2
    X509SKI = 3
    <XmlEnum("##any:")>
    Item = 4
    ''' <summary>
    ''' X509CRL is numbered after the wildcard. The position matters only to in-memory comparisons,
    ''' because the serializer writes the member name.
    ''' </summary>
    X509CRL = 5
End Enum

<XmlType(IncludeInSchema:=False)>
Public Enum ItemsChoiceType1 As Integer
    X509Data = 0
    PGPData = 1
    <XmlEnum("##any:")>
    Item = 2
    KeyValue = 3
    SPKIData = 4
    MgmtData = 5
    KeyName = 6
    RetrievalMethod = 7
End Enum

''' <summary>
''' Item2 holds 2 and is written as "2". Here the number and the text coincide, which is not true of
''' the two-digit enums below.
''' </summary>
Public Enum TAdresseTypAdrV As Integer
    <XmlEnum("0")>
    Item0 = 0
    <XmlEnum("1")>
    Item1 = 1
    <XmlEnum("2")>
    Item2 = 2
End Enum

''' <summary>
''' Item20 holds 1 but is written "20", and reading "20" gives back 1. A field left at its zero
''' default is serialized as "01". Any text outside this list fails on deserialization.
''' </summary>
Public Enum TCatTiersV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("20")>
    Item20 = 1
    <XmlEnum("21")>
    Item21 = 2
    <XmlEnum("22")>
    Item22 = 3
    <XmlEnum("23")>
    Item23 = 4
    <XmlEnum("24")>
    Item24 = 5
    <XmlEnum("25")>
    Item25 = 6
    <XmlEnum("26")>
    Item26 = 7
    <XmlEnum("27")>
    Item27 = 8
    <XmlEnum("28")>
    Item28 = 9
    <XmlEnum("29")>
    Item29 = 10
    <XmlEnum("50")>
    Item50 = 11
    <XmlEnum("60")>
    Item60 = 12
    <XmlEnum("61")>
    Item61 = 13
    <XmlEnum("62")>
    Item62 = 14
    <XmlEnum("63")>
    Item63 = 15
    <XmlEnum("64")>
    Item64 = 16
    <XmlEnum("65")>
    Item65 = 17
    <XmlEnum("70")>
    Item70 = 18
    <XmlEnum("71")>
    Item71 = 19
    <XmlEnum("72")>
    Item72 = 20
    <XmlEnum("73")>
    Item73 = 21
    <XmlEnum("74")>
    Item74 = 22
End Enum

Public Enum TCodIntMorV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
End Enum

Public Enum TCodOpSpecV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
    <XmlEnum("05")>
    Item05 = 4
End Enum

''' <summary>
''' Codes "01" to "11" sit on values 0 to 10, so each value is its code minus one. Item07 holds 6.
''' </summary>
Public Enum TCodePaiementV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
    <XmlEnum("05")>
    Item05 = 4
    <XmlEnum("06")>
    Item06 = 5
    <XmlEnum("07")>
    Item07 = 6
    <XmlEnum("08")>
    Item08 = 7
    <XmlEnum("09")>
    Item09 = 8
    <XmlEnum("10")>
    Item10 = 9
    <XmlEnum("11")>
    Item11 = 10
End Enum

Public Enum TDomaineV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
    <XmlEnum("05")>
    Item05 = 4
    <XmlEnum("06")>
    Item06 = 5
    <XmlEnum("07")>
    Item07 = 6
    <XmlEnum("08")>
    Item08 = 7
    <XmlEnum("09")>
    Item09 = 8
End Enum

Public Enum TNatIdTiersV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
End Enum

''' <summary>
''' This list starts at "00", so a zero default writes "00", not "01".
''' </summary>
Public Enum TNatJurV As Integer
    <XmlEnum("00")>
    Item00 = 0
    <XmlEnum("01")>
    Item01 = 1
    <XmlEnum("02")>
    Item02 = 2
    <XmlEnum("03")>
    Item03 = 3
    <XmlEnum("04")>
    Item04 = 4
    <XmlEnum("05")>
    Item05 = 5
    <XmlEnum("06")>
    Item06 = 6
    <XmlEnum("07")>
    Item07 = 7
    <XmlEnum("08")>
    Item08 = 8
    <XmlEnum("09")>
    Item09 = 9
    <XmlEnum("10")>
    Item10 = 10
    <XmlEnum("11")>
    Item11 = 11
End Enum

Public Enum TNatPceOrigV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
End Enum

Public Enum TNatPceV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
    <XmlEnum("05")>
    Item05 = 4
    <XmlEnum("06")>
    Item06 = 5
    <XmlEnum("07")>
    Item07 = 6
    <XmlEnum("08")>
    Item08 = 7
    <XmlEnum("09")>
    Item09 = 8
    <XmlEnum("10")>
    Item10 = 9
    <XmlEnum("11")>
    Item11 = 10
    <XmlEnum("12")>
    Item12 = 11
    <XmlEnum("13")>
    Item13 = 12
    <XmlEnum("14")>
    Item14 = 13
    <XmlEnum("15")>
    Item15 = 14
    ''' <summary>
    ''' Item18 takes 15 directly after Item15's 14. With no member for "16" or "17", those texts are
    ''' rejected when read.
    ''' </summary>
    <XmlEnum("18")>
    Item18 = 15
End Enum

Public Enum TPJReferenceSupportV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
End Enum

Public Enum TTypBordV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
End Enum

''' <summary>
''' Thirteen codes, "01" to "13", map onto 0 to 12. For example, Item13 holds 12.
''' </summary>
Public Enum TTypPceV As Integer
    <XmlEnum("01")>
    Item01 = 0
    <XmlEnum("02")>
    Item02 = 1
    <XmlEnum("03")>
    Item03 = 2
    <XmlEnum("04")>
    Item04 = 3
    <XmlEnum("05")>
    Item05 = 4
    <XmlEnum("06")>
    Item06 = 5
    <XmlEnum("07")>
    Item07 = 6
    <XmlEnum("08")>
    Item08 = 7
    <XmlEnum("09")>
    Item09 = 8
    <XmlEnum("10")>
    Item10 = 9
    <XmlEnum("11")>
    Item11 = 10
    <XmlEnum("12")>
    Item12 = 11
    <XmlEnum("13")>
    Item13 = 12
End Enum
