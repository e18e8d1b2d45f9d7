' Validates and normalizes user input for the tag browser, leaving the accepted text in the shared
' Ret_Sayi value. Group names are the text before the first apostrophe of third-level TreeView1
' nodes. On Enter or when the box is validated, the NameSec box text is checked for illegal
' characters (karekter), then for duplicates (GroupNameKontrol); if both pass, the DataGridView2
' rows and the node text are renamed. integer_kontrol checks a value against a data-type name and
' hands "Simatic Time" input to S5Time. NodeOld_ must hold the selected node's text before a
' rename and is refreshed afterwards.
#Region "Imports Statements"



Imports System.Data.Common
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.IO.Ports
Imports System.Drawing

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal


#End Region

Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

#Region "DECLARATIONS"

#Region "Variables"
#End Region

#Region "Controls"
#End Region

#Region "Events"

#End Region

#End Region

#Region "TagSave_TagBrowser"


#Region "Basic"


#Region "GroupName"

    ''' <summary>
    ''' Renames the group in column 1 of every DataGridView2 row whose value equals the old name
    ''' taken from NodeOld_. It must run before NodeOld_ is overwritten, otherwise the rows would be
    ''' matched against the new name and never change.
    ''' </summary>
    Private Sub GroupNameChange()

        Dim str1() As String = Split(NodeOld_, "'")

        For j As Integer = 0 To DataGridView2.RowCount - 1

            If str1(0) = DataGridView2.Rows(j).Cells(1).Value Then
                DataGridView2.Rows(j).Cells(1).Value = NameSec.Text

            End If

        Next

    End Sub

    ''' <summary>
    ''' Gives the DEFAULT GROUP NAME.
    ''' </summary>
    ''' <returns>Group(i)(*i = proper integer)
    ''' </returns>
    Public Function GroupNameBul()

        ' Searches for the first free default name: candidates "Group 1", "Group 2" and so on are
        ' tried in order. For example, if "Group 1" and "Group 3" exist, "Group 2" is returned.
        Dim Gecici As String = "Group "
        Dim i As Integer
        Dim BulTek As String

        Do

            i = i + 1
            BulTek = Gecici & i

            For q As Integer = 0 To TreeView1.Nodes.Count - 1

                For w As Integer = 0 To TreeView1.Nodes.Item(q).Nodes.Count - 1

                    ' Only the third tree level is scanned, which is where group nodes sit; names
                    ' on the first two levels are never compared.
                    For e As Integer = 0 To TreeView1.Nodes.Item(q).Nodes.Item(w).Nodes.Count - 1

                        Dim Bol() As String = Split(TreeView1.Nodes.Item(q).Nodes.Item(w).Nodes.Item(e).Text, "'")

                        If BulTek = Bol(0) Then
                            ' A taken name jumps to the Loop line, so the counter moves to the
                            ' next candidate. The Return below is reached only when no node
                            ' matched.
                            GoTo Devam1
                        End If

                    Next
                Next
            Next

            Return (Gecici & i)
