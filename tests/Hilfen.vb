Imports System.IO

Module Hilfen

    ' Nothing schliesst das Fenster ohne Ereignisse; das naechste ist neu
    Property Hauptfenster As Form_main
        Get
            ' My.Forms creates a new Form_main on the first access after it was set to Nothing.
            Return Global.SydeZa.My.MyProject.Forms.Form_main
        End Get
        Set(ByVal Wert As Form_main)
            Global.SydeZa.My.MyProject.Forms.Form_main = Wert
        End Set
    End Property

    ReadOnly Property Programmordner As String
        Get
            Return Path.GetDirectoryName(GetType(Form_main).Assembly.Location)
        End Get
    End Property

    ReadOnly Property Stubs As String
        Get
            Dim d As String = Programmordner
            ' Walks up parent folders until one contains stubs; if none does, d becomes Nothing at
            ' the root and Path.Combine throws.
            Do Until Directory.Exists(Path.Combine(d, "stubs"))
                d = Path.GetDirectoryName(d)
            Loop
            Return Path.Combine(d, "stubs")
        End Get
    End Property

    Sub Warten(ByVal Bedingung As Func(Of Boolean), Optional ByVal Sekunden As Integer = 10)
        Dim Ende As Date = Now.AddSeconds(Sekunden)
        ' Polls every 10 ms and pumps messages, so timers and form events run on this thread; on
        ' timeout it returns silently and the caller's asserts report the failure.
        Do Until Bedingung() OrElse Now > Ende
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Registry-Baum fuer den Stand-in: Adapter-Instanz -> PortName, Instanzen in serenum\Enum
    Sub RegistryBaum(ByVal Adapter As Dictionary(Of String, String), ByVal Gelistet As String())
        ' Each call uses a fresh random root, with keys as folders and values as files, and points
        ' REGISTRY_ROOT at it.
        Dim Wurzel As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim Hklm As String = Path.Combine(Wurzel, "HKEY_LOCAL_MACHINE/SYSTEM/CurrentControlSet")
        Dim Serenum As String = Path.Combine(Hklm, "Services/serenum/Enum")
        Directory.CreateDirectory(Serenum)
        For Each a In Adapter
            Dim Ordner As String = Path.Combine(Hklm, "Enum/USB/Vid_067b&Pid_2303", a.Key, "Device Parameters")
            Directory.CreateDirectory(Ordner)
            File.WriteAllText(Path.Combine(Ordner, "PortName"), a.Value)
        Next
        For i As Integer = 0 To Gelistet.Length - 1
            ' Serenum entries are named 0, 1, … in the order of Gelistet, and adapters not listed
            ' get no entry.
            File.WriteAllText(Path.Combine(Serenum, CStr(i)), "USB\Vid_067b&Pid_2303\" & Gelistet(i))
        Next
        Environment.SetEnvironmentVariable("REGISTRY_ROOT", Wurzel)
    End Sub

    ' socat mit einem Pseudo-Terminal, das unter Link erscheint
    Function Socat(ByVal Link As String, ByVal Gegenstelle As String) As Process
        ' Removes a stale link, so the wait below sees only the one socat creates; rawer passes
        ' bytes unchanged.
        File.Delete(Link)
        Dim p As Process = Process.Start("socat", "PTY,link=" & Link & ",rawer " & Gegenstelle)
        Warten(Function() File.Exists(Link))
        Return p
    End Function

    ' Schliesst jedes sichtbare Fenster ausser dem Hauptfenster und merkt es sich
    Class Dialogwaechter
        Implements IDisposable
        Public Gesehen As New List(Of Form)
        ''' <summary>
        ''' A WinForms timer ticks only while messages are pumped, as in Warten or a modal dialog
        ''' loop.
        ''' </summary>
        Private WithEvents Uhr As New Timer With {.Interval = 50, .Enabled = True}

        Private Sub Uhr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Uhr.Tick
            ' ToList copies the collection, because closing a form changes OpenForms during the
            ' loop.
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If f IsNot Hauptfenster AndAlso f.Visible Then
                    Gesehen.Add(f)
                    f.Close()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only stops watching; windows already seen stay in Gesehen.
            Uhr.Dispose()
        End Sub
    End Class

End Module
