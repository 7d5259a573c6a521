' Converts objects to and from XML files with XmlSerializer, and declares the serializable types
' of a PES_Aller document and of the pieces of its XML signature. SerializeObject and
' DeSerializeObject write and read plain Latin-1 text (code page 28591). The two namespace-aware
' writers give every output fixed prefixes, serialize into a string, and patch that text before
' writing it. They read startMdt.IdSignature, so that value must be set before they are called.
' MonSignedXml widens SignedXml's lookup of referenced Id values to the SignedProperties held in
' the signature's own DataObjects.
Imports System.IO
Imports System.Security.Cryptography.Xml
Imports System.Xml.Serialization
Imports System.Xml

Module ModUtile
    Public Sub SerializeObject(ByVal filename As String, _
        ByVal aObject As Object)
        ' The serializer is built from the runtime type, so a derived object is written with its
        ' own members; a Nothing aObject throws here, before the file is touched.
        Dim x As New XmlSerializer(aObject.GetType)
        ' Append is False, so an existing file is overwritten; the XML declaration names the
        ' writer's encoding, iso-8859-1.
        Using s As New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(28591))
            x.Serialize(s, aObject)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the whole document in memory, patches two spots in the text, then writes it as UTF-8
    ''' without a byte-order mark. Serialization errors are shown in a message box instead of being
    ''' raised to the caller.
    ''' </summary>
    Public Sub SerializeObjectUtf8AndReplace(ByVal filename As String, ByVal aObject As Object)
        Dim Utf8Enc As New System.Text.UTF8Encoding(False)
        Dim x As New XmlSerializer(aObject.GetType)
        Dim s As New StringWriter()
        ' ouverture du fichier à vide pour écraser le contenu precedemment créé
        Dim sw As StreamWriter
        Try

            Dim ns As XmlSerializerNamespaces = New XmlSerializerNamespaces()
            ' XmlSerializerNamespaces keys by prefix, so the next Add replaces this empty mapping
            ' and p ends bound to the pes_v2 namespace, the one PES_Aller's XmlRoot uses; the root
            ' is therefore written as p:PES_Aller.
            ns.Add("p", "")
            ns.Add("p", "http://www.minefi.gouv.fr/cp/helios/pes_v2/Rev0/aller")
            ns.Add("acta", "http://www.minefi.gouv.fr/cp/helios/pes/etatactif/r0/aller")
            ns.Add("buda", "http://www.minefi.gouv.fr/cp/helios/pes/budget/r0/aller")
            ns.Add("cm", "http://www.minefi.gouv.fr/cp/helios/pes/commun")
            ns.Add("depa", "http://www.minefi.gouv.fr/cp/helios/pes/depense/r0/aller")
            ' The value carries quote characters and startMdt.IdSignature after the digest
            ' namespace. The serializer escapes them as &quot;, and the replace below turns them
            ' back, so the text ends as an Id attribute beside xmlns:ds.
            ns.Add("ds", "http://www.w3.org/2000/09/xmldsig#"" Id= """ & startMdt.IdSignature)
            ns.Add("empa", "http://www.minefi.gouv.fr/cp/helios/pes/emprunt/r0/aller")
            ns.Add("mara", "http://www.minefi.gouv.fr/cp/helios/pes/marche/r0/aller")
            ns.Add("reca", "http://www.minefi.gouv.fr/cp/helios/pes/recette/r0/aller")
            ns.Add("rola", "http://www.minefi.gouv.fr/cp/helios/pes/role/r0/aller")
            ns.Add("xad", "http://uri.etsi.org/01903/v1.1.1#")

            ns.Add("xenc", "http://www.w3.org/2001/04/xmlenc#")
            ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
            ' Every prefix in ns is declared on the root element, whether or not any element uses
            ' it; the Unqualified children carry no prefix.
            x.Serialize(s, aObject, ns)
            ' Lets the Windows Forms message loop run pending events, such as repaints, before the
            ' method goes on.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
        Dim strResult As String = s.ToString

        s.Close()
        ' A StringWriter always makes the XML declaration say utf-16. Only that first occurrence is
        ' rewritten, to the UTF-8 (without a byte-order mark) that the file is written in below.
        strResult = Replace(strResult, "utf-16", "UTF-8", 1, 1)
        ' Only the quotes of the ds declaration are turned back; quotes in the data stay escaped.
        strResult = strResult.Replace("xmldsig#&quot; Id= &quot;", "xmldsig#"" Id= """)

        sw = New StreamWriter(filename, False, Utf8Enc)
        sw.Write(strResult)
        sw.Close()
    End Sub

    ''' <summary>
    ''' The output is ISO-8859-1, not UTF-8: the stream is Latin-1 and the declaration is rewritten
    ''' to say iso-8859-1. The file is opened and emptied before the Try, so if serialization fails
    ''' the message box is shown and the file is closed empty.
    ''' </summary>
    Public Sub SerializeObjectUtf8(ByVal filename As String, ByVal aObject As Object)


        Dim x As New XmlSerializer(aObject.GetType)
        ' ouverture du fichier à vide pour écraser le contenu precedemment créé
        Dim LatinEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
        Dim sw As New StreamWriter(filename, False, LatinEnc)

        Try

            Dim ns As XmlSerializerNamespaces = New XmlSerializerNamespaces()
            ns.Add("p", "")
            ns.Add("p", "http://www.minefi.gouv.fr/cp/helios/pes_v2/Rev0/aller")

            ns.Add("acta", "http://www.minefi.gouv.fr/cp/helios/pes/etatactif/r0/aller")
            ns.Add("buda", "http://www.minefi.gouv.fr/cp/helios/pes/budget/r0/aller")
            ns.Add("cm", "http://www.minefi.gouv.fr/cp/helios/pes/commun")
            ns.Add("depa", "http://www.minefi.gouv.fr/cp/helios/pes/depense/r0/aller")
            ' As in SerializeObjectUtf8AndReplace, the quotes of the ds declaration are turned
            ' back below, so the text ends as an Id attribute beside xmlns:ds.
            ns.Add("ds", "http://www.w3.org/2000/09/xmldsig#"" Id= """ & startMdt.IdSignature)
            ns.Add("empa", "http://www.minefi.gouv.fr/cp/helios/pes/emprunt/r0/aller")
            ns.Add("mara", "http://www.minefi.gouv.fr/cp/helios/pes/marche/r0/aller")
            ns.Add("reca", "http://www.minefi.gouv.fr/cp/helios/pes/recette/r0/aller")
            ns.Add("rola", "http://www.minefi.gouv.fr/cp/helios/pes/role/r0/aller")
            ' Unlike SerializeObjectUtf8AndReplace, xad is bound to the v1.3.2 namespace here;
            ' MonSignedXml looks for SignedProperties only under v1.1.1.
            ns.Add("xad", "http://uri.etsi.org/01903/v1.3.2#")

            ns.Add("xenc", "http://www.w3.org/2001/04/xmlenc#")
            ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
            Dim s As New StringWriter()
            x.Serialize(s, aObject, ns)
            ' Count 1 limits the first Replace to the declaration, e.g. encoding="utf-16" becomes
            ' encoding="iso-8859-1"; a later "utf-16" in the data is left alone. Nothing is
            ' written until serialization has fully succeeded.
            sw.Write(Replace(s.ToString, "utf-16", "iso-8859-1", 1, 1).Replace("xmldsig#&quot; Id= &quot;", "xmldsig#"" Id= """))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        sw.Close()
    End Sub

    ''' <summary>
    ''' The text is already decoded, so the encoding named in its declaration plays no part. The
    ''' root element must match aType's root name and namespace, or Deserialize throws
    ''' InvalidOperationException; the caller casts the result.
    ''' </summary>
    Public Function DeSerializeStrUtf8(ByVal aStr As String, ByVal aType As Type) As Object
        Dim x As New XmlSerializer(aType)
        Dim s1 As New StringReader(aStr)
        DeSerializeStrUtf8 = x.Deserialize(s1)
    End Function

    Public Function DeSerializeObjectUtf8(ByVal filename As String, ByVal aType As Type) As Object
        Dim x As New XmlSerializer(aType)
        ' StreamReader still honours a byte-order mark it finds, so a UTF-16 file with a BOM is
        ' read correctly too.
        Using s As New StreamReader(filename, System.Text.Encoding.UTF8)
            DeSerializeObjectUtf8 = x.Deserialize(s)
        End Using
    End Function

    Public Function DeSerializeObject(ByVal filename As String, ByVal aType As Type) As Object
        Dim x As New XmlSerializer(aType)
        ' Code page 28591 is ISO-8859-1, the encoding SerializeObject and SerializeObjectUtf8
        ' write.
        Using s As New StreamReader(filename, System.Text.Encoding.GetEncoding(28591))
            DeSerializeObject = x.Deserialize(s)
        End Using
    End Function

End Module


''' <summary>
''' SignedXml calls GetIdElement to resolve each "#id" reference while signing or checking. Only
''' when the base lookup in document finds nothing are the nodes carried in the signature's
''' DataObjects searched.
''' </summary>
Public Class MonSignedXml
    Inherits SignedXml
    Public Sub New(ByVal doc As XmlDocument)
        MyBase.New(doc)
    End Sub
    ''' <summary>
    ''' Result order: the base match first, then the first SignedProperties whose Id equals idValue,
    ''' in ObjectList and node order; Nothing if neither exists.
    ''' </summary>
    Public Overrides Function GetIdElement(ByVal document As XmlDocument, ByVal idValue As String) As XmlElement
        Dim xeRet As XmlElement = MyBase.GetIdElement(document, idValue)
        If xeRet Is Nothing Then
            For Each dob As DataObject In Me.Signature.ObjectList
                For Each xn As XmlNode In dob.Data
                    ' The manager shares document's NameTable and maps xad to v1.1.1 only, so
                    ' SignedProperties in another xad namespace is not found.
                    Dim nms As New XmlNamespaceManager(document.NameTable)
                    nms.AddNamespace("xad", "http://uri.etsi.org/01903/v1.1.1#")
                    ' Only xn and its descendants are searched, and idValue is compared as a value,
                    ' not put into the expression.
                    For Each xnt As XmlElement In xn.SelectNodes("descendant-or-self::xad:SignedProperties", nms)
                        If xnt.GetAttribute("Id") = idValue Then Return xnt
                    Next
                Next
            Next
        End If
        Return xeRet
    End Function
