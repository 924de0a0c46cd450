Option Strict Off
Option Explicit On
''' <summary>
''' CRC-16 Modbus (polynôme réfléchi A001, départ FFFF). CRC_High est l'octet envoyé en premier,
''' CRC_Low le second : 01 03 00 00 00 01 donne CRC_High = &amp;H84, CRC_Low = &amp;H0A.
''' </summary>
Module CRC16
    Public CRC_High As Byte
    Public CRC_Low As Byte
    Dim TableCRC(255) As Integer

    Sub crc16def()
        'Construit la table des restes pour chaque valeur d'octet
        For i As Integer = 0 To 255
            Dim reste As Integer = i
            For bit As Integer = 1 To 8
                If (reste And 1) = 1 Then
                    reste = (reste >> 1) Xor &HA001
                Else
                    reste = reste >> 1
                End If
            Next
            TableCRC(i) = reste
        Next
    End Sub

    Sub CRC_16(ByVal chaine As String, ByVal longueur As Integer)
        'Calcule le CRC des longueur premiers caractères, un octet par caractère (Asc)
        Dim crc As Integer = &HFFFF
        For i As Integer = 1 To longueur
            crc = (crc >> 8) Xor TableCRC((crc Xor Asc(Mid(chaine, i, 1))) And &HFF)
        Next
        CRC_High = crc And &HFF
        CRC_Low = crc >> 8
    End Sub
End Module
