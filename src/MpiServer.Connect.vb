Imports System.Globalization

Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' One byte maps to one character through the system default code page, the same encoding
    ''' Acılıs gives the serial port, so bytes sent as strings keep their values.
    ''' </summary>
    Function Chr(ByVal i As Integer)
        Dim my_byte_array(0) As [Byte]
        my_byte_array(0) = CType(i, [Byte])
        Return System.Text.Encoding.Default.GetString(my_byte_array, 0, 1)
    End Function

    Function Asc(ByVal c As Char)
        ' Only the first byte is returned, so a character that takes more than one byte in the
        ' default code page loses the rest.
        Dim my_byte_array As Byte() = System.Text.Encoding.Default.GetBytes([Char].ToString(c))
        Return my_byte_array(0)
    End Function
    Private Sub Acılıs()
        SerialPort1.Encoding = System.Text.Encoding.Default
        ' Every connect starts the counter from 20, so MpiConnect always raises it to 21 before
        ' building the frame.
        PokeNo_ = 20
        Ayrac = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        AyracTime = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
        DataGridView1.RowHeadersWidth = 50
    End Sub

    'Register address or Block address
    Private Sub Doldur(ByVal Satır As Integer)
        ' The address text decides four cells: 10 is the area code, 8 the size in bytes (0 for a
        ' bit), 9 the block number, 11 the address and 12 the bit number, which stays empty for
        ' byte, word and double-word tags.
        Dim s As String = CStr(DataGridView2.Rows(Satır).Cells(3).Value)
        Dim Dizi() As String
        If Mid(s, 1, 1) = "D" Then
            DataGridView2.Rows(Satır).Cells(10).Value = 132
        Else
            ' Only D addresses carry a block number, so every other area gets 0.
            DataGridView2.Rows(Satır).Cells(9).Value = 0
            If Mid(s, 1, 1) = "M" Then DataGridView2.Rows(Satır).Cells(10).Value = 131
            If Mid(s, 1, 1) = "Q" Then DataGridView2.Rows(Satır).Cells(10).Value = 130
            If Mid(s, 1, 1) = "I" Then DataGridView2.Rows(Satır).Cells(10).Value = 129

            ' A space in the second place marks a bit tag such as "M 0.1": area M, size 0, address
            ' "0", bit "1".
            If Mid(s, 2, 1) = " " Then
                DataGridView2.Rows(Satır).Cells(8).Value = 0
            Else
                If Mid(s, 2, 1) = "B" Then DataGridView2.Rows(Satır).Cells(8).Value = 1
                If Mid(s, 2, 1) = "W" Then DataGridView2.Rows(Satır).Cells(8).Value = 2
                If Mid(s, 2, 1) = "D" Then DataGridView2.Rows(Satır).Cells(8).Value = 4
                ' Sized tags have the size letter and a space before the address, so "MW 10" gives
                ' size 2 and address "10".
                DataGridView2.Rows(Satır).Cells(11).Value = Mid(s, 4, s.Length - 3)
                DataGridView2.Rows(Satır).Cells(12).Value = ""
                Exit Sub
            End If

            Dizi = Split(Mid(s, 3, s.Length - 2), ".")
            DataGridView2.Rows(Satır).Cells(11).Value = Dizi(0)
            DataGridView2.Rows(Satır).Cells(12).Value = Dizi(1)
            Exit Sub
        End If

        ' A text such as "DB1.DBX 2.3" splits into "DB1", "DBX 2" and "3": block "1", size 0,
        ' address "2", bit "3".
        Dizi = Split(s, ".")
        'Register degerini yaz
        DataGridView2.Rows(Satır).Cells(9).Value = Mid(Dizi(0), 3, Dizi(0).Length - 2)
        If Mid(Dizi(1), 1, 3) = "DBX" Then
            DataGridView2.Rows(Satır).Cells(8).Value = 0
        Else
            If Mid(Dizi(1), 1, 3) = "DBB" Then DataGridView2.Rows(Satır).Cells(8).Value = 1
            If Mid(Dizi(1), 1, 3) = "DBW" Then DataGridView2.Rows(Satır).Cells(8).Value = 2
            If Mid(Dizi(1), 1, 3) = "DBD" Then DataGridView2.Rows(Satır).Cells(8).Value = 4
            ' "DB1.DBW 4" gives block "1", size 2 and address "4", with no bit part.
            DataGridView2.Rows(Satır).Cells(11).Value = Mid(Dizi(1), 5, Dizi(1).Length - 4)
            DataGridView2.Rows(Satır).Cells(12).Value = ""
            Exit Sub
        End If

        DataGridView2.Rows(Satır).Cells(11).Value = Mid(Dizi(1), 5, Dizi(1).Length - 4)
        DataGridView2.Rows(Satır).Cells(12).Value = Dizi(2)
    End Sub
    Private Sub Connect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Connect.Click
        ReDim GroupEnable(-1)
        MpiConnect()
    End Sub

    Private Sub MpiConnect()
        Acılıs()
        'this.Validate() ve son row edit modda  ise row commit edilir.
        On Error Resume Next
        QueryNo = 1  'test values refresh
        Me.Validate()
        GoodCount.Text = 0
        BadCount.Text = 0    'test values refresh

        If SelectNode = 2 Then
            GroupGotur(TreeView1.SelectedNode.Text)
        End If

        Dim HataStr As String
        HataKontrol()

        Dim k As Integer
        ' The loop stops at the first row with error text in cells 3 to 5, so Doldur only parses
        ' rows that passed the check.
        For k = 0 To DataGridView2.RowCount - 1
            If DataGridView2.Rows(k).Cells(3).ErrorText <> "" Then
                HataStr = "Tag table found error!"
                GoTo L1
            End If
            If DataGridView2.Rows(k).Cells(4).ErrorText <> "" Then
                HataStr = "Tag table found error!"
                GoTo L1
            End If
            If DataGridView2.Rows(k).Cells(5).ErrorText <> "" Then
                HataStr = "Tag table found error!"
                GoTo L1
            End If
            Doldur(k)

        Next

        ReDim LastGoodValueTime(-1)
        ' With no rows this ReDim leaves an empty array before the empty-list check.
        ReDim LastGoodValueTime(DataGridView2.RowCount - 1)
        If DataGridView2.RowCount < 1 Then
            HataStr = "Tag list empty! First of all creating Tag."
            GoTo L1
        End If

        Dim j As Integer
        Dim i As Integer
        Connection_ = False
        ' This runs while the grid may still hold its new-row placeholder, which SenkronYap leaves
        ' out.
        SenkronYap() ' Dizi çalısmması icin sıra satırlar senkronlanır
        DisConnect.Enabled = True
        Connect.Enabled = False

        ProgressBar1.Visible = True
        ' Port, baud rates and both addresses must be read before the port is set up and before
        ' ConnectStrYap uses them.
        NetPropertDoldur()

        Step_ = 4  'Port Açıştaki 4 ve 0 durumlarına gotur
        Byte_ = 0  'Read Write counter
        Poke_ = 0  'Poke Sırasında Cycle sayma şekilleri için
        ConnectOff_ = 0  ' Connect sırasında disconnect clicklerinde
        GroupCycCnt = 0
        RcvCnt = 0
        RowNo_ = 0
        Start_ = 0
        ReDim YazVar(DataGridView2.RowCount + 100)  'Data Grid_View2 daki her satır 
        ReDim YazRowNo(DataGridView2.RowCount + 100)  'Data Grid_View2 daki her satır 
        ReDim ReadValueBlok(DataGridView2.RowCount)  'Data Grid_View2 daki her satır 
        YazSıra = 0
        For i = 0 To YazVar.Length - 1  'Optimizasyon
            YazVar(i) = False
            ' -1 marks a slot with no row.
            YazRowNo(i) = -1
        Next
        For i = 0 To ReadValueBlok.Length - 1  'Optimizasyon
            ReadValueBlok(i) = True
        Next
        On Error GoTo L0

        SerialPort1.BaudRate = PcBaudrate
        SerialPort1.PortName = PcPort

        DataGridView1.Columns(0).ReadOnly = True
        DataGridView1.Columns(1).ReadOnly = True
        DataGridView1.Columns(2).ReadOnly = True
        DataGridView1.AllowUserToAddRows = False  ' for select all satırlarının
        DataGridView1.AllowUserToDeleteRows = False

        For i = 0 To DataGridView1.RowCount - 1
            DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.White
        Next

        NewButton.Enabled = False
        OpenButton.Enabled = False
        SaveButton.Enabled = False
        SaveAs.Enabled = False

        GroupCnt = 0
        ReDim GroupName(-1)
        Dim Name As String
        For j = 0 To DataGridView2.RowCount - 1
            ' A new group starts whenever the name differs from the row above, so groups only hold
            ' adjacent rows with the same name.
            If Name <> DataGridView2.Rows(j).Cells(1).Value Then
                Name = DataGridView2.Rows(j).Cells(1).Value
                GroupFirstRow(GroupCnt) = j
                GroupCycle(GroupCnt) = 100
                ReDim Preserve GroupName(GroupCnt)
                GroupName(GroupCnt) = Name
                GroupCnt = GroupCnt + 1
            End If
        Next
        ' Connect_Click empties this array first, so Preserve leaves every group entry False.
        ReDim Preserve GroupEnable(GroupCnt - 1)

        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        TimeOut.Enabled = True
        Poke.Enabled = True
        PollSyc_ = 0
        ' The value stays between 21 and 254; after 254 it wraps back to 20.
        If PokeNo_ < 254 Then
            PokeNo_ = PokeNo_ + 1
        Else
            PokeNo_ = 20
        End If
        ConnectStrYap()
        SerialPort1.Write(STX)
        Exit Sub

