Imports System.Reflection
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as Sub Main leaves it: the shipped configuration of the program's folder loaded,
''' the user LORVAVEX signed in, fresh project databases; and a fresh working folder.
''' </summary>
Public MustInherit Class ScreenFixture
    Implements IDisposable

    Protected ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "renvinor-screens", Guid.NewGuid().ToString("N"))
    Private ReadOnly PreviousDirectory As String = Environment.CurrentDirectory

    Protected Sub New()
        Dim Data = Path.Combine(ProgramFolder, "Data")
        If Directory.Exists(Data) Then Directory.Delete(Data, True)
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        [GLOBAL].CONFIG = New CLS_Config99("LORVAVEX", ProgramFolder)
        [GLOBAL].CONFIG.Read()
        [GLOBAL].gUsuario = CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = PreviousDirectory
        Directory.Delete(Folder, True)
    End Sub

End Class

''' <summary>
''' Answers the dialogs that a screen or an option opens, while it lives: each message box with
''' Answer (its text is kept in Messages), and a save dialog with SavePath (Cancel without one).
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable

    Private WithEvents Timer As New Timer With {.Interval = 100}
    Public ReadOnly Messages As New List(Of String)
    Public Property Answer As DialogResult = DialogResult.Yes
    Public Property SavePath As String

    Public Sub New()
        Timer.Start()
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        For Each Dialog In Application.OpenForms.Cast(Of Form)().ToList()
            If Dialog.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog)))
                Dialog.DialogResult = Answer
            ElseIf Dialog.GetType().Name = "DialogForm" Then
                Dim Buttons = Dialog.Controls.OfType(Of Button)()
                If SavePath Is Nothing Then
                    Buttons.First(Function(b) b.Text = "Cancel").PerformClick()
                Else
                    ' The file name box (the folder box is a ComboBox too).
                    Dialog.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = SavePath
                    Buttons.First(Function(b) b.Text = "Save").PerformClick()
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub

End Class
