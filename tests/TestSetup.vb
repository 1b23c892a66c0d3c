' The engine and the program keep their state in modules and shared fields: run one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests that work on the shipped configuration database, read into RosaMain's globals by
''' ProcessConfigDB as the start reads it.
''' </summary>
<Collection("RosaMain")>
Public MustInherit Class ConfigDbTest

    ' from the test folder: the assemblies run from a shadow copy that holds no data files
    Protected Shared ReadOnly DbPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ROSACFG.ROSADB")

    Protected Sub New()
        cState.bReadOnly = True
        RosaMain.EH = New clsErrors
        Assert.True(RosaMain.ProcessConfigDB(DbPath))
    End Sub

End Class
