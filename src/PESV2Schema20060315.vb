' Maps an XML document to classes for System.Xml.Serialization.XmlSerializer. One group follows
' the XML Signature element layout (Signature, SignedInfo, Reference, KeyInfo and their parts) in
' the empty namespace. The other builds nested records in which each leaf value is a small class
' holding one attribute V. There are only public fields and no methods, so the serializer reads
' elements and attributes into fields and writes them back out. Data nests top down: for example,
' TLigneDePiece holds TBlocLignePiece and TTiers, and TTiers holds identity, address and bank
' data. Wherever a choice field appears, its parallel name array must be filled together with the
' item array before writing.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

<System.Xml.Serialization.XmlRootAttribute("Transform", Namespace:="", IsNullable:=false)>  _
Partial Public Class TransformType
    
    ''' <summary>
    ''' XPath children are read as plain strings, and any other child element lands here as an
    ''' XmlElement because of XmlAnyElement, so each entry's runtime type (String or XmlElement) has
    ''' to be tested before use.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute(),  _
     System.Xml.Serialization.XmlElementAttribute("XPath", GetType(String), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Items() As Object
    
    ''' <summary>
    ''' Gathers the loose text nodes between child elements, so Items and Text together carry the
    ''' mixed content of one Transform element.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Text() As String
    
    ''' <summary>
    ''' Written as an attribute rather than a child element, and kept as a plain string.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public Algorithm As String
End Class

<System.Xml.Serialization.XmlRootAttribute("RSAKeyValue", Namespace:="", IsNullable:=false)>  _
Partial Public Class RSAKeyValueType
    
    ''' <summary>
    ''' base64Binary makes the serializer encode the bytes as base64 text on write and decode them
    ''' on read; a Nothing array leaves the Modulus element out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public Modulus() As Byte
    
    ''' <summary>
    ''' Encoded the same way as Modulus; the class does not check that both are present.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public Exponent() As Byte
End Class

<System.Xml.Serialization.XmlRootAttribute("DSAKeyValue", Namespace:="", IsNullable:=false)>  _
Partial Public Class DSAKeyValueType
    
    ''' <summary>
    ''' Each component is a separate optional element holding base64 text; leaving one as Nothing
    ''' drops only that element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public P() As Byte
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public Q() As Byte
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public G() As Byte
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public Y() As Byte
    
    ''' <summary>
    ''' J, Seed and PgenCounter follow the same base64 rule as P, Q, G and Y.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public J() As Byte
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public Seed() As Byte
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
    Public PgenCounter() As Byte
End Class

<System.Xml.Serialization.XmlRootAttribute("KeyValue", Namespace:="", IsNullable:=false)>  _
Partial Public Class KeyValueType
    
    ''' <summary>
    ''' Holds at most one child. RSAKeyValue and DSAKeyValue elements become the matching typed
    ''' objects, and any other element is kept as an XmlElement, so readers must check the runtime
    ''' type of Item.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute(),  _
     System.Xml.Serialization.XmlElementAttribute("RSAKeyValue", GetType(RSAKeyValueType)),  _
     System.Xml.Serialization.XmlElementAttribute("DSAKeyValue", GetType(DSAKeyValueType))>  _
    Public Item As Object
    
    ''' <summary>
    ''' Loose text around the single child element is collected here.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Text() As String
End Class

<System.Xml.Serialization.XmlRootAttribute("KeyInfo", Namespace:="", IsNullable:=false)>  _
Partial Public Class KeyInfoType
    
    ''' <summary>
    ''' MgmtData and KeyName both map to String, so the type alone cannot choose an element name.
    ''' The XmlChoiceIdentifier makes the serializer take the name for Items(i) from
    ''' ItemsElementName(i). For example, the string k1 paired with the KeyName choice is written as
    ''' a KeyName element, while the same string paired with MgmtData is written as a MgmtData
    ''' element. Elements with none of the listed names are kept as XmlElement entries.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MgmtData", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("X509Data", GetType(X509DataType)),  _
     System.Xml.Serialization.XmlElementAttribute("KeyName", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("RetrievalMethod", GetType(RetrievalMethodType)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemsElementName"),  _
     System.Xml.Serialization.XmlElementAttribute("KeyValue", GetType(KeyValueType)),  _
     System.Xml.Serialization.XmlElementAttribute("PGPData", GetType(PGPDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("SPKIData", GetType(SPKIDataType)),  _
     System.Xml.Serialization.XmlAnyElementAttribute()>  _
    Public Items() As Object
    
    ''' <summary>
    ''' Index-aligned with Items, and XmlIgnore keeps it out of the XML itself. Resize or reorder
    ''' both arrays together: a mismatch mislabels elements or makes the serializer fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"),  _
     System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ItemsElementName() As ItemsChoiceType1
    
    ''' <summary>
    ''' Text nodes between KeyInfo children end up here.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Text() As String
    
    ''' <summary>
    ''' Typed as an XML Schema ID but held as a string; it is omitted when Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public Id As String
End Class

<System.Xml.Serialization.XmlRootAttribute("SignatureValue", Namespace:="", IsNullable:=false)>  _
Partial Public Class SignatureValueType
    
    ''' <summary>
    ''' Optional Id attribute, left out of the output when Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public Id As String
    
    ''' <summary>
    ''' The signature bytes form the element's own base64 text content rather than a child element.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="base64Binary")>  _
    Public Value() As Byte
End Class

<System.Xml.Serialization.XmlRootAttribute("DigestMethod", Namespace:="", IsNullable:=false)>  _
Partial Public Class DigestMethodType
    
    ''' <summary>
    ''' Every child node, element or text, is gathered into this one XmlNode array in document
    ''' order, so algorithm parameters pass through a read and write without being modelled.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute(),  _
     System.Xml.Serialization.XmlTextAttribute()>  _
    Public Any() As System.Xml.XmlNode
    
    ''' <summary>
    ''' The algorithm is named by this attribute; the class itself does not act on it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public Algorithm As String
End Class

<System.Xml.Serialization.XmlRootAttribute("Reference", Namespace:="", IsNullable:=false)>  _
Partial Public Class ReferenceType
    
    ''' <summary>
    ''' XmlArrayItem wraps the entries in a Transforms container with one Transform child each.
    ''' IsNullable false keeps Nothing entries from being written as nil elements, and a Nothing
    ''' array drops the container entirely.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Transform", IsNullable:=false)>  _
    Public Transforms() As TransformType
    
    ''' <summary>
    ''' Written as a child element named after the field, or omitted when Nothing.
    ''' </summary>
    Public DigestMethod As DigestMethodType
    
    ''' <summary>
    ''' The digest bytes appear as base64 text inside a DigestValue element, unlike SignatureValue,
    ''' whose bytes are the text of its own class.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
    Public DigestValue() As Byte
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public Id As String
    
    ''' <summary>
    ''' URI and Type are attributes beside Id; all three are optional and are omitted when Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public URI As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public Type As String
End Class

<System.Xml.Serialization.XmlRootAttribute("SignatureMethod", Namespace:="", IsNullable:=false)>  _
Partial Public Class SignatureMethodType
    
    ''' <summary>
    ''' Held as a String even though it is typed integer, so the class applies no numeric range; a
    ''' Nothing value omits the element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>  _
    Public HMACOutputLength As String
    
    ''' <summary>
    ''' HMACOutputLength is matched by its own field, so only the remaining text and elements are
    ''' gathered here.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(),  _
     System.Xml.Serialization.XmlAnyElementAttribute()>  _
    Public Any() As System.Xml.XmlNode
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public Algorithm As String
End Class

<System.Xml.Serialization.XmlRootAttribute("CanonicalizationMethod", Namespace:="", IsNullable:=false)>  _
Partial Public Class CanonicalizationMethodType
    
    ''' <summary>
    ''' Like DigestMethod, all child content is kept as raw XmlNode objects in document order.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(),  _
     System.Xml.Serialization.XmlAnyElementAttribute()>  _
    Public Any() As System.Xml.XmlNode
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
    Public Algorithm As String
End Class

<System.Xml.Serialization.XmlRootAttribute("SignedInfo", Namespace:="", IsNullable:=false)>  _
Partial Public Class SignedInfoType
    
    ''' <summary>
    ''' CanonicalizationMethod and SignatureMethod are single child elements, each left out when
    ''' Nothing.
    ''' </summary>
    Public CanonicalizationMethod As CanonicalizationMethodType
    
    Public SignatureMethod As SignatureMethodType
    
    ''' <summary>
    ''' Unlike Transforms, Reference entries are written as repeated Reference elements directly
    ''' under SignedInfo with no wrapper, because XmlElement rather than XmlArrayItem is applied to
    ''' the array.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Reference")>  _
    Public Reference() As ReferenceType
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public Id As String
End Class

<System.Xml.Serialization.XmlIncludeAttribute(GetType(PESSignatureType)),  _
 System.Xml.Serialization.XmlRootAttribute("Signature", Namespace:="", IsNullable:=false)>  _
Partial Public Class SignatureType
    
    ''' <summary>
    ''' The XmlInclude on this class lets a PESSignatureType instance be stored wherever
    ''' SignatureType is declared; it is written with an xsi:type marker so that a read restores the
    ''' derived type.
    ''' </summary>
    Public SignedInfo As SignedInfoType
    
    Public SignatureValue As SignatureValueType
    
    Public KeyInfo As KeyInfoType
    
    ''' <summary>
    ''' Bracketed because Object is a Visual Basic keyword; XmlElement keeps the XML name Object and
    ''' writes each entry as a repeated sibling.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Object")>  _
    Public [Object]() As ObjectType
    
    ''' <summary>
    ''' Optional Id attribute on the Signature element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public Id As String
End Class

Partial Public Class PESSignatureType
    Inherits SignatureType
End Class

Partial Public Class Base_Texte34
    
    ''' <summary>
    ''' Each Base_ and T wrapper here stores its single value in an attribute named V, so its
    ''' element carries no text of its own. This V is a plain String with no length or character
    ''' check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Texte11
    
    ''' <summary>
    ''' Same single-attribute pattern, again an unchecked String.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Alphanum5
    
    ''' <summary>
    ''' V is a String, so leading zeros survive and nothing is parsed.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Alphanum11
    
    ''' <summary>
    ''' Another String-valued V attribute with no format check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Alphanum4
    
    ''' <summary>
    ''' String-valued V, written only when not Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class TBancaire
    
    ''' <summary>
    ''' CodeEtab and CodeGuic both use Base_Alphanum5, and BIC and IdBancInt both use
    ''' Base_Alphanum11, so an entry's type cannot tell which element it is, and ItemElementName
    ''' supplies the name for each index. For example, two Base_Alphanum5 entries named CodeEtab
    ''' then CodeGuic are written as a CodeEtab element followed by a CodeGuic element, and swapping
    ''' the names swaps the output.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CodeEtab", GetType(Base_Alphanum5), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName"),  _
     System.Xml.Serialization.XmlElementAttribute("IdPayInt", GetType(Base_Alphanum4), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("IdCpte", GetType(Base_Texte11), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("IBAN", GetType(Base_Texte34), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("BIC", GetType(Base_Alphanum11), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("IdBancInt", GetType(Base_Alphanum11), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("CodeGuic", GetType(Base_Alphanum5), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("CleRib", GetType(Base_Num2), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Item() As Object
    
    ''' <summary>
    ''' Index-aligned with Item and never written itself because of XmlIgnore. It must have the same
    ''' length as Item; on read, the serializer fills it in the order the elements occur.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemElementName"),  _
     System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ItemElementName() As ItemChoiceType
    
    ''' <summary>
    ''' LibBanc, TitCpte and DteBanc follow the choice group as ordinary optional elements, each
    ''' omitted when Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public LibBanc As Base_Texte24
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public TitCpte As Base_Texte32
    
    ''' <summary>
    ''' Uses the date-only wrapper, so any time of day is lost.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public DteBanc As Base_Date
End Class

Partial Public Class Base_Texte24
    
    ''' <summary>
    ''' String-valued V with no length check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Texte32
    
    ''' <summary>
    ''' String-valued V with no length check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Date
    
    ''' <summary>
    ''' The date data type writes only the calendar date as yyyy-MM-dd, so any time of day set on V
    ''' is dropped. As a value type V is always written, and an unset value writes 0001-01-01.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="date")>  _
    Public V As Date
