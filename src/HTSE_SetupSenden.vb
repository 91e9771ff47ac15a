''' <summary>
''' Holds one shared TxDsetup object. It carries a radio channel number and an admin flag. The
''' constructor defaults them to channel 1 and no admin rights, and both can be read and written
''' through properties.
''' </summary>
Module HTSE_SetupSenden

    Public TxDsetup As New TxD_Setup

    Public Class TxD_Setup

        Private RfidKanal As Byte

        Private AdmRecht As Boolean
    
        Public Sub New(Optional ByVal RfKa As Byte = 1, Optional ByVal AdmR As Boolean = False)
            Funkkanal = RfKa
            AdmRecht = AdmR
        End Sub

        Public Property Funkkanal() As Byte
            Get
                Return RfidKanal
            End Get
            Set(ByVal value As Byte)
                RfidKanal = value
            End Set
        End Property

        Public Property AdminRecht() As Boolean
            Get
                Return AdmRecht
            End Get
            Set(ByVal value As Boolean)
                AdmRecht = value
            End Set
        End Property
     
    End Class
 
End Module
