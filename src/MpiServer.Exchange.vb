' Runs a serial exchange with a device as a timer-driven state machine. Each Poke tick reads
' whatever characters have arrived and feeds them one at a time through Step_, which answers with
' DLE/STX handshakes and sends slices of Byt_ prepared by Bcc. Steps 1–18 set up the connection.
' Step 19 sends a header and branches to a read (20–25) or to a pending write taken from YazVar
' (30–35), and steps 100–105 tear the link down. SerialPort1_DataReceived only bumps RcvCnt, which
' the tick uses to tell quiet ticks from busy ones and clears at the end. Byte_ is the shared
' position in the reply being collected in Byt_Rcv_.
Imports System.IO.Ports

Partial Public Class MpiServer
  Inherits UserControl

  ''' <summary>
  ''' Sending, receiving and timeout handling all happen here, not in the receive event, so one tick
  ''' processes every character read so far and then checks for stalls.
  ''' </summary>
  Private Sub Poke_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Poke.Tick
    ' A statement that throws, such as a port write or an out-of-range index into Byt_Rcv_ or a
    ' grid row, is skipped and the tick continues with the next statement.
    On Error Resume Next

    ' PollSyc_ grows by 10 per tick and is folded back to 0 past 10100, so it stays bounded even
    ' while no idle step resets it.
    If PollSyc_ > 10100 Then PollSyc_ = 0
    ' While TimeOutCnt is not -1, QueryCnt counts ticks; after 60000 ticks ConnectOff_ is set, and
    ' the next pass through step 20 or 30 turns into the disconnect at step 100.
    If TimeOutCnt <> -1 And ConnectOff_ = 0 Then
      QueryCnt += 1
      If QueryCnt > 60000 Then ConnectOff_ = 1
    End If
    PollSyc_ += 10

    ' Step 26 is the idle gap between polls: nothing is sent until PollSyc_ reaches PollTime, e.g.
    ' PollTime 200 waits 20 ticks after the reset. Both counters then advance through 1..255,
    ' wrapping to 1 rather than 0, before the header is rebuilt and STX opens step 19.
    If Step_ = 26 Then
      Poke_ = 0
      If PollSyc_ < PollTime Then Exit Sub
      PollSyc_ = 0
      If Byt6_Hile_ < 255 Then
        Byt6_Hile_ += 1
      Else
        Byt6_Hile_ = 1
      End If
      If Byt15_Hile_ < 255 Then
        Byt15_Hile_ += 1
      Else
        Byt15_Hile_ = 1
      End If
      QueryConStringYap()
      SerialPort1.Write(STX)
      Byte_ = 0
      Step_ = 19
      Exit Sub
    End If

    ' Step 4 resends STX only on ticks with no data, on the 10th, 20th … 90th such tick counted by
    ' Start_; after the 90th it stops resending.
    If RcvCnt > 0 Then
      Poke_ = 0
    Else
      If Step_ = 4 Then
        Start_ += 1
        Select Case Start_
          Case Is = 10 : SerialPort1.Write(STX)
          Case Is = 20 : SerialPort1.Write(STX)
          Case Is = 30 : SerialPort1.Write(STX)
          Case Is = 40 : SerialPort1.Write(STX)
          Case Is = 50 : SerialPort1.Write(STX)
          Case Is = 60 : SerialPort1.Write(STX)
          Case Is = 70 : SerialPort1.Write(STX)
          Case Is = 80 : SerialPort1.Write(STX)
          Case Is = 90 : SerialPort1.Write(STX)
        End Select
      End If
    End If

    Dim N As Char
    ' Mono's ReadExisting waits for data when none has come, so it is called only when some has.
    Dim Read_Buffer As String = ""
    If SerialPort1.BytesToRead > 0 Then Read_Buffer = SerialPort1.ReadExisting
    Dim I As Integer
    ' Each character advances the current step; a jump to GoError or StallCheck leaves the loop
    ' and drops the rest of the buffer.
    For I = 1 To Read_Buffer.Length
      N = Mid(Read_Buffer, I, 1)
      Select Case Step_

        Case Is = 0
          SerialPort1.Write(STX)

        ' Bcc is always called on exactly the slice about to be written, so whatever it prepares
        ' in Byt_ is in place when that slice is sent.
        Case Is = 1
          If N = DLE Then
            Bcc(1, 6)

            SerialPort1.Write(Byt_, 1, 6)
            Step_ += 1
          Else
            GoTo GoError
          End If

        ' Steps 2, 5, 12, 15, 22 and 32 expect DLE then STX, with Byte_ as the 0/1 position, and
        ' answer DLE to accept the reply that follows.
        Case Is = 2
          Select Case Byte_
            Case Is = 0
              If N = NAK Then
                SerialPort1.Write(STX)
                Step_ = 1
              End If
              If N <> DLE Then GoTo GoError
              Byte_ += 1
            Case Is = 1
              If N <> STX Then GoTo GoError
              SerialPort1.Write(DLE)
              Step_ += 1
              Byte_ = 0
          End Select

        Case Is = 3
          ' A reply whose first character is STX is an error; every collecting step repeats this
          ' check.
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          If Byte_ >= 6 Then
            ' Only a buffer shorter than 12 characters is checked as a 6-byte
            ' SOH/EOT/?/DLE/ETX/BCC frame. A longer buffer is accepted without checks, and the
            ' jump to StallCheck discards the rest of it.
            If Read_Buffer.Length < 12 Then
              If Asc(SOH) <> Byt_Rcv_(0) Then GoTo GoError
              If Asc(EOT) <> Byt_Rcv_(1) Then GoTo GoError
              If Asc(DLE) <> Byt_Rcv_(3) Then GoTo GoError
              If Asc(ETX) <> Byt_Rcv_(4) Then GoTo GoError
              If Bcc_Rcv(5) = False Then GoTo GoError

              SerialPort1.Write(DLE)
              SerialPort1.Write(STX)
              Byte_ = 0
              Step_ += 1
            Else
              SerialPort1.Write(DLE)
              SerialPort1.Write(STX)
              Byte_ = 0
              Step_ += 1
              GoTo StallCheck
            End If
          End If

        Case Is = 4
          If N <> DLE Then GoTo GoError
          Bcc(10, 26 + Kaydır_)

          SerialPort1.Write(Byt_, 10, 26 + Kaydır_)
          Step_ += 1

        Case Is = 5
          Select Case Byte_
            Case Is = 0
              If N <> DLE Then GoTo GoError
              Byte_ = 1
            Case Is = 1
              If N <> STX Then GoTo GoError
              Byte_ = 0
              SerialPort1.Write(DLE)
              Step_ += 1
          End Select

        Case Is = 6
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          ' The 12-character reply must start with SOH, have ETX at positions 1 and 10, and carry
          ' its BCC at 11.
          If Byte_ >= 12 Then
            If Asc(SOH) <> Byt_Rcv_(0) Then GoTo GoError

            If Asc(ETX) <> Byt_Rcv_(1) Then GoTo GoError
            If Asc(ETX) <> Byt_Rcv_(10) Then GoTo GoError
            If Bcc_Rcv(11) = False Then GoTo GoError

            SerialPort1.Write(DLE)
            SerialPort1.Write(STX)
            Byte_ = 0
            Step_ += 1
          End If

        Case Is = 7
          If N <> DLE Then GoTo GoError
          ' Steps 4, 7, 11 and 14 send regions of Byt_ that shift with Kaydır_ and KaydırCon_,
          ' each starting three bytes after the previous one ends; with both at zero they cover
          ' 10–35, 39–61, 65–73 and 77–103.
          Bcc(39 + Kaydır_, 23 + KaydırCon_)

          SerialPort1.Write(Byt_, 39 + Kaydır_, 23 + KaydırCon_)
          Step_ += 1

        ' Steps 8 and 9 take the DLE STX pair one character per step, without using Byte_.
        Case Is = 8
          If N <> DLE Then GoTo GoError
          Step_ += 1

        Case Is = 9
          If N <> STX Then GoTo GoError

          SerialPort1.Write(DLE)
          Step_ += 1

        Case Is = 10
          ' Step 10 takes a single character, acknowledges it and jumps to StallCheck, so anything
          ' else in this read is dropped.
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          SerialPort1.Write(DLE)
          SerialPort1.Write(STX)
          Byte_ = 0
          Step_ += 1
          GoTo StallCheck
        Case Is = 11
          If N <> DLE Then GoTo GoError

          Bcc(65 + Kaydır_ + KaydırCon_, 9)

          SerialPort1.Write(Byt_, 65 + Kaydır_ + KaydırCon_, 9)
          Step_ += 1

        Case Is = 12
          Select Case Byte_
            Case Is = 0
              If N <> DLE Then GoTo GoError

              Byte_ += 1
            Case Is = 1
              If N <> STX Then GoTo GoError

              SerialPort1.Write(DLE)
              Step_ += 1
              Byte_ = 0
          End Select

        Case Is = 13
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          ' The 9-character reply ends with DLE ETX at positions 6–7 and the BCC at 8.
          If Byte_ >= 9 Then
            If Asc(DLE) <> Byt_Rcv_(6) Then GoTo GoError

            If Asc(ETX) <> Byt_Rcv_(7) Then GoTo GoError
            If Bcc_Rcv(8) = False Then GoTo GoError

            SerialPort1.Write(DLE)
            SerialPort1.Write(STX)
            Byte_ = 0
            Step_ += 1
          End If

        Case Is = 14
          If N <> DLE Then GoTo GoError
          Bcc(77 + Kaydır_ + KaydırCon_, 27)

          SerialPort1.Write(Byt_, 77 + Kaydır_ + KaydırCon_, 27)
          Step_ += 1


        Case Is = 15
          Select Case Byte_
            Case Is = 0
              If N <> DLE Then GoTo GoError

              Byte_ += 1
            Case Is = 1
              If N <> STX Then GoTo GoError

              SerialPort1.Write(DLE)
              Step_ += 1
              Byte_ = 0
          End Select

        Case Is = 16
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          ' The 10-character reply ends with DLE ETX BCC at 7–9; only DLE is sent back, because
          ' step 17 waits for the device's own STX.
          If Byte_ >= 10 Then
            If Asc(DLE) <> Byt_Rcv_(7) Then GoTo GoError

            If Asc(ETX) <> Byt_Rcv_(8) Then GoTo GoError
            If Bcc_Rcv(9) = False Then GoTo GoError

            SerialPort1.Write(DLE)
            Byte_ = 0
            Step_ += 1
          End If


        Case Is = 17
          If N <> STX Then GoTo GoError

          SerialPort1.Write(DLE)
          Step_ += 1

        Case Is = 18
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          ' The 29-character reply ends setup: the counters restart at 0 and 1 and the header for
          ' step 19 is built.
          If Byte_ >= 29 Then
            If Asc(DLE) <> Byt_Rcv_(26) Then GoTo GoError

            If Asc(ETX) <> Byt_Rcv_(27) Then GoTo GoError
            If Bcc_Rcv(28) = False Then GoTo GoError

            SerialPort1.Write(DLE)
            SerialPort1.Write(STX)
            Byt6_Hile_ = 0
            Byt15_Hile_ = 1
            QueryConStringYap()
            Byte_ = 0
            Step_ += 1
          End If

        Case Is = 19
          If N <> DLE Then GoTo GoError

          ' The header covers Byt_ from 0 for 10 + KaydırCon_ bytes; a pending write in slot
          ' YazSıra sends the exchange to step 30, otherwise the read continues at step 20.
          Bcc(0, 10 + KaydırCon_)

          SerialPort1.Write(Byt_, 0, 10 + KaydırCon_)
          If YazVar(YazSıra) = False Then
            Step_ += 1
          Else
            Step_ = 30
          End If


        Case Is = 20
          If N <> DLE Then GoTo GoError

          SerialPort1.Write(STX)

          ' The request is built after STX goes out but before the device's DLE reaches step 21,
          ' which sends it from Byt_.
          QuerySringYap()
          If ConnectOff_ > 0 Then Step_ = 100 Else Step_ += 1
        Case Is = 21
          If N <> DLE Then GoTo GoError
          Bcc(0, 34 + Kaydır_)
          SerialPort1.Write(Byt_, 0, 34 + Kaydır_)
          Step_ += 1

        Case Is = 22
          Select Case Byte_
            Case Is = 0
              If N <> DLE Then GoTo GoError

              Byte_ += 1
            Case Is = 1
              If N <> STX Then GoTo GoError

              SerialPort1.Write(DLE)
              Step_ += 1
              Byte_ = 0
          End Select

        Case Is = 23
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          ' The length is not fixed: from the tenth character on, each new character checks
          ' whether the last three are DLE, ETX and a valid BCC, and collecting continues until
          ' they are.
          If Byte_ >= 10 Then
            If (Byt_Rcv_(Byte_ - 3) = Asc(DLE)) And (Byt_Rcv_(Byte_ - 2) = Asc(ETX)) Then

              If Bcc_Rcv(Byte_ - 1) = False Then
                GoTo GoError

              End If

              SerialPort1.Write(DLE)
              Byte_ = 0
              Step_ += 1
            End If
          End If

        Case Is = 24
          If N <> STX Then GoTo GoError

          SerialPort1.Write(DLE)
          Step_ += 1
          HileSay_ = 0
          HileYrd_ = False
          wait = 0


        Case Is = 25
          Byt_Rcv_(Byte_) = Asc(N)

          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          ' HileSay_ counts DLE characters, but HileYrd_ makes a doubled DLE count once. The
          ' closing DLE is counted too, which the "- 1" below offsets.
          If (N = DLE) And (HileYrd_ = False) Then HileSay_ += 1 : HileYrd_ = True Else HileYrd_ = False
          Byte_ += 1
          ' E.g. BeklenenByt_ 4 with one doubled DLE in the data: after the closing DLE, HileSay_
          ' is 2, so the trailer check starts at 27 + 4 + 2 - 1 = 32 characters.
          If Byte_ >= 27 + BeklenenByt_ + HileSay_ - 1 Then
            If (Byt_Rcv_(Byte_ - 3) = Asc(DLE)) And (Byt_Rcv_(Byte_ - 2) = Asc(ETX)) Then

              If Bcc_Rcv(Byte_ - 1) = False Then
                GoTo GoError
              End If
              SerialPort1.Write(DLE)
              ReadValue()
              ' After a good read, the tick idles at step 26 only when no write is pending and
              ' PollTime exceeds 10; otherwise it goes straight back to step 19 with fresh
              ' counters.
              If YazVar(YazSıra) = False And PollTime > 10 Then
                Step_ = 26
              Else
                If Byt6_Hile_ < 255 Then
                  Byt6_Hile_ += 1
                Else
                  Byt6_Hile_ = 1
                End If
                If Byt15_Hile_ < 255 Then
                  Byt15_Hile_ += 1
                Else
                  Byt15_Hile_ = 1
                End If
                QueryConStringYap()
                SerialPort1.Write(STX)
                Byte_ = 0
                Step_ = 19
              End If
              ' The label text is compared as a number; once it reaches 200000, ClearCounter runs
              ' instead of the increment.
              If GoodCount.Text < 200000 Then
                GoodCount.Text = Val(GoodCount.Text) + 1
              Else
                ClearCounter()
              End If
            End If
          End If

        Case Is = 30
          If N <> DLE Then GoTo GoError

          SerialPort1.Write(STX)

          WriteQuerySringYap()
          If ConnectOff_ > 0 Then Step_ = 100 Else Step_ += 1
        Case Is = 31
          If N <> DLE Then GoTo GoError
          ' The write frame grows with BeklenenByt_, the size of the value being written.
          Bcc(0, 38 + Kaydır_ + BeklenenByt_)
          SerialPort1.Write(Byt_, 0, 38 + Kaydır_ + BeklenenByt_)
          Step_ += 1

        Case Is = 32
          Select Case Byte_
            Case Is = 0
              If N <> DLE Then GoTo GoError

              Byte_ += 1
            Case Is = 1
              If N <> STX Then GoTo GoError

              SerialPort1.Write(DLE)
              Step_ += 1
              Byte_ = 0
          End Select

        Case Is = 33
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          If Byte_ >= 10 Then
            If (Byt_Rcv_(Byte_ - 3) = Asc(DLE)) And (Byt_Rcv_(Byte_ - 2) = Asc(ETX)) Then
              If Bcc_Rcv(Byte_ - 1) = False Then GoTo GoError

              SerialPort1.Write(DLE)
              Byte_ = 0
              Step_ += 1
            End If
          End If

        Case Is = 34
          If N <> STX Then GoTo GoError
          SerialPort1.Write(DLE)
          Step_ += 1
          HileSay_ = 0
          HileYrd_ = False
          wait = 0


        Case Is = 35
          Byt_Rcv_(Byte_) = Asc(N)
          If Asc(STX) = Byt_Rcv_(0) Then GoTo GoError
          If (N = DLE) And (HileYrd_ = False) Then HileSay_ += 1 : HileYrd_ = True Else HileYrd_ = False
          Byte_ += 1
          ' The write acknowledgement has a fixed base of 20 characters plus the counted DLEs,
          ' with no BeklenenByt_ term.
          If Byte_ >= 20 + HileSay_ - 1 Then
            If (Byt_Rcv_(Byte_ - 3) = Asc(DLE)) And (Byt_Rcv_(Byte_ - 2) = Asc(ETX)) Then
              If Bcc_Rcv(Byte_ - 1) = False Then GoTo GoError

              SerialPort1.Write(DLE)
              ' The finished slot is cleared, and the cursor moves to the next slot if it is
              ' pending, otherwise back to 0.
              YazVar(YazSıra) = False
              YazRowNo(YazSıra) = -1
              If YazVar(YazSıra + 1) = True Then YazSıra += 1 Else YazSıra = 0
              If YazSıra >= YazVar.Length Then YazSıra = 0
              If Byt6_Hile_ < 255 Then
                Byt6_Hile_ += 1
              Else
                Byt6_Hile_ = 1
              End If
              If Byt15_Hile_ < 255 Then
                Byt15_Hile_ += 1
              Else
                Byt15_Hile_ = 1
              End If
              QueryConStringYap()

              SerialPort1.Write(STX)
              Byte_ = 0
              Step_ = 19
              If GoodCount.Text < 200000 Then
                GoodCount.Text = Val(GoodCount.Text) + 1
              Else
                ClearCounter()
              End If
            End If
          End If

        Case Is = 100
          If N <> DLE Then GoTo GoError
          ' Steps 100–105 only count characters without checking them, and ConOff is called once
          ' the last 6 arrive.
          DisConStrYap()
          Bcc(0, 8)
          SerialPort1.Write(Byt_, 0, 8)
          Step_ += 1

        Case Is = 101
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Byte_ >= 2 Then
            SerialPort1.Write(DLE)
            Step_ += 1
            Byte_ = 0
          End If

        Case Is = 102
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Byte_ >= 8 Then
            SerialPort1.Write(DLE)
            SerialPort1.Write(STX)
            Step_ += 1
            Byte_ = 0
          End If

        Case Is = 103
          If N <> DLE Then GoTo GoError
          Bcc(8, 6)
          SerialPort1.Write(Byt_, 8, 6)
          Step_ += 1

        Case Is = 104
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Byte_ >= 2 Then
            SerialPort1.Write(DLE)
            Step_ += 1
            Byte_ = 0
          End If

        Case Is = 105
          Byt_Rcv_(Byte_) = Asc(N)
          Byte_ += 1
          If Byte_ >= 6 Then
            SerialPort1.Write(DLE)
            Byte_ = 0
            ConOff()
          End If

      End Select

    Next