Devam1:
        Loop

    End Function

    ''' <summary>
    ''' Checks if any group has the same name which is not approved.
    ''' </summary>
    ''' <returns>If the check is unsuccessful the function returns false(0).
    ''' </returns>
    Public Function GroupNameKontrol(ByVal isim As String)

        ' Keeping the selected node's own current name counts as valid, so confirming an unchanged
        ' name is not reported as a duplicate. TreeView1.SelectedNode must not be Nothing here.
        Dim Bol() As String = Split(TreeView1.SelectedNode.Text, "'")

        If isim = Bol(0) Then
            Return (True)
        End If

        For q As Integer = 0 To TreeView1.Nodes.Count - 1

            For w As Integer = 0 To TreeView1.Nodes.Item(q).Nodes.Count - 1

                For e As Integer = 0 To TreeView1.Nodes.Item(q).Nodes.Item(w).Nodes.Count - 1

                    Bol = Split(TreeView1.Nodes.Item(q).Nodes.Item(w).Nodes.Item(e).Text, "'")

                    ' Any other third-level node whose name matches makes the name a duplicate.
                    ' The comparison is exact and case-sensitive, so "group 1" and "Group 1" are
                    ' treated as different.
                    If isim = Bol(0) Then
                        Return (False)
                    End If

                Next

            Next

        Next

        Return (True)

    End Function

    ''' <summary>
    ''' Commits a rename only on Enter. An illegal character leaves the colour unchanged, because
    ''' karekter has already raised GenericErr_. A duplicate turns the box salmon, and success turns
    ''' it light green.
    ''' </summary>
    Private Sub NameSec_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NameSec.KeyDown

        If e.KeyData <> Keys.Enter Then
            Exit Sub
        End If

        If (karekter(NameSec.Text) = False) Then
            Exit Sub
        End If

        If GroupNameKontrol(NameSec.Text) = False Then
            NameSec.BackColor = Color.Salmon
            Exit Sub
        End If

        NameSec.BackColor = Color.LightGreen
        GroupNameChange()
        ' The node text is rebuilt as newname'suffix, keeping the segment after the apostrophe.
        ' This requires the selected node's text to contain an apostrophe, or bol1(1) is out of
        ' range.
        Dim bol1() As String = Split(TreeView1.SelectedNode.Text, "'")
        TreeView1.SelectedNode.Text = NameSec.Text & "'" & bol1(1)
        ' Refreshes NodeOld_ so that the next rename matches the grid rows against the name just
        ' written.
        NodeOld_ = TreeView1.SelectedNode.Text

    End Sub

    ''' <summary>
    ''' Runs the same commit sequence as pressing Enter, so a name typed and then left by changing
    ''' focus is applied the same way.
    ''' </summary>
    Private Sub NameSec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameSec.Validated

        If (karekter(NameSec.Text) = False) Then
            Exit Sub
        End If

        If GroupNameKontrol(NameSec.Text) = False Then
            NameSec.BackColor = Color.Salmon
            Exit Sub
        End If

        NameSec.BackColor = Color.LightGreen
        GroupNameChange()
        Dim bol1() As String = Split(TreeView1.SelectedNode.Text, "'")
        TreeView1.SelectedNode.Text = NameSec.Text & "'" & bol1(1)
        NodeOld_ = TreeView1.SelectedNode.Text

    End Sub

#End Region


