''' <summary>
''' Holds byte codes for device types and door modes, plus one shared TSE_PARAMETER instance,
''' TseDat. TseDat keeps an admin code, a device type, a door setting and departure-time bytes
''' behind indexed and plain properties. The properties only store and return values, with no checks
''' beyond the array bounds.
''' </summary>
Module TSE_Daten
    Public Const TSE6000_Standard As Byte = &H0
    Public Const TSE6000_Hotel As Byte = &H1
    Public Const TSE6000_Hotel_Transponder As Byte = &H2
    Public Const TSE6000_Hotel_Code_Transponder As Byte = &H3
    Public Const TSE6000_Objekt_Transponder As Byte = &H4

    Public Const Zimmertuer As Byte = &H0
    Public Const OptionalerEingag As Byte = &H1
    Class TSE_PARAMETER
        ''' <summary>
        ''' Six slots, indices 0 to 5. AbreiseZeit has three, indices 0 to 2.
        ''' </summary>
        Private AdmCode(5) As Byte
        Private TSE_Type, TSE_TuerMode As Byte
        Private AbreiseZeit(2) As Byte

        Default Property AdminCd(ByVal Nr As Byte) As Byte
            Get
                AdminCd = AdmCode(Nr)
            End Get
            Set(ByVal Data As Byte)
                AdmCode(Nr) = Data
            End Set
        End Property

        Property TSE6000() As Byte
            Get
                TSE6000 = TSE_Type
            End Get
            Set(ByVal Data As Byte)
                TSE_Type = Data
            End Set
        End Property

        Property TueEinstellung() As Byte
            Get
                TueEinstellung = TSE_TuerMode
            End Get
            Set(ByVal Data As Byte)
                TSE_TuerMode = Data
            End Set
        End Property

        Property AbrZeit(ByVal zt As Byte) As Byte
            Get
                AbrZeit = AbreiseZeit(zt)
            End Get
            Set(ByVal Data As Byte)
                AbreiseZeit(zt) = Data
            End Set
        End Property
    End Class
    Public TseDat As New TSE_PARAMETER
End Module
