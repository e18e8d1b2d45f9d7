' Stand-in for the MPI PC adapter with an S7 PLC behind it. It is not the device: it plays the
' adapter's side of shared/MPI-FRAMES.md on its standard input and output (socat links them to a
' pseudo-terminal) and keeps a PLC memory that reads are answered from and writes applied to.
' Arguments seed that memory as AREA:BYTE=HEX, e.g. DB1:0=04D2 M:0=05. Each write applied is
' printed as one line on standard error.
Imports System.IO

Module MpiPlc
    Const STX As Byte = 2, ETX As Byte = 3, DLE As Byte = 16

    Private Giris As Stream
    Private Cikis As Stream
    ''' <summary>I, Q and M of 1024 bytes; data blocks "DB1", "DB2"... of 8192 made on first use.</summary>
    Private ReadOnly Alanlar As New Dictionary(Of String, Byte())

    Sub Main(ByVal args() As String)
        Giris = Console.OpenStandardInput()
        Cikis = Console.OpenStandardOutput()
        For Each Tohum As String In args
            Dim Parca() As String = Tohum.Split(":"c, "="c)
            Dim Veri() As Byte = Enumerable.Range(0, Parca(2).Length \ 2).Select(Function(i) Convert.ToByte(Parca(2).Substring(i * 2, 2), 16)).ToArray()
            Array.Copy(Veri, 0, Bellek(Parca(0)), CInt(Parca(1)), Veri.Length)
        Next
        Do
            Dim b As Integer = Giris.ReadByte()
            If b < 0 Then Exit Do
            ' Anything but the start of a PC frame (its acknowledgements) needs no answer here.
            If b <> STX Then Continue Do
            Gonder({DLE})
            Dim Cerceve() As Byte = Al()
            If Cerceve Is Nothing Then Continue Do
            Gonder({DLE})
            Cevapla(Cerceve)
        Loop
    End Sub

    Private Function Bellek(ByVal Alan As String) As Byte()
        If Not Alanlar.ContainsKey(Alan) Then Alanlar(Alan) = New Byte(If(Alan.StartsWith("DB"), 8191, 1023)) {}
        Return Alanlar(Alan)
    End Function

    Private Function AlanAdi(ByVal Kod As Byte, ByVal Blok As Integer) As String
        Select Case Kod
            Case &H81 : Return "I"
            Case &H82 : Return "Q"
            Case &H83 : Return "M"
            Case Else : Return "DB" & Blok
        End Select
    End Function

    Private Sub Gonder(ByVal Veri() As Byte)
        Cikis.Write(Veri, 0, Veri.Length)
        Cikis.Flush()
    End Sub

    ''' <summary>Reads one frame after its STX: data bytes with doubled DLEs undone, up to DLE ETX,
    ''' then the BCC, the XOR of every byte before it. Nothing when the BCC is wrong.</summary>
    Private Function Al() As Byte()
        Dim Veri As New List(Of Byte)
        Dim Bcc As Integer = 0
        Do
            Dim b As Integer = Giris.ReadByte()
            If b < 0 Then End
            Bcc = Bcc Xor b
            If b = DLE Then
                Dim c As Integer = Giris.ReadByte()
                Bcc = Bcc Xor c
                If c = ETX Then Exit Do
            End If
            Veri.Add(CByte(b))
        Loop
        If Giris.ReadByte() <> Bcc Then Return Nothing
        Return Veri.ToArray()
    End Function

    ''' <summary>Sends one frame of its own: STX, the PC's DLE, the frame, the PC's DLE.</summary>
    Private Sub Yolla(ByVal Veri As IEnumerable(Of Byte))
        Gonder({STX})
        Bekle()
        Dim Ham As New List(Of Byte)
        For Each b As Byte In Veri
            Ham.Add(b)
            If b = DLE Then Ham.Add(b)
        Next
        Ham.Add(DLE)
        Ham.Add(ETX)
        Ham.Add(Ham.Aggregate(CByte(0), Function(x, y) x Xor y))
        Gonder(Ham.ToArray())
        Bekle()
    End Sub

    Private Sub Bekle()
        Do
            Dim b As Integer = Giris.ReadByte()
            If b < 0 Then End
            If b = DLE Then Exit Do
        Loop
    End Sub

    Private Sub Cevapla(ByVal f() As Byte)
        If f(0) = 1 AndAlso f(1) = 3 Then
            ' Connect: 01 03 and seven bytes of its own.
            Yolla({1, 3, &H53, &H54, &H55, &H42, &H31, &H2E, &H30})
        ElseIf f(0) = 1 AndAlso f(1) = 4 Then
            Yolla({1, 4, 2})
        ElseIf f(0) = 0 AndAlso f(1) = &HD Then
            Yolla({0, &HC, 3, f(3), &HD0})
        ElseIf f(4) = 5 OrElse f(4) = &H80 Then
            Yolla(f)
        ElseIf f(4) = &HF1 Then
            Dim Bas() As Byte = {0, &HC, 3, f(3), &HF1, f(5)}
            Yolla({0, &HC, 3, f(3), &HB0, 1, f(5)})
            Yolla(Bas.Concat(S7(f)))
        End If
        ' A PC acknowledgement (B0) gets the DLE alone.
    End Sub

    ''' <summary>The S7 answer after 00 0C 03 ref F1 seq: setup, read or write.</summary>
    Private Function S7(ByVal f() As Byte) As Byte()
        If f(16) = &HF0 Then Return {&H32, 3, 0, 0, 1, 0, 0, 8, 0, 0, 0, 0, &HF0, 0, 0, 1, 0, 1, 0, &HF0}
        Dim Blok As Integer = f(24) * 256 + f(25)
        Dim Alan As String = AlanAdi(f(26), Blok)
        Dim Adres As Integer = f(27) * 65536 + f(28) * 256 + f(29)
        Dim Adet As Integer = f(22) * 256 + f(23)
        Select Case f(16)
            Case 4
                Dim Veri(Adet - 1) As Byte
                Array.Copy(Bellek(Alan), Adres \ 8, Veri, 0, Adet)
                Dim Bas() As Byte = {&H32, 3, 0, 0, 1, 0, 0, 2, CByte((4 + Adet) \ 256), CByte((4 + Adet) Mod 256), 0, 0, 4, 1, &HFF, 4, CByte((Adet * 8) \ 256), CByte((Adet * 8) Mod 256)}
                Return Bas.Concat(Veri).ToArray()
            Case Else
                Dim Veri() As Byte = f.Skip(34).ToArray()
                If f(21) = 1 Then
                    Dim Maske As Byte = CByte(1 << (Adres Mod 8))
                    If Veri(0) = 0 Then Bellek(Alan)(Adres \ 8) = Bellek(Alan)(Adres \ 8) And Not Maske Else Bellek(Alan)(Adres \ 8) = Bellek(Alan)(Adres \ 8) Or Maske
                    Console.Error.WriteLine("write {0}:{1}.{2}={3}", Alan, Adres \ 8, Adres Mod 8, Veri(0))
                Else
                    Array.Copy(Veri, 0, Bellek(Alan), Adres \ 8, Adet)
                    Console.Error.WriteLine("write {0}:{1}={2}", Alan, Adres \ 8, BitConverter.ToString(Veri, 0, Adet).Replace("-", ""))
                End If
                Return {&H32, 3, 0, 0, 1, 0, 0, 2, 0, 1, 0, 0, 5, 1, &HFF}
        End Select
    End Function
End Module
