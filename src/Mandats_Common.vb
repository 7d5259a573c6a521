Imports System.Xml.Serialization
Imports System.Xml

''' <summary>
''' XmlSerializer writes fields in declaration order, so reordering the fields in this or any
''' sibling class changes the element order in the output file.
''' </summary>
Public Class TInfoPce
    ' Code Service
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public CodServ As Base_Texte10
    ' Affectation
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public Affect As Base_Texte10
    ' Identifiant de la pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public IdPce As Base_Num13
    ' Type de pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public TypPce As TTypPce
    ' nature de la pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public NatPce As TNatPce
    ' Objet de la pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public Obj As Base_Texte100
    ' Date d'échéance de la pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public DteEch As Base_Date
    ' reference aux pièces jointes
    <XmlElement("PJRef", Form:=Schema.XmlSchemaForm.Unqualified)> Public PJRef() As TPJReference
    ' Pièce(s) jointe(s)
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public PJ As Base_Texte250

End Class

Public Class TBlocPiece
    ' zone centrale comportant l'ensemble des informations propres à chacune des pièces transmises
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public InfoPce As TInfoPce
    ' Données générales de la pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public DGP As TDGP

End Class

''' <summary>
''' Each LigneDePiece entry becomes its own sibling after BlocPiece, with no enclosing list element.
''' </summary>
Public Class TPiece
    ' Piece informations générales de la pièce
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public BlocPiece As TBlocPiece
    ' Ligne de pièce (ventilation de la pièce)
    <XmlElement("LigneDePiece", Form:=Schema.XmlSchemaForm.Unqualified)> Public LigneDePiece() As TLigneDePiece

End Class

''' <summary>
''' Base_* and T* wrappers hold their value in the attribute V, for example &lt;NbrPce V="3"/&gt;.
''' Values are strings, so leading zeros are kept, and no length or digit check is made here.
''' </summary>
Public Class Base_Num5
    <XmlAttribute()> Public V As String

End Class

Public Class TTypBord
    ''' <summary>
    ''' The enum is written as its member name, or as its XmlEnum name if one is set.
    ''' </summary>
    <XmlAttribute()> Public V As TTypBordV

End Class

Public Class Base_Num7
    <XmlAttribute()> Public V As String

End Class

Public Class TBlocBordereau
    ' Exercice
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public Exer As Base_Annee
    ' Identification du bordereau (en cours d'exercice)
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public IdBord As Base_Num7
    ' Date d'émission du bordereau
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public DteBordEm As Base_Date
    ' Type de bordereau - Type de liasse jointe
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public TypBord As TTypBord
    ' Nombre de pièces
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public NbrPce As Base_Num5
    ' montant cumulé annuel des dépenses non exécutées payées par carte d'achat. Zone réservée
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public MtCumulAnnuel As Base_Montant
    ' montant hors taxe du bordereau
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public MtBordHT As Base_Montant
    ' montant de la tva
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public MtBordTVA As Base_Montant

End Class

Public Class TBordereau

    ' zone informative permettant de "distribuer" le bordereau selon la collectivité. Commun à tous les messages
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public BlocBordereau As TBlocBordereau
    ' Pièce (un élément par pièce dans la collectivité)
    <XmlElement("Piece", Form:=Schema.XmlSchemaForm.Unqualified)> Public Piece() As TPiece
    ''' <summary>
    ''' Written after all Piece elements because of declaration order. If Nothing, no Signature
    ''' element is written.
    ''' </summary>
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public Signature As PESSignatureType
    ''' <summary>
    ''' An XML ID value must be unique within the whole document.
    ''' </summary>
    <XmlAttribute(DataType:="ID")> Public Id As String

End Class

Public Class TPES_DepenseAllerEnTeteDepense
    ' Version du dtd
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public IdVer As Base_Num2
    ' Flag indiquant la PJ éventuelle dématérialisée
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public InfoDematerialisee As Base_Booleen
End Class

Public Class TPES_DepenseAller
    ' entete du PES dépense aller
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public EnTeteDepense As TPES_DepenseAllerEnTeteDepense
    ' bordereau
    <XmlElement("Bordereau", Form:=Schema.XmlSchemaForm.Unqualified)> Public Bordereau() As TBordereau

End Class

Public Class Base_Alphanum2
    <XmlAttribute()> Public V As String

End Class

Public Class Base_Num20
    <XmlAttribute()> Public V As String

End Class

Public Class Base_Num14
    <XmlAttribute()> Public V As String

End Class

Public Class Base_Texte7
    <XmlAttribute()> Public V As String

End Class

Public Class TEnTetePES
    ' date et heure de la structure PES
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public DteStr As Base_Date
    ' Identifiant poste
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public IdPost As Base_Texte7
    ' Libellé poste
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public LibellePoste As Base_Texte38
    ' identifiant collectivité
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public IdColl As Base_Num14
    ' financeur principal juridique
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public FinJur As Base_Num20
    ' Code collectivité
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public CodCol As Base_Alphanum3
    ' Code budget
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public CodBud As Base_Alphanum2
    ' Libellé collectivité ou budget auquel se rapporte le fichier PES
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public LibelleColBud As Base_Texte38

End Class

Public Class TCarteVisite
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public Sigle As Base_Texte32
    <XmlElement(Form:=Schema.XmlSchemaForm.Unqualified)> Public Adresse As Base_Texte38

End Class

''' <summary>
''' Namespace:="" means that, when serialized as the root, this element carries no namespace.
''' IsNullable:=False means a Nothing root is not written with xsi:nil.
''' </summary>
<XmlRoot("Transforms", Namespace:="", IsNullable:=False)> Public Class TransformsType


    <XmlElement("Transform")> Public Transform() As TransformType

End Class

<XmlRoot("Manifest", Namespace:="", IsNullable:=False)> Public Class ManifestType


    <XmlElement("Reference")> Public Reference() As ReferenceType
    <XmlAttribute(DataType:="ID")> Public Id As String

End Class

<XmlRoot("SignatureProperties", Namespace:="", IsNullable:=False)> Public Class SignaturePropertiesType


    <XmlElement("SignatureProperty")> Public SignatureProperty() As SignaturePropertyType
    <XmlAttribute(DataType:="ID")> Public Id As String

End Class

<XmlRoot("SignatureProperty", Namespace:="", IsNullable:=False)> Public Class SignaturePropertyType


    ''' <summary>
    ''' These two arrays capture mixed content: any child elements go to Items and bare text goes to
    ''' Text. Interleaving between them is not kept, so elements are written before text.
    ''' </summary>
    <XmlAnyElement()> Public Items() As System.Xml.XmlElement
    <XmlText()> Public Text() As String
    <XmlAttribute(DataType:="anyURI")> Public Target As String
    <XmlAttribute(DataType:="ID")> Public Id As String


End Class