' The checks below run only on ticks with no new data, so wait counts quiet ticks.
StallCheck:

    If RcvCnt > 0 Then GoTo GoEnd
    ' A write reply that stops after more than 7 characters is abandoned on the third quiet tick.
    ' The row is marked in DataGridView1 unless SenkronBlok is set, errors are raised with the
    ' value in column 6 of DataGridView2, reading of that row is blocked, the slot is dropped and
    ' the link is rebuilt through step 4.
    If Step_ = 35 And Byte_ > 7 Then
      wait += 1
      If wait < 3 Then GoTo GoEnd
      SerialPort1.Write(DLE)

      If SenkronBlok = False Then
        If Senkron(YazRowNo(YazSıra)) > -1 Then
          DataGridView1.Rows(Senkron(YazRowNo(YazSıra))).DefaultCellStyle.BackColor = Color.Salmon
        End If
      End If

      RaiseEvent SetErr_(Me, YazRowNo(YazSıra))
      RaiseEvent ReadValue_(Me, YazRowNo(YazSıra), DataGridView2.Rows(YazRowNo(YazSıra)).Cells(6).Value)
      ReadValueBlok(YazRowNo(YazSıra)) = True
      YazVar(YazSıra) = False
      YazRowNo(YazSıra) = -1
      If YazVar(YazSıra + 1) = True Then YazSıra += 1 Else YazSıra = 0
      If YazSıra >= YazVar.Length Then YazSıra = 0
      ConnectStrYap()
      SerialPort1.Write(STX)
      Byte_ = 0
      Step_ = 4
      ConFault = True
      If BadCount.Text < 2000000000 Then
        BadCount.Text = Val(BadCount.Text) + 1
      Else
        BadCount.Text = 0
      End If

    End If

    ' A read reply that stalls is abandoned on the fourth quiet tick: the row is flagged, RowNo_
    ' moves on through GroupCyc, and polling resumes at step 19.
    If Step_ = 25 Then
      If RcvCnt > 0 Then GoTo GoEnd
      If Byte_ >= 27 + HileSay_ - 1 Then
        wait += 1
        If wait < 4 Then GoTo GoEnd
        SerialPort1.Write(DLE)
        If Byt6_Hile_ < 255 Then
          Byt6_Hile_ += 1
        Else
          Byt6_Hile_ = 1
        End If
        If Byt15_Hile_ < 255 Then
          Byt15_Hile_ += 1
        Else
          Byt15_Hile_ = 1
        End If
        SerialPort1.Write(STX)

        If SenkronBlok = False Then
          If Senkron(RowNo_) > -1 Then
            DataGridView1.Rows(Senkron(RowNo_)).DefaultCellStyle.BackColor = Color.Salmon
          End If
        End If
        RaiseEvent ReadErr_(Me, RowNo_)
        ReadValueBlok(RowNo_) = True
        RowNo_ += 1
        GroupCyc()
        QueryConStringYap()
        Byte_ = 0
        Step_ = 19
        ConFault = True
        If BadCount.Text < 2000000000 Then
          BadCount.Text = Val(BadCount.Text) + 1
        Else
          BadCount.Text = 0
        End If
      End If
    End If

    GoTo GoEnd
' Step_ is left unchanged, so the same step waits for its expected character again, while Byte_
' restarts collection at 0. During a disconnect, errors are not counted.
GoError:
    If ConnectOff_ > 0 Then GoTo GoEnd

    ConFault = True
    If BadCount.Text < 2000000000 Then
      BadCount.Text = Val(BadCount.Text) + 1
    Else
      BadCount.Text = 0
    End If
    Byte_ = 0
GoEnd:
    ' Every exit path reaches this reset, so the next tick's quiet test sees only arrivals made
    ' after it.
    RcvCnt = 0
  End Sub

  ''' <summary>
  ''' Raised on a worker thread: it only counts the arrival for Poke_Tick, which reads the data.
  ''' </summary>
  Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
    RcvCnt += 1
  End Sub


End Class
