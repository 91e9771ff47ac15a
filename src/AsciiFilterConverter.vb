Module AsciiFilterConverter
    '
    ' MODULE : HEX_ASCII_FilterConverter
    '==============================================================================
    '   Notice: All string compare have to be written within "brackets" => "xy"
    '           and must be a string.
    '==============================================================================
    ' Modul Function : ASCII_FILTER_HEX_EINGABE
    '==============================================================================


    '----------------------------------------------------------------------------
    'Function:  ASCII_FILTER_HEX_EINGABE()
    '----------------------------------------------------------------------------
    'Last changes:                                          Date:
    '1.0    created to project                              31-03-2012
    '1.1    updated to project                              20-06-2012
    '----------------------------------------------------------------------------
    Public Function ASCII_FILTER_HEX_EINGABE(ByVal Entry As String) As String
        ' Returns the filtered key as one character: hex digits in uppercase, the keys 8, 27 and
        ' 127 unchanged, and NUL for anything else.
        Dim Src As String
        Dim Ascii As Double
        '
        '
        '
        Ascii = Val(Entry)
        '-----------------------------Auswahl------------------------------------
        '------------------------------------------------------------------------
        ' Ascii            (Decimal)   Local Character
        '------------------------------------------------------------------------
        ' 0  00   000      (NUL)       null
        ' 1  01   001      (SOH)       smile
        ' 2  02   002      (STX)       inverted smile
        ' 3  03   003      (ETX)       heart
        ' 4  04   004      (EOT)       diamond
        ' 5  05   005      (ENQ)       club
        ' 6  06   006      (ACK)       spade
        ' 7  07   007      (BEL)       bullet
        ' 8  08   010      (BS)        inverted bullet
        ' 9  09   011      (HT)        circle
        ' 10 0A   012      (LF)        inverted circle
        ' 11 0B   013      (VT)        male sign
        ' 12 0C   014      (FF)        female sign
        ' 13 0D   015      (CR)        musical note
        ' 14 0E   016      (SO)        dual musical note
        ' 15 0F   017      (SI)        sun with rays
        ' 16 10   020      (DLE)       right-pointing triangle
        ' 17 11   021      (DC1)       left-pointing triangle
        ' 18 12   022      (DC2)       up/down arrow
        ' 19 13   023      (DC3)       double exclamation mark
        ' 20 14   024      (DC4)       pilcrow
        ' 21 15   025      (NAK)       section sign
        ' 22 16   026      (SYN)       thick underline
        ' 23 17   027      (ETB)       up/down arrow with base
        ' 24 18   030      (CAN)       upwards arrow
        ' 25 19   031      (EM)        downwards arrow
        ' 26 1A   032      (SUB)       rightwards arrow
        ' 27 1B   033      (ESC)       leftwards arrow
        ' 28 1C   034      (IS4)       right angle
        ' 29 1D   035      (IS3)       left-right arrow
        ' 30 1E   036      (IS2)       black up-pointing triangle
        ' 31 1F   037      (IS1)       black down-pointing triangle
        ' 37 25   045         symbol "%"
        ' 38 26   046         symbol "&"
        ' 39 27   047         symbol "'"
        ' 48 30   060         digit 0
        ' 49 31   061         digit 1
        ' 50 32   062         digit 2
        ' 51 33   063         digit 3
        ' 52 34   064         digit 4
        ' 53 35   065         digit 5
        ' 54 36   066         digit 6
        ' 55 37   067         digit 7
        ' 56 38   070         digit 8
        ' 57 39   071         digit 9
        ' 58 3A   072         symbol ":"
        ' 59 3B   073         symbol ";"
        ' 60 3C   074         symbol "<"
        ' 61 3D   075         symbol "="
        ' 62 3E   076         symbol ">"
        ' 63 3F   077         symbol "?"
        ' 64 40   100         symbol "@"
        ' 65 41   101         letter A
        ' 66 42   102         letter B
        ' 67 43   103         letter C
        ' 68 44   104         letter D
        ' 69 45   105         letter E
        ' 70 46   106         letter F
        ' 71 47   107         letter G
        ' 72 48   110         letter H
        ' 73 49   111         letter I
        ' 74 4A   112         letter J
        ' 75 4B   113         letter K
        ' 76 4C   114         letter L
        ' 77 4D   115         letter M
        ' 78 4E   116         letter N
        ' 79 4F   117         letter O
        ' 80 50   120         letter P
        ' 81 51   121         letter Q
        ' 82 52   122         letter R
        ' 83 53   123         letter S
        ' 84 54   124         letter T
        ' 85 55   125         letter U
        ' 86 56   126         letter V
        ' 87 57   127         letter W
        ' 88 58   130         letter X
        ' 89 59   131         letter Y
        ' 90 5A   132         letter Z
        ' 91 5B   133         symbol "["
        ' 92 5C   134         symbol "\"
        ' 93 5D   135         symbol "]"
        ' 94 5E   136         symbol "^"
        ' 95 5F   137         symbol "_"
        ' 96 60   140         symbol "`"
        ' 97 61   141         letter a
        ' 98 62   142         letter b
        ' 99 63   143         letter c
        '100 64   144         letter d 
        '101 65   145         letter e
        '102 66   146         letter f 
        '103 67   147         letter g 
        '104 68   150         letter h 
        '105 69   151         letter i 
        '106 6A   152         letter j
        '107 6B   153         letter k
        '108 6C   154         letter l 
        '109 6D   155         letter m 
        '110 6E   156         letter n
        '111 6F   157         letter o
        '112 70   160         letter p
        '113 71   161         letter q
        '114 72   162         letter r
        '115 73   163         letter s
        '116 74   164         letter t
        '117 75   165         letter u
        '118 76   166         letter v 
        '119 77   167         letter w
        '120 78   170         letter x 
        '121 79   171         letter y 
        '122 7A   172         letter z
        '123 7B   173         symbol "{"
        '124 7C   174         symbol "|"
        '125 7D   175         symbol "}"
        '126 7E   176         symbol "~"
        '127 7F   177         DEL

        If Ascii = 8 Or Ascii = 27 Or Ascii = 127 _
        Or (Ascii >= 48 And Ascii <= 57) Or (Ascii >= 65 And Ascii <= 70) Then
            ' These pass through unchanged: backspace 8, escape 27, DEL 127, digits 0 to 9 (48 to
            ' 57) and uppercase A to F (65 to 70).
            Src = Entry
        ElseIf (Ascii >= 97) And (Ascii <= 102) Then
            ' Lowercase a to f (97 to 102) become uppercase by subtracting 32. For example, "99"
            ' for "c" becomes 67, stored as the string "67".
            Src = (Val(Entry) - 32)
        Else
            ' Every other code, including the 0 from unreadable input, ends up as Chr(0), a NUL
            ' character.
            Src = ""
        End If

        ' Src is still decimal text here, so Val is applied again before Chr turns the code back
        ' into one character. The result is always a one-character string.
        Return Chr(Val(Src))

    End Function
    
End Module