End Class

''' <summary>
''' Root of the outgoing file in the pes_v2 namespace. Its Unqualified children are written
''' unprefixed and in no namespace, in field order; fields left Nothing are omitted.
''' </summary>
<System.Xml.Serialization.XmlRoot(Namespace:="http://www.minefi.gouv.fr/cp/helios/pes_v2/Rev0/aller", IsNullable:=False)> _
Public Class PES_Aller
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Enveloppe As TEnveloppe
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public EnTetePES As TEnTetePES
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public PES_DepenseAller As TPES_DepenseAller
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public PES_PJ As TPES_PJs
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Signature As PESSignatureType
End Class


''' <summary>
''' Sender and receiver share the TCarteVisite shape and differ only by element name.
''' </summary>
Public Class TEnveloppe
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Parametres As TParametres
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Emetteur As TCarteVisite
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Recepteur As TCarteVisite
End Class


Public Class TParametres
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Version As Base_Num2
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public TypFic As Base_Texte32
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public NomFic As Base_Texte100
End Class


''' <summary>
''' The value travels in attribute V, e.g. &lt;Version V="2"/&gt;. Like the other Base_ types, V is
''' a plain string: its length and format are not checked.
''' </summary>
Public Class Base_Num2
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


''' <summary>
''' V is written as the text of the TDomaineV member, inside a Domaine element.
''' </summary>
Public Class TDomaine
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As TDomaineV
End Class


