Option Strict On
Module Start
    Public AnzB As Integer = 300
    Public USB_Prt(100) As String
    ''' <summary>
    ''' Takes AnzB's value once at initialisation; later changes to AnzB do not update it.
    ''' </summary>
    Public AnzRows As Integer = AnzB
    Public AnzCols As Integer = 6
End Module
