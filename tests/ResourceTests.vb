''' <summary>
''' Checks Resource against small hand-built iNES images. Each test loads an image, usually runs
''' Pass1, then reads Disassemble, the counts, the labels or the per-byte map. Load places byte runs
''' by CPU address into a PRG-ROM window that ends at $FFFF. Small builds a two-instruction program
''' that all three vectors point at. Game builds a reset routine with a call, an indexed table read,
''' a backward branch, an indirect jump and separate NMI and IRQ handlers. Bytes that no part sets
''' stay zero.
''' </summary>
Public Class ResourceTests

    ''' <summary>
    ''' Builds an image of iBanks 16 KB PRG-ROM banks. Each part is a CPU address followed by the
    ''' bytes that stand there.
    ''' </summary>
    Private Shared Function Load(ByVal iBanks As Integer, ByVal ParamArray parts()() As Integer) As Resource
        ' The 16-byte header plus one 16 KB block per bank.
        Dim data(16 + iBanks * 16384 - 1) As Byte
        ' Header byte 4 is the bank count that iNES.PRGROM reads; every other header byte stays
        ' zero.
        data(4) = iBanks
        For Each part In parts
            For i = 1 To part.Length - 1
                ' The window starts 64 KB minus the PRG size below $10000. With one bank, $C000
                ' lands at index 16, and the six bytes from $FFFA fill indices 16394 to 16399, the
                ' end of the array.
                data(16 + part(0) - (65536 - iBanks * 16384) + i - 1) = part(i)
            Next
        Next
        Return New Resource(New DataObjects.iNES(data), New DataObjects.Settings)
    End Function

    ''' <summary>
    ''' LDA #5, RTS at the base of the window, and every vector pointing there.
    ''' </summary>
    Private Shared Function Small(ByVal iBanks As Integer) As Resource
        Dim base As Integer = 65536 - iBanks * 16384
        ' Each vector is written low byte first, for NMI, reset and IRQ in turn.
        Return Load(iBanks, {base, &HA9, 5, &H60}, {&HFFFA, base And 255, base >> 8, base And 255, base >> 8, base And 255, base >> 8})
    End Function

    ''' <summary>
    ''' Reset: SEI, CLD, LDX #$FF, TXS, LDA #5, STA $2000, JSR $C020, LDA $C100,X, ROL $10,X, BNE,
    ''' JSR $C050, JMP ($C0F0) to $C060, JMP $C064. NMI: RTI at $C070. IRQ: BEQ over a NOP to an
    ''' RTS at $C080.
    ''' </summary>
    Private Shared Function Game() As Resource
        ' The vectors are NMI $C070, reset $C000 and IRQ $C080. $C0F0 holds $C060 for the indirect
        ' JMP.
        Return Load(1, {&HC000, &H78, &HD8, &HA2, &HFF, &H9A, &HA9, 5, &H8D, 0, &H20, &H20, &H20, &HC0, &HBD, 0, &HC1, &H36, &H10, &HD0, &HFC, &H20, &H50, &HC0, &H6C, &HF0, &HC0},
                    {&HC020, &HE8, &H60}, {&HC050, &HAD, 2, &HC1, &HCA, &H60}, {&HC060, &H4C, &H64, &HC0, 0, &H4C, &H64, &HC0}, {&HC070, &H40},
                    {&HC080, &HF0, 1, &HEA, &H60}, {&HC0F0, &H60, &HC0}, {&HC100, 1, 2, 3},
                    {&HFFFA, &H70, &HC0, 0, &HC0, &H80, &HC0})
    End Function

    <Fact>
    Public Sub MapsOneBankAtC000TwoAt8000AndNoOtherCount()
        For Each iBanks In {1, 2}
            Dim oResource = Small(iBanks)
            oResource.Pass1()
            Dim s As String = Hex(65536 - iBanks * 16384)
            Assert.Contains(".BASE $" & s & vbCrLf & vbCrLf & "L" & s & ":" & vbCrLf & vbTab & "LDA #5" & vbCrLf, oResource.Disassemble())
        Next
        ' Three banks would put the window at $4000. This image has no vectors and no Pass1 run.
        Dim oUnmapped = Load(3, {&H4000, &HA9, 5, &H60}, {&HC000, &HA9, 5, &H60})
        Assert.DoesNotContain("$A9", oUnmapped.Disassemble())
    End Sub

    <Fact>
    Public Sub Pass1TracesFromAllThreeVectors()
        Dim oResource = Game()
        Assert.True(oResource.Pass1())
        ' The BNE at $C012 needs its target $C010. $C082 is reached only by falling through the
        ' BEQ at $C080.
        For Each a In {&HC010, &HC012, &HC014, &HC017, &HC020, &HC050, &HC060, &HC064, &HC070, &HC080, &HC082, &HC083}
            Assert.True(oResource.isCode(a), Hex(a))
        Next
        ' The indirect JMP's pointer word is expected as data, not as code.
        Assert.True(oResource.isData(&HC0F0))
    End Sub

    <Fact>
    Public Sub ProcessCodeTracesAnAddressButNotAnOperand()
        Dim oResource = Small(1)
        Assert.True(oResource.ProcessCode(&HC000))
        ' $C001 is the operand of LDA #5, so tracing from it fails and adds no label.
        Assert.False(oResource.ProcessCode(&HC001))
        Assert.Equal("LC000", oResource.GetAllLabels())
    End Sub

    <Fact>
    Public Sub DisassemblesX816()
        Dim oResource = Game()
        oResource.Pass1()
        Dim sText = oResource.Disassemble()
        ' $C102, read at $C050, is written relative to the LC100 label. The vectors come out as
        ' three .DW lines in NMI, reset, IRQ order.
        For Each sPart In {".BASE $C000", "LC020:", "JSR LC020", "LDA LC100,x", "LDA LC100+2", "JMP ($C0F0)", ".DW LC070" & vbCrLf & ".DW LC000" & vbCrLf & ".DW LC080", ".DB $01,$02,$03,$00"}
            Assert.Contains(sPart, sText)
        Next
    End Sub

    <Fact>
    Public Sub DisassemblesDasm()
        Dim oResource = Game()
        ' Settings is changed after construction but before Pass1 and Disassemble.
        oResource.Settings.OutputType = Resource.OUTPUTYPE.DASM
        oResource.Pass1()
        Dim sText = oResource.Disassemble()
        For Each sPart In {"    PROCESSOR 6502" & vbCrLf & "    .ORG $C000,0", vbTab & "DC.W LC070", vbTab & "DC.B $01,$02", "JMP ($C0F0)"}
            Assert.Contains(sPart, sText)
        Next
        Assert.DoesNotContain(".DB", sText)
    End Sub

    <Fact>
    Public Sub CountsCodeAndDataBytesOverThePrgWindow()
        For Each iBanks In {1, 2}
            Dim oResource = Small(iBanks)
            oResource.Pass1()
            ' LDA #5, RTS and the six vector bytes
            Assert.Equal(9, oResource.CodeCount)
            ' The rest of the window is data: 16384 - 9 = 16375 for one bank and 32759 for two.
            Assert.Equal(iBanks * 16384 - 9, oResource.DataCount)
        Next
    End Sub

    <Fact>
    Public Sub ListsLabelsFrom8000AndWhoRefersToThem()
        ' JSR $8010, JMP $8000; RTS at $8010
        Dim oResource = Load(2, {&H8000, &H20, &H10, &H80, &H4C, 0, &H80}, {&H8010, &H60}, {&HFFFA, &H10, &H80, 0, &H80, &H10, &H80})
        oResource.Pass1()
        Assert.Equal("L8000,L8010", oResource.GetAllLabels())
        ' Only the JMP at $8003 is listed; the reset vector pointing at $8000 adds no referrer.
        Assert.Equal({&H8003}, oResource.LabelLookup(&H8000))
        Assert.Equal({&H8000}, oResource.LabelLookup(&H8010))
    End Sub

    <Fact>
    Public Sub CountsCyclesUpToTheEndOfTheRoutine()
        ' JSR $C006, JMP $C000; ROL $10,X, RTS; RTI
        Dim oResource = Load(1, {&HC000, &H20, 6, &HC0, &H4C, 0, &HC0, &H36, &H10, &H60, &H40}, {&HFFFA, 9, &HC0, 0, &HC0, 9, &HC0})
        oResource.Pass1()
        ' JSR costs 6 and JMP costs 3. The called routine's cycles are not added, and the count
        ' stops at the JMP.
        Assert.Equal(6 + 3, oResource.CycleCount(&HC000))
        ' ROL zero page,X costs 6 and RTS costs 6.
        Assert.Equal(6 + 6, oResource.CycleCount(&HC006))
    End Sub

    <Fact>
    Public Sub FlagsInstructionStartsOperandsDataAndVectors()
        Dim oResource = Small(1)
        oResource.ProcessCode(&HC000)
        ' These are the entry opcode, its operand, the RTS opcode and the untouched byte after it.
        Assert.Equal({21, 1, 17, 2}, {oResource.Map(&HC000), oResource.Map(&HC001), oResource.Map(&HC002), oResource.Map(&HC003)})
        ' The reset vector byte is flagged even though only ProcessCode ran.
        Assert.Equal(9, oResource.Map(&HFFFC))
        Assert.True(oResource.isCode(&HC001) And Not oResource.isData(&HC001))
        Assert.True(oResource.isData(&HC003) And Not oResource.isCode(&HC003))
    End Sub

    <Fact>
    Public Sub BranchesForwardAndBackwardLandOnTheirTargets()
        Dim oResource = Game()
        oResource.Pass1()
        ' The offset $FC is -4, taken from $C014, the address after the branch, which gives $C010.
        Assert.Equal({&HC012}, oResource.LabelLookup(&HC010))
        ' The offset 1 is taken from $C082, which gives $C083.
        Assert.Equal({&HC080}, oResource.LabelLookup(&HC083))
        Dim sText = oResource.Disassemble()
        Assert.Contains("BNE LC010", sText)
        Assert.Contains("BEQ LC083", sText)
    End Sub

    <Fact>
    Public Sub UnknownOpcodeTurnsTheRunBackIntoData()
        ' JSR $C010, LDA #1, then the unknown $02
        Dim oResource = Load(1, {&HC000, &H20, &H10, &HC0, &HA9, 1, 2}, {&HC010, &H60}, {&HFFFA, &H10, &HC0, 0, &HC0, &H10, &HC0})
        oResource.Pass1()
        Assert.True(oResource.isCode(&HC000) And oResource.isCode(&HC010))
        ' LDA #1 at $C003 is followed by the unknown $02 at $C005, so the whole run from $C003 is
        ' expected back as data. The JSR and its target stay code.
        For a = &HC003 To &HC005
            Assert.Equal(2, oResource.Map(a))
        Next
    End Sub

    <Fact>
    Public Sub WordsAfterAJsrBecomeAPointerTable()
        ' JSR $C010, then the words $C022 and $C032, then a word that points into RAM
        Dim oResource = Load(1, {&HC000, &H20, &H10, &HC0, &H22, &HC0, &H32, &HC0, 0, 0}, {&HC010, &H60}, {&HC022, &HE8, &H60}, {&HC032, &HCA, &H60},
                             {&HFFFA, &H10, &HC0, 0, &HC0, &H10, &HC0})
        oResource.Pass1()
        Assert.True(oResource.isCode(&HC022) And oResource.isCode(&HC032))
        ' The zero word at $C007 is not traced as code.
        Assert.False(oResource.isCode(&HC007))
        ' The table ends after the two pointers into the window, followed by a blank line.
        Assert.Contains(".DW LC022" & vbCrLf & ".DW LC032" & vbCrLf & vbCrLf, oResource.Disassemble())
    End Sub

    <Fact>
    Public Sub WritesFifteenDataBytesToALine()
        Dim oResource = Small(1)
        oResource.Pass1()
        Dim sLine As String = ".DB $00" & String.Concat(Enumerable.Repeat(",$00", 14)) & vbCrLf
        ' The run from $C003 to $FFF9 is 16375 bytes. It is headed by a byte count and written 15
        ' bytes to a .DB line.
        Assert.Contains("    ;16375 bytes" & vbCrLf & sLine & ".DB $00,", oResource.Disassemble())
    End Sub

End Class
