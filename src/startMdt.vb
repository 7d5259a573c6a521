Module startMdt

    Public Mandats As New PesMandats
    Public ChemDoc As String
    Public Exer As String

    Public certificat As System.Security.Cryptography.X509Certificates.X509Certificate2

    Public Role As String

    Public CodPost As String

    Public Ville As String

    Public IdSignature As String


    <STAThread>
    Public Sub main(ByVal CmdArgs() As String)
        '-------------
        'Lecture du répertoire du parametre passé par argument
        Try
            ChemDoc = Trim(CmdArgs(0))
        Catch
            '====================================================
            ' Il n'y a pas de parametre transmis via la ligne de commande

        End Try
        'Si Chemin de base est vide alors Chemin de base = Chemin compta
        If Trim(ChemDoc) = "" Then
            ChemDoc = "c:\bdd\PJ\"
        End If

        Mandats.ShowDialog()
        Mandats.Dispose()

    End Sub

End Module
