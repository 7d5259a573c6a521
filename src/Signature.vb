Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Xml

''' <summary>
''' Builds and checks enveloped XAdES signatures. It reads the module fields certificat,
''' IdSignature, Ville, CodPost and Role, which must be set before signing.
''' </summary>
Module Signature

    ''' <summary>
    ''' Returns False when the certificate is missing, when the signature cannot be computed, when
    ''' writing fails, or when the document does not start with an XML declaration. Throws
    ''' ArgumentNullException for missing arguments.
    ''' </summary>
    Public Function SignXmlFile(ByVal FileName As String, ByVal SignedFileName As String, ByVal CertificateSerie As String) As Boolean
        ' Sanity Check
        Dim resultado As Boolean = True
        ' In VB, comparing a String with = Nothing is also true for "", so empty strings are
        ' rejected here as well.
        If (FileName = Nothing) Then
            MessageBox.Show("FileName est vide")
            Throw New System.ArgumentNullException("FileName")
        End If

        If (SignedFileName = Nothing) Then
            MessageBox.Show("SignedFileName est vide")
            Throw New System.ArgumentNullException("SignedFileName")
        End If

        If (CertificateSerie = Nothing) Then
            MessageBox.Show("CertificateSerie est vide")
            Throw New System.ArgumentNullException("CertificateSerie")
        End If

        'On récupère le certificat du PC
        certificat = GetCertificateBySerial(CertificateSerie)

        ' The module field certificat is also read later by QualifyingProperties, so it must be
        ' assigned before CreateDataObject runs.
        If certificat Is Nothing Then
            MessageBox.Show(("Le certificat est introuvable (Erreur dans SignXmlFile)"), ("Erreur lecture certificat"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            resultado = False
            Return resultado
        End If

        ' Create a new XML document.
        Dim docXml As XmlDocument = New XmlDocument()

        ' On ne garde pas les espaces
        docXml.PreserveWhitespace = False
        ' The file is UTF-8, as SerializeObjectUtf8AndReplace writes and declares it, so it is read
        ' as UTF-8; the signed copy is written the same way.
        Using sourceReader As New XmlTextReader(New System.IO.StreamReader(FileName, Encoding.UTF8))
            ' With no resolver, external entities and DTDs referenced by the input are not fetched
            ' while loading.
            sourceReader.XmlResolver = Nothing
            docXml.Load(sourceReader)
        End Using

        ' Create a SignedXml object.
        Dim signedXmlObj = New MonSignedXml(docXml)

        ' This Id must equal the Target written by QualifyingProperties (IdSignature & "_SIG_1"),
        ' or the qualifying properties no longer point at this signature.
        signedXmlObj.Signature.Id = IdSignature & "_SIG_1"
        signedXmlObj.SignedInfo.CanonicalizationMethod = "http://www.w3.org/2001/10/xml-exc-c14n#"
        ' The certificate must have an associated private key for ComputeSignature to produce a
        ' value.
        signedXmlObj.SigningKey = certificat.PrivateKey


        '1ère référence

        Dim mainReference As Reference = New Reference()

        ' The input document must contain an element whose Id equals IdSignature, otherwise this
        ' reference cannot be resolved.
        mainReference.Uri = "#" + IdSignature

        Dim env = New XmlDsigEnvelopedSignatureTransform()
        mainReference.AddTransform(env)

        Dim excCanonical = New XmlDsigExcC14NTransform()
        mainReference.AddTransform(excCanonical)

        signedXmlObj.AddReference(mainReference)


        '2ème référence

        Dim refSignedProperties As Reference = New Reference()
        ' Must match the Id given to SignedProperties in QualifyingProperties. That element lives
        ' in the object added below, so the object has to be in the signature before
        ' ComputeSignature.
        refSignedProperties.Uri = "#" + IdSignature & "_SIG_1_SP"

        Dim env2 = New XmlDsigEnvelopedSignatureTransform()
        refSignedProperties.AddTransform(env2)

        Dim excCanonical2 = New XmlDsigExcC14NTransform()
        refSignedProperties.AddTransform(excCanonical2)

        signedXmlObj.AddReference(refSignedProperties)

        ' Create a new KeyInfo object.
        Dim certKeyInfo = New KeyInfo()

        ' Load the X509 certificate.
        certKeyInfo.AddClause(New KeyInfoX509Data(certificat))

        signedXmlObj.KeyInfo = certKeyInfo

        'Ajout des signatures qualifiées du certificat X509
        Dim myDataObject As DataObject
        ' CreateDataObject reads certificat and IdSignature, so it must run after the certificate
        ' lookup above.
        myDataObject = CreateDataObject()
        myDataObject.Id = "objectID"
        signedXmlObj.AddObject(myDataObject)

        ' ComputeSignature peut échouer
        Try
            signedXmlObj.ComputeSignature()
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        ' Get the XML representation of the signature and save it to an XmlElement object.
        Dim xmlDigitalSignature = signedXmlObj.GetXml()

        ' Append the element to the XML document.
        docXml.DocumentElement.AppendChild(docXml.ImportNode(xmlDigitalSignature, True))

        ' Save the signed XML document to a file specified using the passed string.
        If TypeOf docXml.FirstChild Is XmlDeclaration Then
            ' UTF-8 without a byte order mark.
            Dim writer = New XmlTextWriter(SignedFileName, New UTF8Encoding(False))

            Try
                docXml.WriteTo(writer)
            Catch
                resultado = False
            Finally
                ' Closing in Finally releases the output file even when WriteTo fails.
                writer.Close()
            End Try
        Else
            ' When the first node is not an XML declaration, nothing is written to SignedFileName
            ' and False is returned.
            docXml.RemoveChild(docXml.FirstChild)
            resultado = False
        End If

        Return resultado
    End Function

    ' Verify the signature of an XML file and return the result.
    Public Function VerifyXmlFile(ByVal FileName As String, ByVal CertificateSerie As String) As Boolean
        ' Sanity check
        If (FileName = Nothing) Then
            MessageBox.Show("FileName est vide")

            Throw New ArgumentNullException("FileName")
        End If

        If (CertificateSerie = Nothing) Then
            MessageBox.Show("CertificateSerie est vide")
            Throw New System.ArgumentNullException("CertificateSerie")
        End If

        'On récupère le certificat du PC
        certificat = GetCertificateBySerial(CertificateSerie)

        ' The signature is checked against this store certificate rather than the one in KeyInfo.
        ' With verifySignatureOnly set to True, the certificate itself is not validated.
        If certificat Is Nothing Then
            MessageBox.Show(("Le certificat est introuvable (Erreur dans VerifyXmlFile)"), ("Erreur lecture certificat"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' Create a new XML document.
        Dim docXml As XmlDocument = New XmlDocument()
        ' External resources are not resolved while loading the file to verify.
        docXml.XmlResolver = Nothing

        ' Load the passed XML file as the UTF-8 that SignXmlFile writes.
        Using reader As New System.IO.StreamReader(FileName, Encoding.UTF8)
            docXml.Load(reader)
        End Using

        ' Create a new SignedXml object and pass it
        ' the XML document class.
        Dim signedXmlObj = New SignedXml(docXml)

        ' Find the "Signature" node and create a new
        ' XmlNodeList object.
        Dim nodeList As XmlNodeList = docXml.GetElementsByTagName("Signature")

        ' Load the signature node.
        ' On attend un seul node Signature
        If nodeList.Count = 0 Then Return False
        signedXmlObj.LoadXml(nodeList.Item(0))

        ' Check the signature and return the result.
        Return signedXmlObj.CheckSignature(certificat, True)
    End Function

    ''' <summary>
    ''' Searches the current user's personal store and returns the first certificate whose serial
    ''' number string equals the argument exactly. Returns Nothing when none matches.
    ''' </summary>
    Public Function GetCertificateBySerial(ByVal CertificateSerie As String) As X509Certificate2

        If (CertificateSerie = Nothing) Then
            Throw New ArgumentNullException("CertificateSerie")
        End If

        Dim cert As X509Certificate2 = Nothing
        Dim store = New X509Store("My", StoreLocation.CurrentUser)

        Try
            ' OpenExistingOnly raises an error instead of creating the store when it does not
            ' exist.
            store.Open(OpenFlags.OpenExistingOnly)

            Dim CertificateCollection As X509Certificate2Collection = store.Certificates
            ' An empty store only shows a message. The loop below then finds nothing and Nothing
            ' is returned.
            If CertificateCollection.Count = 0 Then
                MessageBox.Show(("Il n'y a pas de certificat enregistré"), ("Certificat"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Dim enumerator As X509Certificate2Enumerator = CertificateCollection.GetEnumerator()

            While enumerator.MoveNext()
                Dim currentCertificate As X509Certificate2 = enumerator.Current

                If (currentCertificate.GetSerialNumberString() = CertificateSerie) Then
                    cert = currentCertificate
                    Exit While
                End If
            End While

        Finally
            ' Closing in Finally runs even when opening or enumerating the store fails.
            store.Close()
        End Try

        Return cert
    End Function

    ''' <summary>
    ''' The DataObject carries the xad:QualifyingProperties element that the second reference signs.
    ''' </summary>
    Public Function CreateDataObject() As DataObject
        ' Create the data object to contain the signature.
        Dim newDataObject = New DataObject()
        Dim xmlDsigUrl As String = "http://www.w3.org/2000/09/xmldsig#"

        Dim xmlDoc As XmlDocument = New XmlDocument()

        Dim rootElem As XmlElement = xmlDoc.CreateElement("root", xmlDsigUrl)

        ' The root element is only a container. Only its children are handed to the DataObject.
        rootElem.AppendChild(QualifyingProperties(xmlDoc, xmlDsigUrl))

        ' Add the passed element to the SignedXml object.
        newDataObject.Data = rootElem.ChildNodes

        Return newDataObject
    End Function

    ''' <summary>
    ''' Builds a XAdES v1.1.1 QualifyingProperties tree in xmlDoc. Requires certificat to be set and
    ''' reads IdSignature, Ville, CodPost and Role.
    ''' </summary>
    Public Function QualifyingProperties(ByVal xmlDoc As XmlDocument, ByVal xmlDsigUrl As String) As XmlNode

        Dim xadesUrl As String = "http://uri.etsi.org/01903/v1.1.1#"

        Dim qualifyingPropertiesElem As XmlElement = xmlDoc.CreateElement("xad", "QualifyingProperties", xadesUrl)
        qualifyingPropertiesElem.Attributes.Append(xmlDoc.CreateAttribute("Target"))
        ' Pairs with Signature.Id set in SignXmlFile.
        qualifyingPropertiesElem.SetAttribute("Target", IdSignature & "_SIG_1")
        Dim signedPropertiesElem As XmlElement = xmlDoc.CreateElement("xad", "SignedProperties", xadesUrl)
        signedPropertiesElem.Attributes.Append(xmlDoc.CreateAttribute("Id"))
        ' Pairs with the Uri of the second reference in SignXmlFile.
        signedPropertiesElem.SetAttribute("Id", IdSignature & "_SIG_1_SP")

        Dim signedSignaturePropertiesElem As XmlElement = xmlDoc.CreateElement("xad", "SignedSignatureProperties", xadesUrl)


        Dim signingTimeElem As XmlElement = xmlDoc.CreateElement("xad", "SigningTime", xadesUrl)
        signingTimeElem.InnerText = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")

        Dim signingCertificateElem As XmlElement = xmlDoc.CreateElement("xad", "SigningCertificate", xadesUrl)
        Dim certElem As XmlElement = xmlDoc.CreateElement("xad", "Cert", xadesUrl)
        Dim certDigestElem As XmlElement = xmlDoc.CreateElement("xad", "CertDigest", xadesUrl)
        Dim digestMethodElem As XmlElement = xmlDoc.CreateElement("xad", "DigestMethod", xadesUrl)
        Dim digestMethodAttr As XmlAttribute = xmlDoc.CreateAttribute("Algorithm")
        ' GetCertHash is the SHA-1 hash of the certificate.
        digestMethodAttr.Value = "http://www.w3.org/2000/09/xmldsig#sha1"
        digestMethodElem.Attributes.Append(digestMethodAttr)
        certDigestElem.AppendChild(digestMethodElem)
        Dim digestValueElem As XmlElement = xmlDoc.CreateElement("xad", "DigestValue", xadesUrl)
        digestValueElem.InnerText = Convert.ToBase64String(certificat.GetCertHash())
        certDigestElem.AppendChild(digestValueElem)
        certElem.AppendChild(certDigestElem)

        'SerialNumber
        Dim issuerSerialElem As XmlElement = xmlDoc.CreateElement("xad", "IssuerSerial", xadesUrl)
        Dim X509IssuerNameElem As XmlElement = xmlDoc.CreateElement("ds", "X509IssuerName", xmlDsigUrl)
        ' Uses the issuer distinguished name exactly as X509Certificate2.Issuer formats it.
        X509IssuerNameElem.InnerText = certificat.Issuer
        issuerSerialElem.AppendChild(X509IssuerNameElem)

        '########################################################
        'SerialNumber est en hexadécimal : il est écrit en décimal. Le "0" de tête garde la valeur
        'positive quand le premier chiffre hexadécimal est 8 ou plus.

        Dim X509SerialNumberElem As XmlElement = xmlDoc.CreateElement("ds", "X509SerialNumber", xmlDsigUrl)

        Dim serialValue As System.Numerics.BigInteger = System.Numerics.BigInteger.Parse("0" & certificat.SerialNumber, System.Globalization.NumberStyles.AllowHexSpecifier)
        X509SerialNumberElem.InnerText = serialValue.ToString
        '#################################################################################

        issuerSerialElem.AppendChild(X509SerialNumberElem)

        certElem.AppendChild(issuerSerialElem)

        signingCertificateElem.AppendChild(certElem)

        'SIGNATURE_POLICY_REFERENCE
        Dim signaturePolicyIdentifierElem As XmlElement = xmlDoc.CreateElement("xad", "SignaturePolicyIdentifier", xadesUrl)
        Dim signaturePolicyIdElem As XmlElement = xmlDoc.CreateElement("ds", "SignaturePolicyId", xadesUrl)

        'sigPolicyId
        Dim sigPolicyIdElem As XmlElement = xmlDoc.CreateElement("xad", "SigPolicyId", xadesUrl)
        Dim identifierElem As XmlElement = xmlDoc.CreateElement("xad", "Identifier", xadesUrl)
        identifierElem.InnerText = "urn:urn:oid:1.2.250.1.5.3.1.1.10"
        sigPolicyIdElem.AppendChild(identifierElem)
        Dim descriptionElem As XmlElement = xmlDoc.CreateElement("xad", "Description", xadesUrl)
        descriptionElem.InnerText = "Politique de signature Helios de la DGFiP"
        sigPolicyIdElem.AppendChild(descriptionElem)
        signaturePolicyIdElem.AppendChild(sigPolicyIdElem)

        'sigPolicyHash
        Dim sigPolicyHashElem As XmlElement = xmlDoc.CreateElement("xad", "SigPolicyHash", xadesUrl)
        Dim digestMethodElem2 As XmlElement = xmlDoc.CreateElement("xad", "DigestMethod", xadesUrl)
        Dim digestMethodAttr2 As XmlAttribute = xmlDoc.CreateAttribute("Algorithm")
        ' The policy hash below is a 20-byte SHA-1 value.
        digestMethodAttr2.Value = "http://www.w3.org/2000/09/xmldsig#sha1"
        digestMethodElem2.Attributes.Append(digestMethodAttr2)
        sigPolicyHashElem.AppendChild(digestMethodElem2)

        Dim digestValueElem2 As XmlElement = xmlDoc.CreateElement("xad", "DigestValue", xadesUrl)
        digestValueElem2.InnerText = "Jkdb+aba0Hz6+ZPKmKNhPByzQ+Q="
        sigPolicyHashElem.AppendChild(digestValueElem2)
        signaturePolicyIdElem.AppendChild(sigPolicyHashElem)

        'sigPolicyQualifiers
        Dim sigPolicyQualifiersElem As XmlElement = xmlDoc.CreateElement("xad", "SigPolicyQualifiers", xadesUrl)
        Dim sigPolicyQualifierElem As XmlElement = xmlDoc.CreateElement("ds", "SigPolicyQualifier", xadesUrl)
        'spURI
        Dim spURIElem As XmlElement = xmlDoc.CreateElement("xad", "SPURI", xadesUrl)
        spURIElem.InnerText = "http://portail.dgfip.finances.gouv.fr/documents/PS_Helios_DGFiP.pdf"
        sigPolicyQualifierElem.AppendChild(spURIElem)
        sigPolicyQualifiersElem.AppendChild(sigPolicyQualifierElem)
        signaturePolicyIdElem.AppendChild(sigPolicyQualifiersElem)
        signaturePolicyIdentifierElem.AppendChild(signaturePolicyIdElem)


        'SignatureProductionPlace
        Dim signatureProductionPlaceElem As XmlElement = xmlDoc.CreateElement("xad", "SignatureProductionPlace", xadesUrl)
        ' Children are appended City, PostalCode, CountryName, which keeps the schema order of
        ' SignatureProductionPlace.
        Dim cityElem As XmlElement = xmlDoc.CreateElement("xad", "City", xadesUrl)
        cityElem.InnerText = Ville

        signatureProductionPlaceElem.AppendChild(cityElem)

        Dim postalCodeElem As XmlElement = xmlDoc.CreateElement("xad", "PostalCode", xadesUrl)
        postalCodeElem.InnerText = CodPost

        signatureProductionPlaceElem.AppendChild(postalCodeElem)
        Dim countryNameElem As XmlElement = xmlDoc.CreateElement("xad", "CountryName", xadesUrl)
        countryNameElem.InnerText = "France"

        signatureProductionPlaceElem.AppendChild(countryNameElem)

        'SignerRole
        Dim signerRoleElem As XmlElement = xmlDoc.CreateElement("xad", "SignerRole", xadesUrl)
        Dim claimedRolesElem As XmlElement = xmlDoc.CreateElement("xad", "ClaimedRoles", xadesUrl)
        Dim claimedRoleElem As XmlElement = xmlDoc.CreateElement("xad", "ClaimedRole", xadesUrl)
        claimedRoleElem.InnerText = Role

        claimedRolesElem.AppendChild(claimedRoleElem)
        signerRoleElem.AppendChild(claimedRolesElem)

        ' The appends below follow the XAdES sequence for SignedSignatureProperties: SigningTime,
        ' SigningCertificate, SignaturePolicyIdentifier, SignatureProductionPlace, SignerRole.
        ' Reordering them breaks schema validation.
        signedSignaturePropertiesElem.AppendChild(signingTimeElem)

        signedSignaturePropertiesElem.AppendChild(signingCertificateElem)

        signedSignaturePropertiesElem.AppendChild(signaturePolicyIdentifierElem)

        signedSignaturePropertiesElem.AppendChild(signatureProductionPlaceElem)

        signedSignaturePropertiesElem.AppendChild(signerRoleElem)


        signedPropertiesElem.AppendChild(signedSignaturePropertiesElem)

        qualifyingPropertiesElem.AppendChild(signedPropertiesElem)

        Return qualifyingPropertiesElem

    End Function

End Module
