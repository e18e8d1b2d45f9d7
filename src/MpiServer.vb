' Declares the state of a Windows Forms user control that pairs a tree view and a data grid inside
' a split container with a poll timer and a serial port. Alongside the controls it keeps link
' settings for a PLC side and a PC side, byte buffers, counters, ASCII control characters and
' public events for connection, reads, errors and timeouts. The constructor builds the designer
' components, and Dispose releases them before the base control is disposed.
Imports System.IO.Ports
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.ComponentModel.Design

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Poke As System.Windows.Forms.Timer
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort

    Private QueryNo As Integer
    Dim GroupMenuEnb As Boolean = True
    Dim DataGridMenuEnb As Boolean = True
    Private Ayrac, AyracTime As Char
    ''' <summary>
    ''' Upper bounds of 128 give GroupCycle and GroupFirstRow 129 elements each (0 to 128), while
    ''' GroupEnable and GroupName hold only two (0 to 1).
    ''' </summary>
    Private GroupCycle(128), GroupFirstRow(128) As Integer
    Private GroupEnable(1) As Boolean
    Private GroupName(1) As String
    Private GroupCnt, GroupCycCnt As Byte
    Private SelectNode As Byte
    Private RowNo_, Senkron(1) As Integer
    Private SenkronBlok As Boolean
    Private Kaydır_, KaydırCon_, Step_ As Byte
    Private Byte_ As Short
    Private HileSay_ As Byte
    Private HileYrd_ As Boolean
    Private wait, TimeOutCnt, QueryCnt As Integer
    ''' <summary>
    ''' These arrays start with an upper bound of 0, so each holds exactly one element until it is
    ''' redimensioned.
    ''' </summary>
    Private YazVar(0) As Boolean
    Private YazRowNo(0), YazSıra As Integer
    Private NotAvaTagName(0) As String
    Private ReadValueBlok(0) As Boolean
    Private PokeNo_, Poke_ As Byte

    Private ConnectOff_ As Byte
    ''' <summary>
    ''' Byt_ has 256 elements and Byt_Rcv_ has 513; Byt6_Hile_ and Byt15_Hile_ have no bounds, so
    ''' they are single Byte values, not arrays.
    ''' </summary>
    Private Byt_(255), Byt_Rcv_(512), Byt6_Hile_, Byt15_Hile_ As Byte
    Private BeklenenByt_ As Byte
    Private PlcAdress As UInt16
    Private PlcBaudrate As UInt32
    Private PcAdress As UInt16
    Private PcBaudrate As UInt32
    Private PcPort As String
    Private PollTime, PollSyc_ As UInt16
    Private Ret_Sayi As String
    Private NodeOld_ As String
    Private RcvCnt, Start_ As Integer

    ''' <summary>
    ''' ASCII control codes held as one-character strings: NUL 0, SOH 1, STX 2, ETX 3, EOT 4, DLE
    ''' 16, NAK 21.
    ''' </summary>
    Private NULL As String = Chr(0)
    Private SOH As String = Chr(1)
    Private STX As String = Chr(2)
    Private ETX As String = Chr(3)
    Private EOT As String = Chr(4)
    Private DLE As String = Chr(16)
    Private NAK As String = Chr(21)
    ''' <summary>
    ''' An upper bound of -1 creates an empty array with Length 0 rather than Nothing.
    ''' </summary>
    Public LastGoodValueTime(-1) As DateTime


    Private row, col As Integer
    ''' <summary>
    ''' Declaring these events here hides the inherited UserControl events of the same name.
    ''' </summary>
    <Category("Action")> Public Event MouseDown As MouseDownEventHandler
    <Category("Action")> Public Event MouseMove As MouseMoveEventHandler
    <Category("Action")> Public Event MouseUp As MouseUpEventHandler
    <Category("Action")> Public Event KeyDown As KeyDownEventHandler


    Public ConFault As Boolean
    Public AutoStart_ As Boolean

    Public FileName_ As String

    Public Connection_ As Boolean

    <Category("Action")> Public Event Connected_ As Connected_EventHandler
    <Category("Action")> Public Event ReadValue_ As ReadValue_EventHandler
    <Category("Action")> Public Event ReadErr_ As ReadErr_EventHandler
    <Category("Action")> Public Event SetErr_ As SetErr_EventHandler
    <Category("Action")> Public Event TimeOut_ As TimeOut_EventHandler
    <Category("Action")> Public Event GenericErr_ As GenericErr_EventHandler

    Public MainTagIndex() As Integer
    ''' <summary>
    ''' The field initializer records the moment each instance is created.
    ''' </summary>
    Dim DerlemeZaman As DateTime = Now

    ''' <summary>
    ''' The WithEvents controls stay Nothing until InitializeComponent has run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure base disposal still runs if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose call, not on the finalizer path
            ' where disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