End Class

Partial Public Class Base_Num3
    
    ''' <summary>
    ''' V is a String, so leading zeros are kept and no digit check is done.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Texte5
    
    ''' <summary>
    ''' V is a String; the class enforces nothing on its content.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class TAdresseTypAdr
    
    ''' <summary>
    ''' V is an enumeration, so on read the attribute text must match one of TAdresseTypAdrV's XML
    ''' names or deserialization fails; as a value type it is always written.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TAdresseTypAdrV
End Class

Partial Public Class TAdresse
    
    ''' <summary>
    ''' Each address part is its own element with its content in the wrapper's V attribute; a
    ''' Nothing part drops only that element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public TypAdr As TAdresseTypAdr
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Adr1 As Base_Texte38
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Adr2 As Base_Texte38
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Adr3 As Base_Texte38
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CP As Base_Texte5
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Ville As Base_Texte38
    
    ''' <summary>
    ''' CodRes is a Base_Booleen, whose V is an Integer, so the flag is written as a number rather
    ''' than as true or false text.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CodRes As Base_Booleen
    
    ''' <summary>
    ''' CodPays holds its code as a String through Base_Num3, keeping any leading zeros.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CodPays As Base_Num3
    
    ''' <summary>
    ''' Only the date part of DteAdr reaches the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public DteAdr As Base_Date
End Class

Partial Public Class Base_Texte38
    
    ''' <summary>
    ''' String-valued V shared by the address lines, the city and the name fields.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Booleen
    
    ''' <summary>
    ''' An Integer rather than a Boolean, so any Int32 value is accepted on read, and an unset value
    ''' writes 0.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As Integer
