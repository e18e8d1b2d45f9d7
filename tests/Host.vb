Imports System.IO
Imports System.Reflection

''' <summary>
''' Joins the control as a host does: a Form holding one MpiServer, its events recorded as lines,
''' and the Windows Forms timers pumped on the test's thread.
''' </summary>
Public Class Host
    Implements IDisposable

    Public ReadOnly Form As New Form
    Public WithEvents Server As New Global.MpiServer.MpiServer
    Public ReadOnly Events As New List(Of String)

    Public Sub New()
        Form.ClientSize = New Size(700, 420)
        Server.Dock = DockStyle.Fill
        Form.Controls.Add(Server)
        Form.Show()
        Pump(50)
    End Sub

    ''' <summary>Pumps the message loop until the condition holds or the time runs out.</summary>
    Public Function Pump(ByVal ms As Integer, Optional ByVal Until As Func(Of Boolean) = Nothing) As Boolean
        Dim Limit As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            If Until IsNot Nothing AndAlso Until() Then Return True
            Threading.Thread.Sleep(2)
        Loop While Now < Limit
        Return Until Is Nothing
    End Function

    ''' <summary>Calls one of the control's private handlers or routines by name.</summary>
    Public Function Invoke(ByVal Name As String, ParamArray ByVal Args() As Object) As Object
        Return GetType(Global.MpiServer.MpiServer).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Server, Args)
    End Function

    ''' <summary>Clicks a tree node as a user does, with the right button for its menu.</summary>
    Public Sub Click(ByVal Node As TreeNode, Optional ByVal Button As MouseButtons = MouseButtons.Right)
        Invoke("TreeView1_MouseUp", Server.TreeView1, New MouseEventArgs(Button, 1, Node.Bounds.X + 2, Node.Bounds.Y + 2, 0))
        Server.GroupMenu.Close()
    End Sub

    ''' <summary>Types a text into a grid cell as a user does, through its editing control.</summary>
    Public Shared Sub Type(ByVal Grid As DataGridView, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String)
        Grid.CurrentCell = Grid.Rows(Row).Cells(Col)
        Grid.BeginEdit(True)
        Grid.EditingControl.Text = Text
        Grid.EndEdit()
    End Sub

    ''' <summary>Answers the next dialog or message box: Handle gets each other form shown and says
    ''' whether it has answered it.</summary>
    Public Sub Answer(ByVal Handle As Func(Of Form, Boolean))
        Dim Timer As New Timer With {.Interval = 50}
        AddHandler Timer.Tick, Sub()
                                   For Each Shown As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If Shown IsNot Form AndAlso Shown.Visible AndAlso Handle(Shown) Then Timer.Stop()
                                   Next
                               End Sub
        Timer.Start()
    End Sub

    ''' <summary>Answers the next message box or dialog with its button of that text.</summary>
    Public Sub Press(ByVal Text As String)
        Answer(Function(Shown) Push(Shown, Text))
    End Sub

    Private Shared Function Push(ByVal Parent As Control, ByVal Text As String) As Boolean
        For Each Child As Control In Parent.Controls
            If TypeOf Child Is Button AndAlso Child.Text = Text Then
                CType(Child, Button).PerformClick()
                Return True
            End If
            If Push(Child, Text) Then Return True
        Next
        Return False
    End Function

    Public Function Has(ByVal Line As String) As Boolean
        Return Events.Contains(Line)
    End Function

    Private Sub Server_Connected_(ByVal sender As Object, ByVal Status As Boolean) Handles Server.Connected_
        Events.Add("Connected_ " & Status)
    End Sub
    Private Sub Server_ReadValue_(ByVal sender As Object, ByVal TagId As UInteger, ByVal Value As String) Handles Server.ReadValue_
        Events.Add("ReadValue_ " & TagId & " " & Value)
    End Sub
    Private Sub Server_ReadErr_(ByVal sender As Object, ByVal TagId As UInteger) Handles Server.ReadErr_
        Events.Add("ReadErr_ " & TagId)
    End Sub
    Private Sub Server_SetErr_(ByVal sender As Object, ByVal TagId As UInteger) Handles Server.SetErr_
        Events.Add("SetErr_ " & TagId)
    End Sub
    Private Sub Server_TimeOut_(ByVal sender As Object) Handles Server.TimeOut_
        Events.Add("TimeOut_")
    End Sub
    Private Sub Server_GenericErr_(ByVal sender As Object, ByVal Message As String) Handles Server.GenericErr_
        Events.Add("GenericErr_ " & Message)
    End Sub
    Private Sub Server_GenericErr(ByVal sender As Object, ByVal Message As String) Handles Server.GenericErr
        Events.Add("GenericErr " & Message)
    End Sub

    ''' <summary>A tag line of station 1 in group node Group ("Group 1'Cycle 1").</summary>
    Public Shared Function Tag(ByVal Group As String, ByVal Address As String, ByVal Name As String, ByVal Type As String) As String
        Return "Station 1'Adress 2¶" & Group.Replace("'", "¶") & "¶" & Address & "¶" & Name & "¶" & Type & "¶¶"
    End Function

    ''' <summary>Loads a project of one network, station 1 and the given groups and tags.</summary>
    Public Sub Load(ByVal Network As String, ByVal Groups() As String, ParamArray ByVal Tags() As String)
        Server.LoadSettings_ = ProjectFile(Network, "Station 1'Adress 2", Groups, Tags)
    End Sub

    ''' <summary>Writes a project file in the control's .mpi format and returns its path.</summary>
    Public Shared Function ProjectFile(ByVal Network As String, ByVal Station As String, ByVal Groups() As String, ByVal Tags() As String) As String
        Dim Path As String = IO.Path.GetTempFileName()
        Dim Lines As New List(Of String)
        Lines.Add("D¶1¶1¶1¶1¶1¶1¶")
        Lines.Add("A¶" & Network)
        Lines.Add("B¶" & Station)
        For Each Group As String In Groups
            Lines.Add("C¶" & Group)
        Next
        For Each Tag As String In Tags
            Lines.Add("Tag¶" & Tag)
        Next
        File.WriteAllLines(Path, Lines.ToArray(), System.Text.Encoding.UTF8)
        Return Path
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Server.Connect_ Then
            Server.Connect_ = False
            Pump(2000, Function() Not Server.Connect_)
        End If
        Form.Close()
        Form.Dispose()
        Pump(20)
    End Sub
End Class