#Region "Character_Checking"

    ''' <summary>
    ''' Returns false if the text is empty or contains an illegal character, otherwise true.
    ''' </summary>
    Public Function karekter(ByVal str As String)

        ' Empty text is rejected without raising GenericErr_, so the caller shows no message for
        ' it.
        If str = "" Then
            Return (False)
        End If

        ' Checks the characters one by one with 1-based Mid and stops at the first forbidden one.
        ' The apostrophe has to be excluded because it is the separator that splits node text into
        ' name and suffix.
        For i As Integer = 1 To str.Length
            If Mid(str, i, 1) = "," Then
                ' The ByVal parameter is reused as the message, for example "/ Illegal Character",
                ' so the caller's string is unchanged.
                str = Mid(str, i, 1) & " Illegal Character"
                RaiseEvent GenericErr_(Me, str)
                Return (False)
            ElseIf Mid(str, i, 1) = "'" Then
                str = Mid(str, i, 1) & " Illegal Character"
                RaiseEvent GenericErr_(Me, str)
                Return (False)
            ElseIf Mid(str, i, 1) = "/" Then
                str = Mid(str, i, 1) & " Illegal Character"
                RaiseEvent GenericErr_(Me, str)
                Return (False)
            ElseIf Mid(str, i, 1) = "\" Then
                str = Mid(str, i, 1) & " Illegal Character"
                RaiseEvent GenericErr_(Me, str)
                Return (False)
            ElseIf Mid(str, i, 1) = STX Then
                str = Mid(str, i, 1) & " Illegal Character"
                RaiseEvent GenericErr_(Me, str)
                Return (False)
            ElseIf Mid(str, i, 1) = "¶" Then
                str = Mid(str, i, 1) & " Illegal Character"
                RaiseEvent GenericErr_(Me, str)
                Return (False)
            End If
        Next

        Return (True)

    End Function

#End Region



    ''' <summary>
    ''' This code provides the control over the input per DataType assigned 'by TreeView' 
    ''' !!'Ret_Sayi' is the returnValue and 'tip' is the DataType!!
    ''' </summary>
    Public Function integer_kontrol(ByVal tip As String, ByVal textt As String)


        ' Integer bounds are kept as strings and compared through Val. For an unrecognized type
        ' name they stay at 0 and 1.
        Dim digit_min As String
        Dim digit_max As String
        Dim i As Integer

        If tip = "String" Then
            Ret_Sayi = textt
            Return (True)

        ElseIf tip = "Date" Then

            Try
                Dim date1 As Date = CDate(textt)
                ' Only years 1991 to 2167 pass, because both bounds are exclusive. Parse failures
                ' land in the Catch and return False.
                If date1.Year > 1990 And date1.Year < 2168 Then
                    Ret_Sayi = date1.ToShortDateString
                    Return (True)
                Else
                    Return (False)
                End If
            Catch ex As Exception
                Return (False)
            End Try


        ElseIf tip = "Time Of Day" Then

            Try
                Dim date1 As Date = CDate(textt)
                ' Fields are not zero-padded. For example, 08:05:03.007 becomes "8", "5" and "3.7"
                ' joined by AyracTime, because the millisecond is written as its plain number.
                Ret_Sayi = CStr(date1.Hour) & AyracTime & CStr(date1.Minute) & AyracTime & CStr(date1.Second) & "." _
                & Mid(date1.Millisecond.ToString, 1, 3)
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try

        ElseIf tip = "Time" Then

            Try
                ' Input is days, hours, minutes and seconds.milliseconds, separated by AyracTime,
                ' and trailing fields may be omitted. With ":" as the separator, "1:2:3:4.5" gives
                ' 86400000+7200000+180000+4000+5 = 93784005 ms. The fraction is added as a count
                ' of milliseconds, so ".5" means 5 ms, not 500.
                Dim yeni() As String = Split(textt, AyracTime)
                Dim negatif As Boolean
                If Mid(yeni(0), 1, 1) = "-" Then
                    negatif = True
                    yeni(0) = Mid(yeni(0), 2, yeni(0).Length - 1)
                End If
                ' sonuc1 is an Integer, so a total beyond its range throws, and the Catch turns
                ' that into False.
                Dim sonuc1 As Integer = (CDbl(yeni(0)) * 86400000)
                If yeni.Length > 1 Then
                    sonuc1 = sonuc1 + (CDbl(yeni(1)) * 3600000)
                End If
                If yeni.Length > 2 Then
                    sonuc1 = sonuc1 + (CDbl(yeni(2)) * 60000)
                End If

                If yeni.Length > 3 Then
                    Dim yeni2() As String = Split(yeni(3), ".")
                    sonuc1 = sonuc1 + (CDbl(yeni2(0)) * 1000)
                    If yeni2.Length > 1 Then
                        sonuc1 = sonuc1 + (CDbl(yeni2(1)))
                    End If
                End If
                If negatif = False Then
                    Ret_Sayi = Time(sonuc1)
                Else
                    ' The leading minus is stripped before parsing and applied to the total
                    ' afterwards, so every component is treated as negative.
                    sonuc1 = sonuc1 * -1

                    Ret_Sayi = Time(sonuc1)
                End If
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try

        ElseIf tip = "Simatic Time" Then

            Try
                Dim date1 As Date = CDate(textt)
                ' Only the time-of-day part of the parsed value is used. S5Time writes Ret_Sayi
                ' itself and decides the result.
                If S5Time(date1.TimeOfDay.TotalMilliseconds) = True Then
                    Return (True)
                Else
                    Return (False)
                End If
            Catch ex As Exception
                Return (False)
            End Try

        Else

            digit_min = CStr(0)
            digit_max = CStr(1)

            ' Empty text and a trailing space or sign are rejected before any type-specific check,
            ' so "5-" and "12 " fail for every numeric type.
            If textt = "" Then
                Return (False)
            ElseIf Mid(textt, textt.Length, 1) = " " Then
                Return (False)
            ElseIf Mid(textt, textt.Length, 1) = "-" Then
                Return (False)
            ElseIf Mid(textt, textt.Length, 1) = "+" Then
                Return (False)
            End If

            If tip = "Floatpoint" Then

                If textt = "" Then
                    Return (False)
                ElseIf Mid(textt, textt.Length, 1) = " " Then
                    Return (False)
                ElseIf Mid(textt, textt.Length, 1) = "-" Then
                    Return (False)
                ElseIf Mid(textt, textt.Length, 1) = "+" Then
                    Return (False)
                End If

                If IsNumeric(textt) Then
                    Try
                        i = 0 ' Burda Float kontrol yapılıyor.
                        Dim ReturnFloat As Single

                        ' Ret_Sayi receives the Single's own string form, so input with more
                        ' precision than a Single holds comes back rounded.
                        ReturnFloat = CSng(textt)
                        Ret_Sayi = CStr(ReturnFloat)
                        Return (True)
                    Catch ex As Exception
                        Return (False)
                    End Try
                Else
                    Return (False)
                End If

            End If

            If tip = "Boolean" Then

                ' Numeric text is accepted only when it is 0 or 1. Other numbers fall through to
                ' the word checks and end at False.
                If IsNumeric(textt) Then
                    If Val(textt) = 0 Then
                        Ret_Sayi = CStr(False)
                        Return (True)
                    End If
                    If Val(textt) = 1 Then
                        Ret_Sayi = CStr(True)
                        Return (True)
                    End If
                End If

                ' Only the lower, title and upper case spellings are mapped, so mixed forms such
                ' as "tRue" are rejected.
                If textt = "false" Then
                    textt = "False"
                End If
                If textt = "FALSE" Then
                    textt = "False"
                End If
                If textt = "true" Then
                    textt = "True"
                End If
                If textt = "TRUE" Then
                    textt = "True"
                End If

                If textt = "False" Then
                    Ret_Sayi = CStr(False)
                    Return (True)
                End If
                If textt = "True" Then
                    Ret_Sayi = CStr(True)
                    Return (True)
                End If

                Return (False)
            End If

            ' Type names must match these strings exactly, including the "Usigned" spelling. Any
            ' other name keeps the 0 to 1 range set above.
            If tip = "Usigned int8" Then

                digit_min = CStr(0)
                digit_max = CStr(255)
            End If
            If tip = "Signed int8" Then

                digit_min = CStr(-128)
                digit_max = CStr(127)
            End If
            If tip = "Counter" Then

                digit_min = CStr(0)
                digit_max = CStr(999)
            End If
            If tip = "Usigned int16" Then

                digit_min = CStr(0)
                digit_max = CStr(65535)
            End If
            If tip = "Signed int16" Then

                digit_min = CStr(-32768)
                digit_max = CStr(32767)
            End If
            If tip = "Usigned int32" Then

                digit_min = CStr(0)
                digit_max = CStr(4294967295)
            End If
            If tip = "Signed int32" Then

                digit_min = CStr(-2147483648)
                digit_max = CStr(2147483647)
            End If


            If IsNumeric(textt) Then

                For i = 1 To textt.Length

                    ' IsNumeric accepts exponent and decimal forms, so "1e3" and "1.0" are
                    ' rejected here to allow only whole numbers.
                    If Mid(textt, i, 1) = "e" Or Mid(textt, i, 1) = "E" Then
                        Return (False)
                    End If

                    If Mid(textt, i, 1) = "," Or Mid(textt, i, 1) = "." Then
                        Return (False)
                    End If

                Next

                ' Val returns a Double, so the 32-bit bounds compare exactly. For example, "-129"
                ' as "Signed int8" fails because -129 < -128.
                If Val(textt) > Val(digit_max) Then
                    Return (False)
                End If
                If Val(textt) < Val(digit_min) Then
                    Return (False)
                End If

                ' The accepted text is stored exactly as typed, not reformatted.
                Ret_Sayi = textt
                Return (True)
            Else
                Return (False)
            End If

        End If

    End Function
#End Region

    ''' <summary>
    ''' This WhoomFunction(Eng) is Simatic-SIEMENS's special.
    ''' Here you can find detailed informations
    ''' SIEMENS.COM
    ''' </summary>
    Public Function S5Time(ByVal TotalMiliSec As UInt32)
        Try
            ' The largest accepted value is 9990000 ms. The other branches pick a resolution by
            ' size: 10 s, 1 s, 100 ms or 10 ms.
            If TotalMiliSec > 9990000 Then
                Return (False)
            End If

            Dim HH As Integer
            Dim MM As Integer
            Dim SS As Integer
            Dim Zaman As Long

            If TotalMiliSec > 999499 Then


                ' Dividing with / and storing into a Long rounds to the nearest step. Trace for
                ' 1234567: Zaman becomes 1230000, HH 0, MM 20 and SS 30, giving "0", "20" and
                ' "30.0" joined by AyracTime.
                Zaman = (TotalMiliSec / 10000)
                Zaman = (Zaman * 10000)

                HH = (TotalMiliSec / 3600000)
                ' Integer assignment rounds instead of truncating, so any overshoot is corrected
                ' downward. The later checks carry 60 seconds into a minute and 60 minutes into an
                ' hour.
                If (HH * 3600000) > TotalMiliSec Then HH = HH - 1

                MM = (Zaman - ((HH * 3600000))) / 60000
                If (MM * 60000) + (HH * 3600000) > TotalMiliSec Then MM = MM - 1

                SS = (Zaman - (MM * 60000) - (HH * 3600000)) / 1000

                If SS > 59 Then
                    SS = 0
                    MM = MM + 1
                End If

                If MM > 59 Then
                    MM = 0
                    HH = HH + 1
                End If

                Ret_Sayi = CStr(HH) & AyracTime & CStr(MM) & AyracTime & CStr(SS) & ".0"
                Return (True)


            ElseIf TotalMiliSec > 99949 Then


                ' This branch works at 1 s resolution with the hour fixed at 0. Trace for 100400:
                ' Zaman is 100000, MM rounds to 2, drops to 1 because 120000 > 100400, and SS is
                ' 40, giving "0", "1" and "40.0".
                Zaman = (TotalMiliSec / 1000)
                Zaman = (Zaman * 1000)

                Ret_Sayi = "0" & AyracTime

                MM = (TotalMiliSec / 60000)
                If (MM * 60000) > TotalMiliSec Then MM = MM - 1

                SS = (Zaman - (MM * 60000)) / 1000

                If SS > 59 Then
                    SS = 0
                    MM = MM + 1
                End If

                Ret_Sayi = Ret_Sayi & CStr(MM) & AyracTime & CStr(SS) & ".0"
                Return (True)


            ElseIf TotalMiliSec > 994 Then


                ' This branch works at 100 ms resolution. Trace for 1250: 12.5 is stored as 12, so
                ' Zaman is 1200, SS is 1, and the remainder is 200, giving "0", "0" and "1.200". A
                ' remainder above 900 is carried into a full second.
                Zaman = (TotalMiliSec / 100)
                Zaman = (Zaman * 100)
                Ret_Sayi = "0" & AyracTime

                MM = (TotalMiliSec / 60000)
                If (MM * 60000) > TotalMiliSec Then MM = MM - 1

                SS = (Zaman - (MM * 60000)) / 1000
                If ((SS * 1000) + (MM * 60000)) > TotalMiliSec Then SS = SS - 1

                Zaman = Zaman - (MM * 60000) - (SS * 1000)

                If Zaman > 900 Then
                    Zaman = 0
                    SS = SS + 1
                End If

                If SS > 59 Then
                    SS = 0
                    MM = MM + 1
                End If

                Ret_Sayi = Ret_Sayi & CStr(MM) & AyracTime & CStr(SS) & "." & CStr(Zaman)
                Return (True)


            Else


                ' Small values round to 10 ms. For example, 994 becomes 990 and is written as "0",
                ' "0" and "0.990".
                Zaman = (TotalMiliSec / 10)
                Zaman = (Zaman * 10)

                Ret_Sayi = "0" & AyracTime & "0" & AyracTime & "0." & CStr(Zaman)

                Return (True)


            End If
        Catch ex As Exception
            ' Any conversion failure in the arithmetic above is reported as False rather than
            ' thrown.
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' This WhoomFunction(Eng) is Simatic-SIEMENS's special.
    ''' Here you can find detailed informations
    ''' SIEMENS.COM
    ''' </summary>
    Public Function TimeOfDay(ByVal TotalMiliSec As UInt32)

        ' Values of a full day or more return a zero time instead of failing. Unlike S5Time, this
        ' returns the text directly and leaves Ret_Sayi untouched.
        If TotalMiliSec > 86399999 Then
            Return ("0" & AyracTime & "0" & AyracTime & "0.0")
        End If

        Dim Stundak As Byte
        Dim Dakikak As Byte
        Dim Saniyek As Byte
        Dim MiliSaniyek As Int16

        ' Each field is found by a rounded division followed by a downward correction. Trace for
        ' 45296789: hours round to 13 and drop to 12, minutes 35 drop to 34, seconds 57 drop to
        ' 56, and 789 ms remain, giving "12", "34" and "56.789" joined by AyracTime.
        Stundak = (TotalMiliSec / 3600000)
        If (Stundak * 3600000) > TotalMiliSec Then Stundak = Stundak - 1

        Dakikak = (TotalMiliSec - ((Stundak * 3600000))) / 60000
        If (Dakikak * 60000) + (Stundak * 3600000) > TotalMiliSec Then Dakikak = Dakikak - 1

        Saniyek = (TotalMiliSec - (Dakikak * 60000) - (Stundak * 3600000)) / 1000
        If (Saniyek * 1000) + (Dakikak * 60000) + (Stundak * 3600000) > TotalMiliSec Then Saniyek = Saniyek - 1

        MiliSaniyek = (TotalMiliSec - (Saniyek * 1000) - (Dakikak * 60000) - (Stundak * 3600000))

        Return (CStr(Stundak) & AyracTime & CStr(Dakikak) & AyracTime & CStr(Saniyek) & "." & CStr(MiliSaniyek))

    End Function

#End Region

End Class