''' <summary>
''' One accounting reference of an attachment; fields left Nothing are not written.
''' </summary>
Public Class TPES_RefCompta
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Domaine As TDomaine
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Exercice As Base_Annee
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public TypeObjet As Base_Num2
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Identifiant As Base_Alphanum20
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public ComplementIdentifiant As Base_Alphanum20
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public IdTiers As Base_Texte15

End Class


''' <summary>
''' Year text in attribute V, typed gYear for the serializer.
''' </summary>
Public Class Base_Annee
    <System.Xml.Serialization.XmlAttribute(DataType:="gYear")> _
   Public V As String
End Class


Public Class Base_Alphanum20
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


Public Class Base_Texte15
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


''' <summary>
''' MIMEType goes in an attribute and the bytes become the element's text in base64, e.g. bytes 1,
''' 2, 3 are written as AQID.
''' </summary>
Public Class TPES_PJContenuFichier
    <System.Xml.Serialization.XmlAttribute(DataType:="token")> _
   Public MIMEType As String
    <System.Xml.Serialization.XmlText(DataType:="base64Binary")> _
   Public Value() As Byte
End Class


Public Class TPES_PJContenu
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Fichier As TPES_PJContenuFichier
End Class


''' <summary>
''' XmlInclude lets the serializer accept a TPES_PJsPJ where a TPES_PJ is declared. Each RefCompta
''' item is written as a sibling RefCompta element with no wrapper; a Nothing array writes none.
''' </summary>
<System.Xml.Serialization.XmlInclude(GetType(TPES_PJsPJ))> _
Public Class TPES_PJ
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Contenu As TPES_PJContenu
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public IdUnique As Base_Alphanum50
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public ServeurId As Base_Alphanum20
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public NomPJ As Base_Texte100
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public TypePJ As Base_Alphanum3
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Description As Base_Texte250
    <System.Xml.Serialization.XmlElement("RefCompta", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
   Public RefCompta() As TPES_RefCompta

End Class


Public Class Base_Alphanum50
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


Public Class Base_Texte100
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


Public Class Base_Alphanum3
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


Public Class Base_Texte250
    <System.Xml.Serialization.XmlAttribute()> _
   Public V As String
End Class


''' <summary>
''' Adds no members; it is the item type of TPES_PJs.PJ, so each item serializes with TPES_PJ's
''' fields.
''' </summary>
Public Class TPES_PJsPJ
    Inherits TPES_PJ

End Class


Public Class TPES_PJsEnTetePES_PJ
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public IdVer As Base_Num2
End Class


''' <summary>
''' The header comes first, then one PJ element per array item, with no wrapper element.
''' </summary>
Public Class TPES_PJs
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public EnTetePES_PJ As TPES_PJsEnTetePES_PJ
    <System.Xml.Serialization.XmlElement("PJ", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
   Public PJ() As TPES_PJsPJ
End Class


''' <summary>
''' Serialized as the Object element when it is the root. Any collects child elements and text nodes
''' in document order, so mixed content survives a round trip; Id is typed ID.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("Object", Namespace:="", IsNullable:=False)> _
Public Class ObjectType

    <System.Xml.Serialization.XmlAnyElementAttribute(), _
     System.Xml.Serialization.XmlTextAttribute()> _
    Public [Any]() As System.Xml.XmlNode

    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")> _
    Public Id As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public MimeType As String

    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")> _
    Public Encoding As String
End Class

''' <summary>
''' Each inner byte array becomes its own SPKISexp element in base64; Any holds at most one extra
''' element.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("SPKIData", Namespace:="", IsNullable:=False)> _
Public Class SPKIDataType

    <System.Xml.Serialization.XmlElementAttribute("SPKISexp", DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public SPKISexp()() As Byte

    <System.Xml.Serialization.XmlAnyElementAttribute()> _
    Public Any As System.Xml.XmlElement
End Class

''' <summary>
''' Item holds a byte array or an XmlElement. Since PGPKeyID and PGPKeyPacket share Byte(),
''' ItemElementName must be set to tell the serializer which element name to write.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("PGPData", Namespace:="", IsNullable:=False)> _
Public Class PGPDataType

    <System.Xml.Serialization.XmlElementAttribute("PGPKeyID", GetType(Byte()), DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("PGPKeyPacket", GetType(Byte()), DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlAnyElementAttribute(), _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> _
    Public Item As Object

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ItemElementName As ItemChoiceType1
End Class

''' <summary>
''' The serial number is kept as a string typed integer, so its digits are not limited by any .NET
''' integer type.
''' </summary>
Public Class X509IssuerSerialType

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public X509IssuerName As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public X509SerialNumber As String
End Class

''' <summary>
''' Items and ItemsElementName are parallel arrays: the entry at each index of ItemsElementName
''' names the element for the item at that index.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("X509Data", Namespace:="", IsNullable:=False)> _
Public Class X509DataType

    <System.Xml.Serialization.XmlElementAttribute("X509Certificate", GetType(Byte()), DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("X509CRL", GetType(Byte()), DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("X509IssuerSerial", GetType(X509IssuerSerialType), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("X509SKI", GetType(Byte()), DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("X509SubjectName", GetType(String), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlAnyElementAttribute(), _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemsElementName")> _
    Public Items() As Object

    ''' <summary>
    ''' XmlIgnore keeps this array out of the XML; it only names the entries of Items.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"), _
     System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ItemsElementName() As ItemsChoiceType
End Class

''' <summary>
''' Transforms is written as a Transforms wrapper element with one Transform child per item; Nothing
''' items are skipped.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("RetrievalMethod", Namespace:="", IsNullable:=False)> _
Public Class RetrievalMethodType

    <System.Xml.Serialization.XmlArrayItemAttribute("Transform", IsNullable:=False)> _
    Public Transforms() As TransformType

    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")> _
    Public URI As String

    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")> _
    Public Type As String
End Class