End Class

Partial Public Class TNatJur
    
    ''' <summary>
    ''' Enumeration-valued V: unknown attribute text makes deserialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TNatJurV
End Class

Partial Public Class TCatTiers
    
    ''' <summary>
    ''' Same enum rule as TNatJur, using TCatTiersV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TCatTiersV
End Class

Partial Public Class TNatIdTiers
    
    ''' <summary>
    ''' Same enum rule, using TNatIdTiersV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TNatIdTiersV
End Class

Partial Public Class TInfoTiersDepense
    
    ''' <summary>
    ''' Identity fields come first, then the category and legal-form enum wrappers, then the name
    ''' parts as text wrappers; all are optional elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdTiers As Base_Texte15
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public NatIdTiers As TNatIdTiers
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public DteIdTiers As Base_Date
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public RefTiers As Base_Texte30
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CatTiers As TCatTiers
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public NatJur As TNatJur
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Civilite As Base_Texte10
    
    ''' <summary>
    ''' Nom, ComplNom and Prenom share Base_Texte38, so the same String V carries each of them.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Nom As Base_Texte38
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public ComplNom As Base_Texte38
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Prenom As Base_Texte38
End Class

Partial Public Class Base_Texte30
    
    ''' <summary>
    ''' String-valued V with no format check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Texte10
    
    ''' <summary>
    ''' String-valued V, used by both Civilite and IdRegie.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class TTiers
    
    ''' <summary>
    ''' Bundles the identity, address and bank-account records for one Tiers element, each omitted
    ''' when Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public InfoTiers As TInfoTiersDepense
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Adresse As TAdresse
    
    ''' <summary>
    ''' Points to TBancaire, whose Item and ItemElementName arrays must stay aligned before this
    ''' record is written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CpteBancaire As TBancaire
End Class

Partial Public Class Base_Texte25
    
    ''' <summary>
    ''' String-valued V, used by both IdConv and IdActif.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class TLiensIdent
    
    ''' <summary>
    ''' Each link below is an independent optional element; the class requires none of them.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdConv As Base_Texte25
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdMarche As Base_Texte30
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdEmpruntOrdo As Base_Texte24
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdActif As Base_Texte25
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdRegie As Base_Texte10
End Class

Partial Public Class TNatPceOrig
    
    ''' <summary>
    ''' Enumeration-valued V; text outside TNatPceOrigV fails on read.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TNatPceOrigV
End Class

Partial Public Class TRattachPiece
    
    ''' <summary>
    ''' A link to an earlier piece, given by its kind, a year wrapper, a piece number and a line
    ''' number.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public NatPceOrig As TNatPceOrig
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public ExerRat As Base_Annee
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdPceOrig As Base_Num13
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdLigneOrig As Base_Num6
End Class

