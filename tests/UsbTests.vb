''' <summary>
''' Builds a registry tree with three adapters of which two are listed in serenum, and checks that
''' TEST_USB_PORT counts only the listed ones, in list order (COM4 then COM3); an empty tree gives
''' zero.
''' </summary>
Public Class UsbTests

    <Fact>
    Public Sub Registry_Scan_findet_die_in_serenum_gelisteten_Adapter()
        Dim Adapter As New Dictionary(Of String, String) From {
            {"5&a1&0&1", "COM3"}, {"5&b2&0&2", "COM4"}, {"5&c3&0&3", "COM5"}}
        RegistryBaum(Adapter, {"5&b2&0&2", "5&a1&0&1"})
        TEST_USB_PORT()
        Assert.Equal(2, USB_Number)
        Assert.Equal({"COM4", "COM3"}, Prolific_USB.Take(2))

        RegistryBaum(New Dictionary(Of String, String), {})
        TEST_USB_PORT()
        Assert.Equal(0, USB_Number)
    End Sub

End Class
