Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One run of the program in a fresh folder that is both the export folder (M14EXP) and the
''' working directory, where "C:\Helios\…xml" is written under that literal name. The program
''' starts through startMdt.main on an STA thread in French culture; a timer on that thread closes
''' each message box as it appears and keeps its title.
''' </summary>
Friend Class Transfer
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "pes-" & Guid.NewGuid().ToString("N")) & "/"
    Public ReadOnly Boxes As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Write(name As String, ParamArray parts() As Object)
        Dim lines As New List(Of String)
        For Each part In parts
            If TypeOf part Is String Then lines.Add(part) Else lines.AddRange(part)
        Next
        File.WriteAllLines(Folder & name, lines)
    End Sub

    Public Sub Run()
        Environment.SetEnvironmentVariable("M14EXP", Folder)
        Directory.SetCurrentDirectory(Folder)
        OnUi(Function()
                 startMdt.Mandats = New PesMandats
                 startMdt.main({Folder})
                 Return True
             End Function)
    End Sub

    Public Function OnUi(Of T)(work As Func(Of T)) As T
        Dim result As T
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Try
                                     Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
                                     Using closer As New System.Windows.Forms.Timer With {.Interval = 100}
                                         AddHandler closer.Tick, AddressOf CloseBoxes
                                         closer.Start()
                                         result = work()
                                     End Using
                                 Catch ex As Exception
                                     failure = ex
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then Throw New Exception("The program failed", failure)
        Return result
    End Function

    Private Sub CloseBoxes(sender As Object, e As EventArgs)
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot startMdt.Mandats).ToList()
            Boxes.Add(box.Text)
            box.Close()
        Next
    End Sub

    ''' <summary>The names of the files in the folder (or one beneath it) that start with prefix.</summary>
    Public Function Written(prefix As String, Optional subFolder As String = "") As String()
        Return Directory.GetFiles(Folder & subFolder).Select(Function(p) Path.GetFileName(p)).Where(Function(n) n.StartsWith(prefix)).ToArray()
    End Function

    ''' <summary>The one unsigned expense file of the run, read as its declaration says.</summary>
    Public Function Xml() As XDocument
        Using stream = File.OpenRead(Folder & Assert.Single(Written("C:\Helios\DEPENSES-")))
            Return XDocument.Load(stream)
        End Using
    End Function
End Class


''' <summary>Test certificates made as the README says: openssl, then Mono's certmgr into CurrentUser My.</summary>
Friend Module Certificates
    ''' <summary>Makes a certificate with its key in the store and returns its serial in upper-case hex.</summary>
    Public Function Make() As String
        Dim serial = "5" & Guid.NewGuid().ToString("N").Substring(0, 15).ToUpperInvariant()
        Dim folder = New Transfer().Folder
        Execute(folder, "openssl", "req -x509 -newkey rsa:2048 -nodes -keyout key.pem -out cert.pem -days 2 -subj /CN=PesTest -set_serial 0x" & serial)
        Execute(folder, "openssl", "x509 -in cert.pem -outform der -out cert.cer")
        Execute(folder, "openssl", "pkcs12 -export -in cert.pem -inkey key.pem -out cert.pfx -passout pass:test -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
        Execute(folder, "certmgr", "-add -c My cert.cer")
        Execute(folder, "certmgr", "-importKey -c -p test My cert.pfx")
        Return serial
    End Function

    Private Sub Execute(folder As String, program As String, arguments As String)
        Dim start As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(start)
            Dim output = p.StandardOutput.ReadToEndAsync()
            Dim errors = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(program & " " & arguments & ": " & output.Result & errors)
        End Using
    End Sub
End Module