Partial Public Class Base_Num13
    
    ''' <summary>
    ''' V is a String, so a 13-character value with leading zeros passes through unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Num6
    
    ''' <summary>
    ''' String-valued V, also used by IdLigne in TInfoLignePce.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Alphanum15
    
    ''' <summary>
    ''' String-valued V with no character check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class TCodOpSpec
    
    ''' <summary>
    ''' Enumeration-valued V from TCodOpSpecV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TCodOpSpecV
End Class

Partial Public Class TOpSpec
    
    ''' <summary>
    ''' Pairs an enum code with a free String identifier.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CodOpSpec As TCodOpSpec
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdOpSpec As Base_Alphanum15
End Class

Partial Public Class TInfoTVAHLM
    
    ''' <summary>
    ''' RecTVA is an Integer flag and MtHtRes a Decimal amount.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public RecTVA As Base_Booleen
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public MtHtRes As Base_Montant
End Class

Partial Public Class Base_Montant
    
    ''' <summary>
    ''' Decimal keeps amounts exact in base ten, so 0.1 + 0.2 gives exactly 0.3. The serializer
    ''' writes it with the invariant culture, so the decimal separator is a period on any machine
    ''' locale.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As Decimal
End Class

Partial Public Class TCodePaiement
    
    ''' <summary>
    ''' Enumeration-valued V from TCodePaiementV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TCodePaiementV