' L0 runs into L1, so GenericErr is raised once on both error paths.
L0:
        TreeView1.Nodes(0).BackColor = Color.Salmon
        HataStr = "Serial port error!"
        ConOff()
L1:
        RaiseEvent GenericErr(Me, HataStr)
        ConFault = True
    End Sub

    Private Sub NetPropertDoldur()
        On Error Resume Next
        Dim NetAdrStr() As String
        Dim LocalBrate() As String
        NetAdrStr = Split(TreeView1.Nodes(0).Text, "'")  'Net la plc ve bilgisayar adresleri
        ' The text after the first apostrophe holds, comma-separated: PC address, PC baud rate,
        ' port, poll time and PLC baud rate.
        LocalBrate = Split(NetAdrStr(1), ",")  'Net la plc ve bilgisayar adresleri
        NetAdrStr = Split(TreeView1.Nodes(0).Nodes(0).Text, "'")
        ' The PLC address starts at the eighth character of the child node's text after its
        ' apostrophe.
        PlcAdress = Mid(NetAdrStr(1), 8, NetAdrStr(1).Length - 7)
        PcAdress = LocalBrate(0)
        PcBaudrate = LocalBrate(1)
        PcPort = LocalBrate(2)
        PollTime = LocalBrate(3)
        PlcBaudrate = LocalBrate(4)
        TreeView1.Nodes(0).BackColor = Color.White
    End Sub
    Private Sub SenkronYap()
        'Array ile yapılan yavaşlığı ortadan kaldırmak için
        ReDim Senkron(DataGridView2.RowCount)
        SenkronBlok = True
        Dim Minus As Integer
        Minus = 1
        ' With user row adding on, the last grid row is the empty new row and is skipped.
        If DataGridView1.AllowUserToAddRows Then Minus = 2
        Dim Str_GoruntuList As New ArrayList
        Dim i As Integer
        Dim u As Integer
        For i = 0 To DataGridView1.RowCount - Minus
            Str_GoruntuList.Add(DataGridView1.Rows(i).Cells(1).Value)
        Next
        For u = 0 To DataGridView2.RowCount - 1
            ' Senkron holds the DataGridView1 row with the same name, or -1 if none; IndexOf
            ' returns the first match when a name appears twice.
            Senkron(u) = Str_GoruntuList.IndexOf(DataGridView2.Rows(u).Cells(4).Value)
        Next
        SenkronBlok = False

    End Sub
    Private Sub DisConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisConnect.Click
        ConnectOff_ = 1   'Connect sırasında iken olan Disconnect için temizlik
        PollSyc_ = PollTime
    End Sub
    Private Sub ConnectStrYap()
        Kaydır_ = 0
        KaydırCon_ = 0
        Byt_(1) = 1
        Byt_(2) = 4
        Byt_(3) = 2
        Byt_(4) = 16  'Response cr code 10
        Byt_(5) = 3  ' Request address
        Byt_(6) = 20  'Response address
        Byt_(10) = 1
        Byt_(11) = 3
        Byt_(12) = 2
        Byt_(13) = 23  'Response cr code 17
        Byt_(14) = 0
        If PlcBaudrate = 19200 Then
            '08 0 13 16 20 80 0 37 0 60 0 22 0 0 0 10 2 32 15 5 1 1 3 48 16 3 48 0 13 0 12 3 96 224 4 0 128 0 2 1 6 1 0 0 1 2 3 16 6 6 16 60 1 12 0 241 0 0 20 1 0 0 1 0 0 5 0 0 0 240 0 0 1 0 1 3 62 40 15 3 48
            Byt_(15) = 100   'Response cr code 21
            Byt_(16) = 0
            Byt_(17) = 37     'Response  PLC Buss address
            Byt_(18) = 0
            Byt_(19) = 60
            Byt_(20) = 0
            Byt_(21) = 22
            Byt_(22) = 0
            Byt_(23) = 0
            Byt_(24) = 10   'Response  ID and Sub ID
            Byt_(25) = 2
            Byt_(26) = PcAdress  'FC Bus address
            ' A bus address of 16 is written twice, and every later byte moves up one place
            ' through Kaydır_.
            If PcAdress = 16 Then
                Byt_(27) = 16
                Kaydır_ = Kaydır_ + 1
            End If
            Byt_(27 + Kaydır_) = 15
            Byt_(28 + Kaydır_) = 5
        Else
            Byt_(15) = 159
            Byt_(16) = 1
            Byt_(17) = 60
            Byt_(18) = 0
            Byt_(19) = 144
            Byt_(20) = 1
            Byt_(21) = 20
            Byt_(22) = 0
            Byt_(23) = 0
            Byt_(24) = 5
            Byt_(25) = 2
            Byt_(26) = PcAdress
            If PcAdress = 16 Then
                Byt_(27) = 16
                Kaydır_ = Kaydır_ + 1
            End If
            Byt_(27 + Kaydır_) = 31
            Byt_(28 + Kaydır_) = 2
        End If
        'Request
        Byt_(29 + Kaydır_) = 1
        Byt_(30 + Kaydır_) = 1  ' response r op status
        Byt_(31 + Kaydır_) = 3
        Byt_(32 + Kaydır_) = 63  'r code
        Byt_(33 + Kaydır_) = 16
        Byt_(34 + Kaydır_) = 3  'response r ex code
        Byt_(35 + Kaydır_) = 63
        Byt_(39 + Kaydır_) = 0  'Request
        Byt_(40 + Kaydır_) = 13  'Request
        Byt_(41 + Kaydır_) = 0  'r fc code
        ' The frame carries the current PokeNo_, so it changes from one connect to the next.
        Byt_(42 + Kaydır_) = PokeNo_  'r fc code
        Byt_(43 + Kaydır_) = 224  'Response LSap Byte_.Kullanacağının plc de olması gerekı Local adrs (pc)
        Byt_(44 + Kaydır_) = 4  'Response Rsap sında Transfer edilicek plc in Adrs
        Byt_(45 + Kaydır_) = 0
        Byt_(46 + Kaydır_) = 128
        Byt_(47 + Kaydır_) = 0
        Byt_(48 + Kaydır_) = 2
        Byt_(49 + Kaydır_) = 1
        Byt_(50 + Kaydır_) = 6
        Byt_(51 + Kaydır_) = 1
        Byt_(52 + Kaydır_) = 0
        Byt_(53 + Kaydır_) = 0
        Byt_(54 + Kaydır_) = 1
        Byt_(55 + Kaydır_) = 2
        Byt_(56 + Kaydır_) = PlcAdress
        ' A PLC address of 16 is doubled the same way, adding a second shift for the bytes after
        ' it.
        If PlcAdress = 16 Then

            Byt_(57 + Kaydır_) = 16
            Kaydır_ = Kaydır_ + 1
        End If
        'Request
        Byt_(57 + Kaydır_) = 1
        Byt_(58 + Kaydır_) = 0
        Byt_(59 + Kaydır_) = 16
        Byt_(60 + Kaydır_) = 3
        Byt_(61 + Kaydır_) = 106
        Byt_(65 + Kaydır_) = 0  'Request
        Byt_(66 + Kaydır_) = 12
        Byt_(67 + Kaydır_) = 3
        Byt_(68 + Kaydır_) = PokeNo_
        Byt_(69 + Kaydır_) = 5
        Byt_(70 + Kaydır_) = 1
        Byt_(71 + Kaydır_) = 16
        Byt_(72 + Kaydır_) = 3
        Byt_(73 + Kaydır_) = 12
        Byt_(77 + Kaydır_) = 0  'Request
        Byt_(78 + Kaydır_) = 12
        Byt_(79 + Kaydır_) = 3
        Byt_(80 + Kaydır_) = PokeNo_
        Byt_(81 + Kaydır_) = 241
        Byt_(82 + Kaydır_) = 0
        Byt_(83 + Kaydır_) = 50
        Byt_(84 + Kaydır_) = 1
        Byt_(85 + Kaydır_) = 0
        Byt_(86 + Kaydır_) = 0
        Byt_(87 + Kaydır_) = 1
        Byt_(88 + Kaydır_) = 0
        Byt_(89 + Kaydır_) = 0
        Byt_(90 + Kaydır_) = 8
        Byt_(91 + Kaydır_) = 0
        Byt_(92 + Kaydır_) = 0
        Byt_(93 + Kaydır_) = 240
        Byt_(94 + Kaydır_) = 0
        Byt_(95 + Kaydır_) = 0
        Byt_(96 + Kaydır_) = 1
        Byt_(97 + Kaydır_) = 0
        Byt_(98 + Kaydır_) = 2
        Byt_(99 + Kaydır_) = 3
        Byt_(100 + Kaydır_) = 192
        Byt_(101 + Kaydır_) = 16
        Byt_(102 + Kaydır_) = 3
        ' The highest index written is 105 when both addresses are 16, so Byt_ must hold at least
        ' 106 entries.
        Byt_(103 + Kaydır_) = 253

        'STX yazılırken Kaydır_ tayin ediliyor.
        If PcAdress = 16 Then Kaydır_ = 1 Else Kaydır_ = 0
        If PlcAdress = 16 Then KaydırCon_ = 1
    End Sub

    Private Sub QueryConStringYap()

        'KaydırCon_ ayrı olarak Cycle dan farklı tayin ediliyor. 
        'Cevap için Cycle dan farklı olarak kaydırma kullanılmıyor
        'çünkü Poke daki adresi cevapdaki yapmıyor.
        KaydırCon_ = 0
        Byt_(0) = 0
        Byt_(1) = 12
        Byt_(2) = 3
        ' The first reply byte is the same PokeNo_ that was sent in the connect frame.
        Byt_(3) = PokeNo_  'Response nin ilk byt_.Poke_ daki gibi olmalı
        Byt_(4) = 176
        Byt_(5) = 1  'Query l durumunda AK Local adress response yerıne geçiyor
        Byt_(6) = Byt6_Hile_
        ' A value of 16 is doubled here too, moving the last two bytes up one place.
        If Byt_(6) = 16 Then
            Byt_(7) = 16
            KaydırCon_ = KaydırCon_ + 1
        End If
        Byt_(7 + KaydırCon_) = 16
        Byt_(8 + KaydırCon_) = 3
    End Sub

    ''' <summary>
    ''' Puts a request byte at index Sıra, moved up by the bytes doubled before it. A byte of 16 is
    ''' sent twice and counted in Kaydır_.
    ''' </summary>
    Private Sub KaydırYaz(ByVal Sıra As Integer, ByVal Deger As Byte)
        Byt_(Sıra + Kaydır_) = Deger
        If Deger = 16 Then
            Kaydır_ = Kaydır_ + 1
            Byt_(Sıra + Kaydır_) = 16
        End If
    End Sub

    ''' <summary>
    ''' Fills Byt_(0..) with the header of an S7 request, up to the doubled 16 at index
    ''' 20 and its transport size: 00 0C 03 ref F1 seq 32 01 00 00 01 00, then the parameter and data
    ''' lengths, the function (04 read, 05 write), one item, 12 0A 10 10. Kaydır_ starts from 0.
    ''' </summary>
    Private Sub S7BasYap(ByVal Fonksiyon As Byte, ByVal VeriBoy As Integer, ByVal Transport As Byte)
        Kaydır_ = 0
        Byt_(0) = 0
        Byt_(1) = 12
        Byt_(2) = 3
        Byt_(3) = PokeNo_
        Byt_(4) = 241
        KaydırYaz(5, Byt15_Hile_)
        KaydırYaz(6, 50)
        KaydırYaz(7, 1)
        KaydırYaz(8, 0)
        KaydırYaz(9, 0)
        KaydırYaz(10, 1)
        KaydırYaz(11, 0)
        KaydırYaz(12, 0)
        KaydırYaz(13, 14)
        KaydırYaz(14, VeriBoy \ 256)
        KaydırYaz(15, VeriBoy Mod 256)
        KaydırYaz(16, Fonksiyon)
        KaydırYaz(17, 1)
        KaydırYaz(18, 18)
        KaydırYaz(19, 10)
        ' The 10 at index 20 is always sent twice; the request lengths of steps 21 and 31 count it.
        Byt_(20 + Kaydır_) = 16
        Byt_(21 + Kaydır_) = 16
        KaydırYaz(22, Transport)
    End Sub

    ''' <summary>
    ''' Fills Byt_(23..30) with the count, the block, the area and the start address in bits of
    ''' row Satır, high bytes first.
    ''' </summary>
    Private Sub S7AdresYap(ByVal Satır As Integer, ByVal Adet As Integer, ByVal BitAdres As Integer)
        Dim Blok As Integer = Val(DataGridView2.Rows(Satır).Cells(9).Value)
        KaydırYaz(23, Adet \ 256)
        KaydırYaz(24, Adet Mod 256)
        KaydırYaz(25, Blok \ 256)
        KaydırYaz(26, Blok Mod 256)
        KaydırYaz(27, DataGridView2.Rows(Satır).Cells(10).Value)
        KaydırYaz(28, BitAdres \ 65536)
        KaydırYaz(29, (BitAdres \ 256) Mod 256)
        KaydırYaz(30, BitAdres Mod 256)
    End Sub

    Private Sub QuerySringYap()
        ' The request covers RowNo_ and the rows after it that ReadValue decodes from the same
        ' answer: same group, area and block, each starting where the bytes before it end. A bit
        ' row takes one byte, shared with the bit rows right after it on the same byte; a Date row
        ' takes four.
        Dim Adres As Integer = Val(DataGridView2.Rows(RowNo_).Cells(11).Value)
        Dim Boy, i As Integer
        BeklenenByt_ = 0
        For i = RowNo_ To DataGridView2.RowCount - 1
            If DataGridView2.Rows(i).Cells(1).Value <> DataGridView2.Rows(RowNo_).Cells(1).Value Then Exit For
            If DataGridView2.Rows(i).Cells(9).Value <> DataGridView2.Rows(RowNo_).Cells(9).Value Then Exit For
            If DataGridView2.Rows(i).Cells(10).Value <> DataGridView2.Rows(RowNo_).Cells(10).Value Then Exit For
            If Val(DataGridView2.Rows(i).Cells(11).Value) <> Adres + BeklenenByt_ Then Exit For
            Boy = DataGridView2.Rows(i).Cells(8).Value
            If DataGridView2.Rows(i).Cells(5).Value = "Date" Then Boy = 4
            If Boy = 0 Then
                Boy = 1
                If i < DataGridView2.RowCount - 1 Then
                    If DataGridView2.Rows(i).Cells(11).Value = DataGridView2.Rows(i + 1).Cells(11).Value And DataGridView2.Rows(i + 1).Cells(12).Value <> "" _
                        And DataGridView2.Rows(i).Cells(9).Value = DataGridView2.Rows(i + 1).Cells(9).Value _
                        And DataGridView2.Rows(i).Cells(10).Value = DataGridView2.Rows(i + 1).Cells(10).Value _
                        And DataGridView2.Rows(i).Cells(1).Value = DataGridView2.Rows(i + 1).Cells(1).Value Then Boy = 0
                End If
            End If
            If BeklenenByt_ + Boy > 222 Then Exit For
            BeklenenByt_ = BeklenenByt_ + Boy
        Next

        S7BasYap(4, 0, 2)
        S7AdresYap(RowNo_, BeklenenByt_, Adres * 8)
        Byt_(31 + Kaydır_) = 16
        Byt_(32 + Kaydır_) = 3
    End Sub

    Private Sub WriteQuerySringYap()
        ' The value that integer_kontrol left in Cells(7) of row YazRowNo(YazSıra), encoded for
        ' its type as ReadValue decodes it, high byte first; a bit row writes one bit.
        Dim Satır As Integer = YazRowNo(YazSıra)
        Dim Tip As String = DataGridView2.Rows(Satır).Cells(5).Value
        Dim Deger As String = DataGridView2.Rows(Satır).Cells(7).Value
        Dim Sayi As Long
        Dim Taban, i As Integer
        Select Case Tip
            Case "Boolean"
                BeklenenByt_ = 1
                If CBool(Deger) Then Sayi = 1
            Case "Usigned int8", "Signed int8"
                BeklenenByt_ = 1
                Sayi = CLng(Deger)
            Case "Usigned int16", "Signed int16"
                BeklenenByt_ = 2
                Sayi = CLng(Deger)
            Case "Counter"
                ' BCD: 523 is 05 23.
                BeklenenByt_ = 2
                Sayi = CLng("&H" & Deger)
            Case "Simatic Time"
                ' Bits 12-13 hold the base of 10 ms, 100 ms, 1 s or 10 s, picked by the ranges of
                ' S5Time, and three BCD digits the count of that base.
                BeklenenByt_ = 2
                Sayi = ZamanMs(Deger)
                If Sayi > 994 Then Taban = 1
                If Sayi > 99949 Then Taban = 2
                If Sayi > 999499 Then Taban = 3
                Sayi = Taban * 4096 + CLng("&H" & CStr(Math.Round(Sayi / (10 ^ (Taban + 1)))))
            Case "Date"
                BeklenenByt_ = 2
                Sayi = DateDiff(DateInterval.Day, New Date(627667488000000000), CDate(Deger))
            Case "Floatpoint"
                BeklenenByt_ = 4
                Sayi = BitConverter.ToInt32(BitConverter.GetBytes(CSng(Deger)), 0)
            Case "Time", "Time Of Day"
                BeklenenByt_ = 4
                Sayi = ZamanMs(Deger)
            Case Else
                BeklenenByt_ = 4
                Sayi = CLng(Deger)
        End Select
        Dim Bytes() As Byte = BitConverter.GetBytes(Sayi)
        Dim BitAdres As Integer = Val(DataGridView2.Rows(Satır).Cells(11).Value) * 8

        If Tip = "Boolean" Then
            S7BasYap(5, 5, 1)
            S7AdresYap(Satır, 1, BitAdres + Val(DataGridView2.Rows(Satır).Cells(12).Value))
        Else
            S7BasYap(5, 4 + BeklenenByt_, 2)
            S7AdresYap(Satır, BeklenenByt_, BitAdres)
        End If
        ' The data item: 00, its transport size (03 bit, 04 bytes) and its length in bits.
        KaydırYaz(31, 0)
        KaydırYaz(32, If(Tip = "Boolean", 3, 4))
        KaydırYaz(33, 0)
        KaydırYaz(34, If(Tip = "Boolean", 1, BeklenenByt_ * 8))
        For i = 0 To BeklenenByt_ - 1
            KaydırYaz(35 + i, Bytes(BeklenenByt_ - 1 - i))
        Next
        Byt_(35 + BeklenenByt_ + Kaydır_) = 16
        Byt_(36 + BeklenenByt_ + Kaydır_) = 3
    End Sub

    ''' <summary>
    ''' Milliseconds of a time text as Time, TimeOfDay and S5Time write it: fields joined by
    ''' AyracTime, the last one seconds and whole milliseconds after a dot, an optional "-" first.
    ''' </summary>
    Private Function ZamanMs(ByVal Deger As String) As Long
        Dim Carpan() As Long = {1000, 60000, 3600000, 86400000}
        Dim Parca() As String = Split(Replace(Deger, "-", ""), AyracTime)
        Dim Saniye() As String = Split(Parca(Parca.Length - 1), ".")
        Dim Ms As Long
        Dim i As Integer
        If Saniye.Length > 1 Then Ms = Val(Saniye(1))
        Parca(Parca.Length - 1) = Saniye(0)
        For i = 0 To Parca.Length - 1
            Ms = Ms + Val(Parca(Parca.Length - 1 - i)) * Carpan(i)
        Next
        If Mid(Deger, 1, 1) = "-" Then Ms = -Ms
        Return Ms
    End Function

    Private Sub DisConStrYap()
        ' Two frames: the disconnect 00 0C 03 ref 80 at Byt_(0..7) and the adapter's 01 04 02 at
        ' Byt_(8..13), each with DLE ETX before the BCC that steps 100 and 103 add.
        Byt_(0) = 0
        Byt_(1) = 12
        Byt_(2) = 3
        Byt_(3) = PokeNo_
        Byt_(4) = 128
        Byt_(5) = 16
        Byt_(6) = 3
        Byt_(8) = 1
        Byt_(9) = 4
        Byt_(10) = 2
        Byt_(11) = 16
        Byt_(12) = 3
    End Sub


End Class
