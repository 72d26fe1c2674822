Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the suite's global configuration at a fresh database file of the SQL stand-in, in a
''' folder of its own, as the programs do when they sign in.
''' </summary>
Public MustInherit Class TestDatabase
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "guardata-tests", Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        [GLOBAL].CONFIG = New CLS_Config99 With {.SystemConnectionString = $"server={Folder};uid=sa;pwd=x;database=Guardata"}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [GLOBAL].CONFIG = Nothing
        Directory.Delete(Folder, True)
    End Sub

End Class