End Class

Partial Public Class Base_Texte70
    
    ''' <summary>
    ''' String-valued V used by both LibVir1 and LibVir2.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Texte20
    
    ''' <summary>
    ''' String-valued V with no length check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Alphanum10
    
    ''' <summary>
    ''' String-valued V with no character check.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Num10
    
    ''' <summary>
    ''' String-valued V used by both Fonction and Operation.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class Base_Num12
    
    ''' <summary>
    ''' String-valued V used by both Nature and CpteTiers.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As String
End Class

Partial Public Class TInfoLignePce
    
    ''' <summary>
    ''' One piece line: identifiers, coding fields, labels, payment mode, amounts and attachment
    ''' references, all optional elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdLigne As Base_Num6
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Nature As Base_Num12
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Fonction As Base_Num10
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Operation As Base_Num10
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CptAna As Base_Alphanum10
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Facture As Base_Texte20
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public LibVir1 As Base_Texte70
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public LibVir2 As Base_Texte70
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public ModRegl As TCodePaiement
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public TVAIntraCom As Base_Booleen
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CpteTiers As Base_Num12
    
    ''' <summary>
    ''' MtHT, MtTVA and MtFactHT are separate Decimal wrappers, and the class keeps no arithmetic
    ''' relation between them.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public MtHT As Base_Montant
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public MtTVA As Base_Montant
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public MtFactHT As Base_Montant
    
    ''' <summary>
    ''' Written as repeated PJRef elements with no wrapper, and a Nothing or empty array writes
    ''' none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PJRef", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public PJRef() As TPJReference
End Class

Partial Public Class TPJReference
    
    ''' <summary>
    ''' Support is an enum wrapper, while IdUnique and NomPJ are text wrappers.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Support As TPJReferenceSupport
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public IdUnique As Base_Alphanum50
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public NomPJ As Base_Texte100
End Class

Partial Public Class TPJReferenceSupport
    
    ''' <summary>
    ''' Enumeration-valued V from TPJReferenceSupportV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TPJReferenceSupportV
End Class

Partial Public Class TBlocLignePiece
    
    ''' <summary>
    ''' Groups line details, TVA data, a special operation, a link to an earlier piece and
    ''' identifiers, each optional.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public InfoLignePce As TInfoLignePce
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public InfoTVAHLM As TInfoTVAHLM
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public OpSpec As TOpSpec
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public RattachPiece As TRattachPiece
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public LiensIdent As TLiensIdent
End Class

Partial Public Class TLigneDePiece
    
    ''' <summary>
    ''' The unit that pairs a line block with its Tiers record.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public BlocLignePiece As TBlocLignePiece
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Tiers As TTiers
End Class

Partial Public Class Base_Taux
    
    ''' <summary>
    ''' Decimal V, so a rate is stored exactly and written with a period separator.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As Decimal
End Class

Partial Public Class TCodIntMor
    
    ''' <summary>
    ''' Enumeration-valued V from TCodIntMorV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TCodIntMorV
End Class

Partial Public Class TDGP
    
    ''' <summary>
    ''' Dgp is an Integer flag, followed by start and end dates, a duration, an interest code enum
    ''' and a Decimal rate.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Dgp As Base_Booleen
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public DteDebDgp As Base_Date
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public DteFinDgp As Base_Date
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public DureeDgp As Base_Num2
    
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public CodIntMor As TCodIntMor
    
    ''' <summary>
    ''' Base_Taux keeps the rate as an exact Decimal.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public TxIntMor As Base_Taux
End Class

Partial Public Class TNatPce
    
    ''' <summary>
    ''' Enumeration-valued V from TNatPceV.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TNatPceV
End Class

Partial Public Class TTypPce
    
    ''' <summary>
    ''' Enumeration-valued V from TTypPceV; unknown text fails on read.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public V As TTypPceV
End Class
