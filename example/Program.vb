''' <summary>
''' Disassembles an iNES file: Program GAME.nes [X816|DASM]
''' </summary>
Module Program

    ''' <summary>
    ''' The first argument is the iNES path. The optional second argument chooses the output syntax.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim oSettings As New DataObjects.Settings
        ' The name is matched case-insensitively against OUTPUTYPE, and a name that isn't in the
        ' enum makes Enum.Parse throw.
        If args.Length > 1 Then oSettings.OutputType = [Enum].Parse(GetType(Resource.OUTPUTYPE), args(1), True)

        Dim oResource As New Resource(New DataObjects.iNES(IO.File.ReadAllBytes(args(0))), oSettings)
        ' Pass1 traces code before Disassemble and the counts read its result.
        oResource.Pass1()
        Console.Write(oResource.Disassemble())
        Console.WriteLine(";code " & oResource.CodeCount & " bytes, data " & oResource.DataCount & " bytes, labels " & oResource.GetAllLabels())
    End Sub

End Module
